namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Button for a Popup of type "brief": the host opens frmItems on a copy of the popup node and
    /// puts the edited node back on OK.
    /// </summary>
    public class BriefPopup : PopupButton
    {
        public BriefPopup() : base("Edit...")
        {
        }
    }
}
