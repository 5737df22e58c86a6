/*
 * Builds a tabbed property editor from an XML activity node and keeps that node in step with what
 * the user edits. Setting XmlData makes Parse drop the old pages and add one page per child of the
 * activity node. CreateBrilanixControls then turns each item, popup and setting child of that
 * page's node into an editor control, and GetLocation stacks these downward. Each editor is handed
 * its own XML node, and edits flow back into the document either inside those controls or in the
 * handlers here. Each handler then raises the single Changed event. PackName must be set before
 * XmlData for the normal-settings editors to receive it.
 */
using System;
using System.Windows.Forms;

using System.ComponentModel;
using System.Xml;
using GardaTia.Resources;
using System.Drawing;
using GardaTia.Logging;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Tab control whose pages and editors are rebuilt each time XmlData is assigned.
    /// </summary>
    public class BrilanixTabControl : TabControl, IBrilanixControl
    {
        /// <summary>
        /// Raised after any editor on any page reports a change, and after a brief-popup dialog is
        /// accepted. The sender is always this control and the arguments are null, except for
        /// question-list changes, which pass their own arguments through.
        /// </summary>
        [Category("Brilanix Control")]
        public event EventHandler Changed;

        private XmlNode popupNode = null;
        /// <summary>
        /// The activity node last assigned; its descendants are the nodes the editors read and
        /// write, so edits land in this node's document.
        /// </summary>
        private XmlNode _xmlData = null;

        private System.ComponentModel.IContainer components = null;

        public BrilanixTabControl()
        {
            InitializeComponent();
        }

        #region "Properties"

        /// <summary>
        /// Assigning null is ignored and keeps the current pages. Any other node is stored and
        /// fully rebuilds the pages, even when it is the same node as before.
        /// </summary>
        [Category("Brilanix Control")]
        public XmlNode XmlData
        {
            get { return _xmlData; }
            set
            {
                if (value != null)
                {
                    _xmlData = value;
                    Parse(_xmlData);
                }
            }
        }

        private string _packname = string.Empty;
        /// <summary>
        /// Handed to each normal-settings editor when it is built, so it only takes effect if set
        /// before XmlData; changing it later does not reach editors that already exist.
        /// </summary>
        public string PackName
        {
            get { return _packname; }
            set { _packname = value; }
        }
        #endregion

        #region "Methods"

        /// <summary>
        /// Replaces all pages with one page per child of activityNode, titled by that child's name
        /// attribute, and fills each page from the child's own children. Every child is expected to
        /// be an element with a name attribute; an activity node with no children yields a control
        /// with no pages.
        /// </summary>
        private void Parse(XmlNode activityNode)
        {
            // The old pages and their editors are released once cleared.
            TabPage[] oldPages = new TabPage[TabPages.Count];
            ((System.Collections.ICollection)TabPages).CopyTo(oldPages, 0);
            TabPages.Clear();
            foreach (TabPage oldPage in oldPages)
                oldPage.Dispose();

            // The check runs after the old pages are gone, so a rejected node leaves the control
            // with no pages and _xmlData already holding that node. Any name containing activity
            // in any case passes, such as Activity or subactivity.
            if (!activityNode.Name.ToLower().Contains("activity"))
                throw new ArgumentException("Not a valid xml string");

            if (activityNode.ChildNodes.Count > 0)
            {
                TabPage tabPage;

                foreach (XmlNode tabNode in activityNode.ChildNodes)
                {
                    tabPage = new TabPage();
                    tabPage.Text = tabNode.Attributes["name"].Value;
                    TabPages.Add(tabPage);

                    // Editors always land on the page just added, because CreateBrilanixControls takes
                    // the last page in TabPages.
                    CreateBrilanixControls(tabNode.ChildNodes);
                }
            }

            // Runs after every page is filled, so this background replaces the White set in
            // CreateBrilanixControls. AutoScroll lets a page hold more stacked editors than fit in
            // view.
            foreach (TabPage tb in TabPages)
            {
                tb.BackColor = SystemColors.Control;
                tb.AutoScroll = true;
            }
        }

        /// <summary>
        /// Turns each child of one page node into editors on the newest page. Children named item,
        /// popup or setting in any case are dispatched on their lower-cased type attribute; other
        /// names and unknown types add nothing. Positions come from GetLocation, so the XML order
        /// of the nodes is the top-to-bottom order on the page.
        /// </summary>
        private void CreateBrilanixControls(XmlNodeList nodes)
        {
            #region "Variables"
            TabPage currentTab;
            // Parse must add the page before calling here; with no pages, TabCount - 1 is -1 and
            // the indexer throws.
            currentTab = TabPages[TabCount - 1];
            currentTab.BackColor = Color.White;

            Label label;
            int defaultvalue, mval;
            NumericUpDown updown;
            ImageControl imgctrl;
            ComboBoxControl combo;
            BooleanControl blnctrl;
            Choice chctrl;
            ColorDlg clrctrl;
            FontDlg fntctrl;
            StringControl strctrl, numctrl;
            TextBoxControl txtctrl;

            SimplePopup spop;
            BriefPopup bpop;
            QuestionList ques;
            NormalSettings norm;           
            #endregion

            foreach (XmlNode node in nodes)
            {
                if (node.Name.ToLower().Equals("item"))
                {
                    // Every item must carry a type attribute, and the editor built follows from
                    // its lower-cased value.
                    switch (node.Attributes["type"].Value.ToLower())
                    {
                        case "updown":
                            // Display rule shared by every item type: an item without a display
                            // attribute is always shown. An item that has one is shown only when
                            // the value is exactly true, so True or TRUE hides it. Both branches
                            // build the same editor.
                            if (node != null && ((XmlElement)node).HasAttribute("display"))
                            {
                                if (node.Attributes["display"].Value == "true")
                                {
                                    label = new Label();
                                    label.Text = node.Attributes["name"].Value;
                                    label.Location = GetLocation(currentTab);
                                    // A non-numeric value leaves 0 instead of failing, but the
                                    // defaultvalue and max attributes themselves must exist.
                                    int.TryParse(node.Attributes["defaultvalue"].Value, out defaultvalue);
                                    int.TryParse(node.Attributes["max"].Value, out mval);

                                    updown = new NumericUpDown();
                                    updown.AutoSize = false;
                                    updown.Size = new Size(40, 20);
                                    // Maximum is set before Value so the default is checked
                                    // against this item's max. A default above max, or below the
                                    // control's default minimum of 0, makes NumericUpDown throw
                                    // ArgumentOutOfRangeException. For max=10 and defaultvalue=4
                                    // the box starts at 4.
                                    updown.Maximum = mval;
                                    updown.Value = defaultvalue;
                                    // The box writes its value back into defaultvalue, which it is
                                    // read from.
                                    updown.Tag = node;
                                    updown.ValueChanged += new EventHandler(updown_ValueChanged);
                                    // Centres the box vertically on the label: a 23-pixel label
                                    // and 20-pixel box gives an offset of (23-20)/2 = 1 downward.
                                    updown.Location = new Point(label.Location.X + label.Width + 5, label.Location.Y + (label.Height - updown.Height) / 2);
                                    // Adding the label before the box lets GetLocation see the
                                    // label's bottom edge first. For a label at Y 10 with height
                                    // 23, the box at Y 11 is skipped because 11 is not past 33,
                                    // and the next row starts at 35.
                                    currentTab.Controls.Add(label);
                                    currentTab.Controls.Add(updown);
                                }
                            }
                            else
                            {
                                // Same editor as above, built for an item with no display
                                // attribute.
                                label = new Label();
                                label.Text = node.Attributes["name"].Value;
                                label.Location = GetLocation(currentTab);
                                int.TryParse(node.Attributes["defaultvalue"].Value, out defaultvalue);
                                int.TryParse(node.Attributes["max"].Value, out mval);

                                updown = new NumericUpDown();
                                updown.AutoSize = false;
                                updown.Size = new Size(40, 20);
                                updown.Maximum = mval;
                                updown.Value = defaultvalue;
                                updown.Tag = node;
                                updown.ValueChanged += new EventHandler(updown_ValueChanged);
                                updown.Location = new Point(label.Location.X + label.Width + 5, label.Location.Y + (label.Height - updown.Height) / 2);
                                currentTab.Controls.Add(label);
                                currentTab.Controls.Add(updown);
                            }
                            break;
                        case "image":
                            if (node != null && ((XmlElement)node).HasAttribute("display"))
                            {
                                if (node.Attributes["display"].Value == "true")
                                {
                                    imgctrl = new ImageControl();
                                    imgctrl.Changed += new EventHandler(imgctrl_Changed);
                                    imgctrl.XmlData = node;
                                    // Each editor is named after its item.
                                    imgctrl.Name = node.Attributes["name"].Value;
                                    imgctrl.Location = GetLocation(currentTab);
                                    currentTab.Controls.Add(imgctrl);
                                }
                            }
                            else
                            {
                                imgctrl = new ImageControl();
                                imgctrl.Changed += new EventHandler(imgctrl_Changed);
                                imgctrl.XmlData = node;
                                imgctrl.Name = node.Attributes["name"].Value;
                                imgctrl.Location = GetLocation(currentTab);
                                currentTab.Controls.Add(imgctrl);
                            }
                            break;
                        case "combo":
                            if (node != null && ((XmlElement)node).HasAttribute("display"))
                            {
                                if (node.Attributes["display"].Value == "true")
                                {
                                    combo = new ComboBoxControl();
                                    // cmb_SelectedValueChanged writes selections back into the
                                    // item's value attribute, so combo items must carry that
                                    // attribute.
                                    combo.SelectedValueChanged += new EventHandler(cmb_SelectedValueChanged);
                                    combo.XmlData = node;
                                    combo.Name = node.Attributes["name"].Value;
                                    combo.Location = GetLocation(currentTab);
                                    currentTab.Controls.Add(combo);
                                }
                            }
                            else
                            {
                                combo = new ComboBoxControl();
                                combo.SelectedValueChanged += new EventHandler(cmb_SelectedValueChanged);
                                combo.XmlData = node;
                                combo.Name = node.Attributes["name"].Value;
                                combo.Location = GetLocation(currentTab);
                                currentTab.Controls.Add(combo);
                            }
                            break;
                        // Unlike the other item editors, the boolean editor is placed on the page
                        // before it receives its node.
                        case "boolean":
                            if (node != null && ((XmlElement)node).HasAttribute("display"))
                            {
                                if (node.Attributes["display"].Value == "true")
                                {
                                    blnctrl = new BooleanControl();
                                    blnctrl.Changed += new EventHandler(blnctrl_Changed);
                                    blnctrl.Name = node.Attributes["name"].Value;
                                    blnctrl.Location = GetLocation(currentTab);
                                    currentTab.Controls.Add(blnctrl);
                                    blnctrl.XmlData = node;
                                }
                            }
                            else
                            {
                                blnctrl = new BooleanControl();
                                blnctrl.Changed += new EventHandler(blnctrl_Changed);
                                blnctrl.Name = node.Attributes["name"].Value;
                                blnctrl.Location = GetLocation(currentTab);
                                currentTab.Controls.Add(blnctrl);
                                blnctrl.XmlData = node;
                            }
                            break;
                        case "choice":
                            if (node != null && ((XmlElement)node).HasAttribute("display"))
                            {
                                if (node.Attributes["display"].Value == "true")
                                {
                                    chctrl = new Choice();
                                    chctrl.Changed += new EventHandler(chctrl_Changed);
                                    chctrl.XmlData = node;
                                    chctrl.Name = node.Attributes["name"].Value;
                                    chctrl.Location = GetLocation(currentTab);
                                    currentTab.Controls.Add(chctrl);
                                }
                            }
                            else
                            {
                                chctrl = new Choice();
                                chctrl.Changed += new EventHandler(chctrl_Changed);
                                chctrl.XmlData = node;
                                chctrl.Name = node.Attributes["name"].Value;
                                chctrl.Location = GetLocation(currentTab);
                                currentTab.Controls.Add(chctrl);
                            }
                            break;
                        case "color":
                            if (node != null && ((XmlElement)node).HasAttribute("display"))
                            {
                                if (node.Attributes["display"].Value == "true")
                                {
                                    clrctrl = new ColorDlg();
                                    clrctrl.Changed += new EventHandler(clrctrl_Changed);
                                    clrctrl.XmlData = node;
                                    clrctrl.Name = node.Attributes["name"].Value;
                                    clrctrl.Location = GetLocation(currentTab);
                                    currentTab.Controls.Add(clrctrl);
                                }
                            }
                            else
                            {
                                clrctrl = new ColorDlg();
                                clrctrl.Changed += new EventHandler(clrctrl_Changed);
                                clrctrl.XmlData = node;
                                clrctrl.Name = node.Attributes["name"].Value;
                                clrctrl.Location = GetLocation(currentTab);
                                currentTab.Controls.Add(clrctrl);
                            }
                            break;
                        case "font":
                            if (node != null && ((XmlElement)node).HasAttribute("display"))
                            {
                                if (node.Attributes["display"].Value == "true")
                                {
                                    fntctrl = new FontDlg();
                                    fntctrl.Changed += new EventHandler(fntctrl_Changed);
                                    fntctrl.XmlData = node;
                                    fntctrl.Name = node.Attributes["name"].Value;
                                    fntctrl.Location = GetLocation(currentTab);
                                    currentTab.Controls.Add(fntctrl);
                                }
                            }
                            else
                            {
                                fntctrl = new FontDlg();
                                fntctrl.Changed += new EventHandler(fntctrl_Changed);
                                fntctrl.XmlData = node;
                                fntctrl.Name = node.Attributes["name"].Value;
                                fntctrl.Location = GetLocation(currentTab);
                                currentTab.Controls.Add(fntctrl);
                            }
                            break;
                        case "string":
                            if (node != null && ((XmlElement)node).HasAttribute("display"))
                            {
                                if (node.Attributes["display"].Value == "true")
                                {
                                    strctrl = new StringControl();
                                    strctrl.Changed += new EventHandler(strctrl_Changed);
                                    strctrl.XmlData = node;
                                    strctrl.Name = node.Attributes["name"].Value;
                                    strctrl.Location = GetLocation(currentTab);
                                    currentTab.Controls.Add(strctrl);
                                }
                            }
                            else
                            {
                                strctrl = new StringControl();
                                strctrl.Changed += new EventHandler(strctrl_Changed);
                                strctrl.XmlData = node;
                                strctrl.Name = node.Attributes["name"].Value;
                                strctrl.Location = GetLocation(currentTab);
                                currentTab.Controls.Add(strctrl);
                            }
                            break;
                        // Number items are built exactly like string items: a StringControl with
                        // the strctrl_Changed handler.
                        case "number":
                            if (node != null && ((XmlElement)node).HasAttribute("display"))
                            {
                                if (node.Attributes["display"].Value == "true")
                                {
                                    numctrl = new StringControl();
                                    numctrl.Changed += new EventHandler(strctrl_Changed);
                                    numctrl.XmlData = node;
                                    numctrl.Name = node.Attributes["name"].Value;
                                    numctrl.Location = GetLocation(currentTab);
                                    currentTab.Controls.Add(numctrl);
                                }
                            }
                            else
                            {
                                numctrl = new StringControl();
                                numctrl.Changed += new EventHandler(strctrl_Changed);
                                numctrl.XmlData = node;
                                numctrl.Name = node.Attributes["name"].Value;
                                numctrl.Location = GetLocation(currentTab);
                                currentTab.Controls.Add(numctrl);
                            }
                            break;
                        case "textbox":
                            if (node != null && ((XmlElement)node).HasAttribute("display"))
                            {
                                if (node.Attributes["display"].Value == "true")
                                {
                                    txtctrl = new TextBoxControl();
                                    txtctrl.Changed += new EventHandler(txtctrl_Changed);
                                    txtctrl.XmlData = node;
                                    txtctrl.Name = node.Attributes["name"].Value;
                                    txtctrl.Location = GetLocation(currentTab);
                                    currentTab.Controls.Add(txtctrl);
                                }
                            }
                            else
                            {
                                txtctrl = new TextBoxControl();
                                txtctrl.Changed += new EventHandler(txtctrl_Changed);
                                txtctrl.XmlData = node;
                                txtctrl.Name = node.Attributes["name"].Value;
                                txtctrl.Location = GetLocation(currentTab);
                                currentTab.Controls.Add(txtctrl);
                            }
                            break;
                        default:
                            break;
                    }
                }
                else if (node.Name.ToLower().Equals("popup"))
                {
                    // Popup nodes become SimplePopup or BriefPopup controls whose btnClick goes to
                    // popup_btnClick; unknown popup types add nothing.
                    switch (node.Attributes["type"].Value.ToLower())
                    {
                        case "simple":
                            // Unlike items, popups and settings have no default: the display
                            // attribute must be present, and only the exact value true builds the
                            // control.
                            if (node.Attributes["display"].Value == "true")
                            {
                                spop = new SimplePopup();
                                spop.XmlData = node;
                                popupNode = node;

                                spop.Location = GetLocation(currentTab);
                                currentTab.Controls.Add(spop);
                                spop.btnClick += new EventHandler(popup_btnClick);
                            }
                            break;
                        case "brief":
                            if (node.Attributes["display"].Value == "true")
                            {
                                bpop = new BriefPopup();
                                bpop.XmlData = node;
                                popupNode = node;

                                bpop.Location = GetLocation(currentTab);
                                currentTab.Controls.Add(bpop);
                                bpop.btnClick += new EventHandler(popup_btnClick);
                            }
                            break;
                        default:
                            break;
                    }
                }
                else if (node.Name.ToLower().Equals("setting"))
                {
                    // Setting nodes become a question-list or normal-settings editor; other
                    // setting types add nothing.
                    switch (node.Attributes["type"].Value.ToLower())
                    {
                        case "questionlist":
                            if (node.Attributes["display"].Value == "true")
                            {
                                ques = new QuestionList();
                                ques.Changed += new EventHandler(ques_Changed);
                                ques.XmlData = node;
                                ques.Location = GetLocation(currentTab);
                                currentTab.Controls.Add(ques);
                            }
                            break;
                        case "normal":
                            if (node.Attributes["display"].Value == "true")
                            {
                                norm = new NormalSettings();
                                norm.Changed += new EventHandler(norm_Changed);
                                // Set before XmlData, matching the order required of this
                                // control's own PackName.
                                norm.PackName = this.PackName;
                                norm.XmlData = node;
                                norm.Location = GetLocation(currentTab);
                                currentTab.Controls.Add(norm);
                            }
                            break;
                        default:
                            break;
                    }
                }
            }
        }

        #region "Event Handlers"

        /// <summary>
        /// Each handler of this kind only forwards an editor's change as this control's Changed
        /// event with null arguments. If nothing is subscribed, the event is skipped.
        /// </summary>
        private void chctrl_Changed(object sender, EventArgs e)
        {
            if (Changed != null)
            {
                Changed(this, null);
            }
        }

        private void blnctrl_Changed(object sender, EventArgs e)
        {
            if (Changed != null)
            {
                Changed(this, null);
            }
        }

        private void norm_Changed(object sender, EventArgs e)
        {
            if (Changed != null)
            {
                Changed(this, null);
            }
        }

        /// <summary>
        /// Copies the newly selected value into the item node's value attribute before raising
        /// Changed, so listeners see the document already updated. The sender must be a
        /// ComboBoxControl whose node has a value attribute.
        /// </summary>
        private void cmb_SelectedValueChanged(object sender, EventArgs e)
        {
            ComboBoxControl cmb = sender as ComboBoxControl;
            cmb.XmlData.Attributes["value"].Value = cmb.SelectedValue;

            if (Changed != null)
            {
                Changed(this, null);
            }
        }

        /// <summary>
        /// The box's Tag is the item node it was built from. Its current value is stored back there
        /// as text, so 7 becomes "7", and then Changed is raised.
        /// </summary>
        private void updown_ValueChanged(object sender, EventArgs e)
        {
            NumericUpDown updown = sender as NumericUpDown;
            ((XmlNode)updown.Tag).Attributes["defaultvalue"].Value = updown.Value.ToString();

            if (Changed != null)
            {
                Changed(this, null);
            }
        }

        private void imgctrl_Changed(object sender, EventArgs e)
        {
            if (Changed != null)
            {
                Changed(this, null);
            }
        }

        private void clrctrl_Changed(object sender, EventArgs e)
        {
            if (Changed != null)
            {
                Changed(this, null);
            }
        }

        private void fntctrl_Changed(object sender, EventArgs e)
        {
            if (Changed != null)
            {
                Changed(this, null);
            }
        }

        private void strctrl_Changed(object sender, EventArgs e)
        {
            if (Changed != null)
            {
                Changed(this, null);
            }
        }

        private void txtctrl_Changed(object sender, EventArgs e)
        {
            if (Changed != null)
            {
                Changed(this, null);
            }
        }

        /// <summary>
        /// Unlike the other editors, passes the question list's own event arguments on instead of
        /// null.
        /// </summary>
        private void ques_Changed(object sender, EventArgs e)
        {
            if (Changed != null)
                Changed(this, e);
        }

        /// <summary>
        /// Handles a popup's button. A simple popup opens a question-list window only when its name
        /// contains question in any case; other simple popups do nothing. A brief popup opens a
        /// modal item editor on a copy of its node and, on OK, swaps the edited copy into the
        /// document in place of the original element.
        /// </summary>
        private void popup_btnClick(object sender, EventArgs e)
        {
            if (sender is SimplePopup)
            {
                SimplePopup spop = sender as SimplePopup;
                
                if (spop.XmlData.Attributes["name"].Value.ToLower().Contains("question"))
                {
                    // Shown modeless on the popup node's first child, so this handler returns at
                    // once and raises no Changed itself.
                    frmQuestionList frm = new frmQuestionList();
                    frm.StartPosition = FormStartPosition.CenterScreen;
                    frm.XmlData = spop.XmlData.FirstChild;
                    frm.Show(ResourceHandler.GetPowerPointIWin32Window());                   
                }
            }

            if (sender is BriefPopup)
            {
                BriefPopup bpop = sender as BriefPopup;

                frmItems frm = new frmItems();
                // Changes the dialog reports while open are forwarded at once through
                // items_Changed, even if the dialog is then cancelled.
                frm.Changed += new EventHandler(items_Changed);
                frm.Text = ResourceHandler.ApplicationName + " - " + bpop.XmlData.Attributes["name"].Value;
                frm.FormBorderStyle = FormBorderStyle.FixedSingle;
                frm.StartPosition = FormStartPosition.CenterScreen;
                // XmlNode.Clone makes a deep copy that belongs to the same document but sits
                // outside its tree. The dialog's edits therefore touch nothing live, and Cancel
                // leaves the document as it was.
                frm.XmlData = bpop.XmlData.Clone();

                if (frm.ShowDialog(ResourceHandler.GetPowerPointIWin32Window()) == DialogResult.OK)
                {
                    // The popup control is pointed at the node the dialog returns, before that
                    // node is placed in the tree.
                    bpop.XmlData = frm.XmlData;
                    XmlNode pNode = null;
                    // Looks up the live popup element, spelt as this one, by name in the whole
                    // document; the first same-named popup wins.
                    XmlNodeList popups = bpop.XmlData.OwnerDocument.GetElementsByTagName(bpop.XmlData.Name);

                    // The edited copy is not in the tree yet, so it cannot match itself here; the
                    // match is the original element. Every candidate needs a name attribute.
                    foreach (XmlNode popup in popups)
                    {
                        if (popup.Attributes["name"].Value.Equals(bpop.XmlData.Attributes["name"].Value))
                        {
                            pNode = popup;
                            break;
                        }
                    }

                    // Inserting before removing puts the edited node at the original's position
                    // among its siblings, using the original as the reference point while it is
                    // still attached.
                    pNode.ParentNode.InsertBefore(frm.XmlData, pNode);
                    pNode.ParentNode.RemoveChild(pNode);

                    if (Changed != null)
                        Changed(this, null);
                }
                // Runs for both OK and Cancel, once ShowDialog has returned.
                frm.Dispose();
            }
        }

        private void items_Changed(object sender, EventArgs e)
        {
            if (Changed != null)
                Changed(this, null);
        }

        #endregion

        /// <summary>
        /// Returns the spot for the next control on a page: (10, 10) on an empty page, otherwise X
        /// 10 and 2 pixels below the bottom edge found by the scan.
        /// </summary>
        private Point GetLocation(TabPage currentTab)
        {
            Point p = new Point();

            if (currentTab.Controls.Count <= 0)
            {
                p.X = 10;
                p.Y = 10;
            }
            else
            {
                int height = 0;

                // Scans controls in the order they were added and only moves height when a control
                // starts below the bottom recorded so far. A control that starts above that bottom
                // but reaches further down is not counted.
                foreach (Control c in currentTab.Controls)
                    if (c.Location.Y > height)
                        height = c.Location.Y + c.Height;

                p.X = 10;
                p.Y = height + 2;
            }

            return p;
        }

        #endregion
        /// <summary>
        /// Releases the components container, then the base tab control, which disposes its pages
        /// and their editors.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Only creates the empty components container; all pages come from XmlData.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
    }
}
