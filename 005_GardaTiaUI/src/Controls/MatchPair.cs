/*
 * Shows the pairs of an XML item as rows of a two-column grid and writes them back. The XmlData
 * setter splits the first child's text on "|" and "*" into rows; each cell edit rebuilds the whole
 * text from all rows. _xmlData is null while rows load, which tells the edit handler to do
 * nothing.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Match-the-pair list ("mtp" item): a two-column grid of the pairs held in the item's first
    /// CDATA child as "left*right|left*right". Each edited cell rewrites that text.
    /// </summary>
    public class MatchPair : UserControl, IBrilanixControl
    {
        private Label lblPairs;
        public DataGridView grdPairs;
        private XmlNode _xmlData = null;
        private IContainer components = null;

        public MatchPair()
        {
            InitializeComponent();
        }

        [Category("Brilanix Control")]
        public XmlNode XmlData
        {
            get { return _xmlData; }
            set
            {
                if (value != null)
                {
                    // Cleared first so that grid events raised while rows are added return early
                    // instead of rewriting the old node.
                    _xmlData = null;
                    lblPairs.Text = value.Attributes["name"].Value;
                    grdPairs.Rows.Clear();
                    foreach (string pair in value.FirstChild.Value.Split("|".ToCharArray(), StringSplitOptions.RemoveEmptyEntries))
                    {
                        string[] sides = pair.Split("*".ToCharArray());
                        // "a*b*c" gives "a" and "b" and the rest is dropped; "a" alone gets an
                        // empty right side.
                        grdPairs.Rows.Add(sides[0], sides.Length > 1 ? sides[1] : string.Empty);
                    }
                    _xmlData = value;
                }
            }
        }

        /// <summary>
        /// Rows with both sides empty (such as the new-row line) are left out.
        /// </summary>
        private void grdPairs_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (_xmlData == null)
                return;

            string pairs = string.Empty;
            foreach (DataGridViewRow row in grdPairs.Rows)
            {
                // Convert.ToString turns a null cell into an empty string.
                string left = Convert.ToString(row.Cells[0].Value);
                string right = Convert.ToString(row.Cells[1].Value);
                // Rows ("x","1"), ("",""), ("y","") give "x*1|y*".
                if (left.Length > 0 || right.Length > 0)
                    pairs += (pairs.Length > 0 ? "|" : string.Empty) + left + "*" + right;
            }
            _xmlData.FirstChild.Value = pairs;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.lblPairs = new Label();
            this.grdPairs = new DataGridView();
            ((ISupportInitialize)(this.grdPairs)).BeginInit();
            this.SuspendLayout();
            // 
            // lblPairs
            // 
            this.lblPairs.Location = new Point(0, 2);
            this.lblPairs.Name = "lblPairs";
            this.lblPairs.Size = new Size(376, 13);
            this.lblPairs.TabIndex = 0;
            this.lblPairs.Text = "Pairs";
            // 
            // grdPairs
            // 
            this.grdPairs.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            this.grdPairs.ColumnCount = 2;
            this.grdPairs.Columns[0].HeaderText = "Left";
            this.grdPairs.Columns[1].HeaderText = "Right";
            this.grdPairs.Location = new Point(0, 18);
            this.grdPairs.Name = "grdPairs";
            this.grdPairs.RowHeadersVisible = false;
            this.grdPairs.Size = new Size(376, 110);
            this.grdPairs.TabIndex = 1;
            this.grdPairs.CellValueChanged += new DataGridViewCellEventHandler(this.grdPairs_CellValueChanged);
            // 
            // MatchPair
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.lblPairs);
            this.Controls.Add(this.grdPairs);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Name = "MatchPair";
            this.Size = new Size(380, 130);
            ((ISupportInitialize)(this.grdPairs)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
