using System.Xml;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// A settings control that edits the XML node it is given.
    /// </summary>
    public interface IBrilanixControl
    {
        XmlNode XmlData { get; set; }
    }
}
