namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Button for a Popup of type "simple": the host opens the window for the popup node (the
    /// question list when its name mentions questions).
    /// </summary>
    public class SimplePopup : PopupButton
    {
        public SimplePopup() : base("Open...")
        {
        }
    }
}
