using System;
using System.Windows.Forms;
using System.Xml;

namespace GardaTia.UI.Controls
{
    public partial class AssistiveSettings : UserControl
    {
        XmlNode _xmlData = null;

        public AssistiveSettings()
        {
            InitializeComponent();
        }

        public XmlNode XmlData
        {
            get { return _xmlData; }
            set { _xmlData = value;
            }
        }

        private void btnSetting_Click(object sender, EventArgs e)
        {
			// Texts are read by position, as the question editor writes them (child 3 for
			// showLookup, 4 for showHint, 5 for showFeedback), and only when the node has more
			// children than that index and its first child is CDATA.
			frmQASettings qaSettings = new frmQASettings();
			
			// Each flag attribute must be present whenever its child exists, since its Value is
			// read without a null check.
			if(_xmlData.ChildNodes.Count>5)
				if (_xmlData.ChildNodes[0].NodeType == XmlNodeType.CDATA)
					if(_xmlData.Attributes["showFeedback"].Value.ToLower().Equals("true"))
					{
						qaSettings.ShowFeedback = true;
						qaSettings.FeedbackText = _xmlData.ChildNodes[5].Value;
					}
					
			if(_xmlData.ChildNodes.Count>4)
				if (_xmlData.ChildNodes[0].NodeType == XmlNodeType.CDATA)
					if(_xmlData.Attributes["showHint"].Value.ToLower().Equals("true"))
					{
						qaSettings.ShowHint = true;
						qaSettings.HintText = _xmlData.ChildNodes[4].Value;
					}
					
			if(_xmlData.ChildNodes.Count>3)
				if (_xmlData.ChildNodes[0].NodeType == XmlNodeType.CDATA)
					if(_xmlData.Attributes["showLookup"].Value.ToLower().Equals("true"))
					{
						qaSettings.ShowLookup = true;
						qaSettings.LookupText = _xmlData.ChildNodes[3].Value;
					}
					
			if (qaSettings.ShowDialog() == DialogResult.OK)
			{
				// do nothing
			}
			qaSettings.Dispose();

        }

    }
}
