/*
 * Shows one style setting taken from an XML element as a header label and a read-only text box,
 * with a button that opens a popup of selectable tiles. Assigning XmlData runs Parse, which lays
 * out the header, loads the value and suffix, and rebuilds the popup from the element's CDATA
 * list. Picking a tile, or any other change to the text box, writes the text back to the element's
 * value attribute with the suffix removed and raises Changed.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace GardaTia.UI.Controls
{
    public partial class SuperCombo : UserControl, IBrilanixControl
    {
        XmlNode _xmlData = null;
        Popup popup = null;
        string _suffix = string.Empty;
        Panel pnl = null;
        FlashWrapper fl = null;

        public SuperCombo()
        {
            InitializeComponent();
        }

        [Category("Brilanix Control")]
        public event EventHandler Changed;


        public string HeaderText
        {
            get { return lblHeader.Text; }
            set { lblHeader.Text = value; }
        }

        public string Style
        {
            get { return txtStyle.Text; }
            set { txtStyle.Text = value; }
        }

        public XmlNode XmlData
        {
            get { return _xmlData; }
            set { 
                // A null assignment is ignored, so the previous element and popup stay in place.
                if (value != null)
                {
                    _xmlData = value;
                    Parse();
                }
            }
        }

 
        private void Parse()
        {
            HeaderText = _xmlData.Attributes["name"].Value;

            SizeF size;
            // The header wraps at 132 pixels, and the control's height then follows the label's
            // bottom edge plus 2.
            using (Graphics g = lblHeader.CreateGraphics())
                size = g.MeasureString(HeaderText, lblHeader.Font, 132);
            lblHeader.Size = new Size((int)Math.Ceiling(size.Width), (int)Math.Ceiling(size.Height));
            this.Height = lblHeader.Top + lblHeader.Height + 2;


            if (lblHeader.Height > txtStyle.Height)
            {                
                 // When the wrapped header is taller than the box, the box and the button are
                 // centred on the label's middle.
                 txtStyle.Location = new Point(txtStyle.Location.X, lblHeader.Top + lblHeader.Height / 2 - txtStyle.Height / 2);
                 btnPopup.Location = new Point(btnPopup.Location.X, lblHeader.Top + lblHeader.Height / 2 - btnPopup.Height / 2);
            }

            Style = _xmlData.Attributes["value"].Value;
            
            // Populating Popup Dialog.
            string root = Resources.ResourceHandler.CommonPath + @"\" + @"Activities\Assets" + @"\" + _xmlData.Attributes["genre"].Value; 
         
            // A previous popup and its tiles are released before they are replaced.
            if (popup != null)
                popup.Dispose();
            if (pnl != null)
                pnl.Dispose();
            popup = null;
            pnl = new Panel();

            if (((XmlElement)_xmlData).HasAttribute("suffix") && !String.IsNullOrEmpty(_xmlData.Attributes["suffix"].Value))
            {
                _suffix = _xmlData.Attributes["suffix"].Value;
            }

            if (_xmlData.FirstChild.NodeType == XmlNodeType.CDATA)
            {
                // The choices are the '|'-separated entries of the first CDATA child, sorted, with
                // one tile each stacked at i times the tile height.
                string[] choice = _xmlData.FirstChild.Value.Split("|".ToCharArray());
                int i = 0;
                int h = 0;
                int w = 0;

                Array.Sort(choice);

                foreach (string f in choice)
                {
                    fl = new FlashWrapper(root, f, _suffix);
                    fl.Location = new Point(0, i * fl.Height);
                    fl.SelectedValueChanged += new EventHandler(fl_SelectedValueChanged);
                    pnl.Controls.Add(fl);
                    h = fl.Height;
                    w = fl.Width;
                    i++;
                }

                // Integer division halves the tile count, rounded up: 5 tiles of height 40 give
                // (5+1)/2*(40+2) = 126. Any result over 290 is set to 295, and the panel scrolls.
                int ph = (i + 1) / 2 * (h + 2);

                pnl.Height = ph > 290 ? 295 : ph;
                pnl.Width = w + 19;
                pnl.BorderStyle = BorderStyle.FixedSingle;
                pnl.AutoScroll = true;
                popup = new Popup(pnl, btnPopup);
            }

            // Writing the text box raises TextChanged, which stores the value back into the
            // element and raises Changed.
            txtStyle.Text = Style + " "+ _suffix ;
        }

        private void btnPopup_Click(object sender, EventArgs e)
        {
            // Without data, or without a CDATA list of choices, there is no popup to show.
            if (popup == null)
                return;
            popup.Show();
            FlashWrapper f;
            // An empty suffix strips nothing (Replace takes no empty string).
            string suffix = _suffix.Length > 0 ? _suffix : " ";

            foreach (Control w in pnl.Controls)
                if (w is FlashWrapper)
                {
                    f = w as FlashWrapper;
                    // Tiles are matched ignoring suffix, surrounding spaces and case, and the
                    // panel scrolls to the matching tile.
                    if (f.Style.Replace(suffix, " ").Trim().ToLower().Equals(txtStyle.Text.Replace(suffix, " ").Trim().ToLower()))
                        pnl.AutoScrollPosition = new Point(f.Left, f.Top);
                }
        }

        private void fl_SelectedValueChanged(object sender, EventArgs e)
        {
            FlashWrapper d = sender as FlashWrapper;            
            // Setting Style goes through TextChanged, so the choice reaches the XML and Changed
            // before the popup hides.
            Style = d.Style;
            popup.Hide();
        }

        private void txtStyle_TextChanged(object sender, EventArgs e)
        {
            // The suffix shown after the style (" " + suffix) is removed as a whole string.
            string style = txtStyle.Text.Trim();
            // For example, the text "12 px" with suffix "px" becomes "12 ", then "12" after the
            // final Trim.
            if (_suffix.Length > 0 && style.EndsWith(" " + _suffix))
                style = style.Substring(0, style.Length - _suffix.Length);
            _xmlData.Attributes["value"].Value = style.Trim();
               if (Changed != null)
                          Changed(this, e);
        }
    }
}
