/*
 * Turns one XML settings section into a vertical stack of editor controls inside this panel, and
 * keeps that stack in step with the XML. Assigning XmlData runs Parse, which reads each child's
 * "type" attribute, creates the matching editor, places it below the lowest control via
 * GetLocation and grows the panel's height. Editors report edits through their Changed events, and
 * the handlers here re-raise them as this control's own Changed. A combo whose node has "hookId"
 * rebuilds, on each selection, the children whose "dependentOf" names it, chosen by their "index".
 * PackName must be set before XmlData, because Parse reads it to resolve image paths.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.Xml;
using GardaTia.Resources;
using System.IO;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// A UserControl whose children, apart from the designer's lblName and pnlLine, are created at
    /// run time from XML. Its Height is grown by hand as controls are added, not by layout. Its
    /// Controls collection is what GetLocation and the combo handler scan, so any control added to
    /// it from outside also shifts where new editors go and may be removed by a selection change.
    /// </summary>
    public class NormalSettings : UserControl, IBrilanixControl
    {
        #region Variables

        /// <summary>
        /// The section last passed to XmlData. cmbctrl_SelectedValueChanged walks this node's
        /// children again on every hook selection to decide which dependent editors to rebuild, so
        /// it must be the section the editors were built from.
        /// </summary>
        XmlNode _xmlData = null;
        
        /// <summary>
        /// Pack name that PacksRecord.GetPackPath turns into a folder when image file names are
        /// resolved. Parse and the combo handler read it while they run. It must therefore be
        /// assigned before XmlData for the pack's own "Default Background" folder to take part in
        /// the lookup.
        /// </summary>
        private string _packname = string.Empty;
        #endregion Variables

        #region Ctor

        /// <summary>
        /// After construction only lblName and pnlLine exist and the panel is 18 pixels high; every
        /// other control appears when XmlData is set.
        /// </summary>
        public NormalSettings()
        {
            InitializeComponent();
        }

        #endregion Ctor

        #region Public Events

        // event to raise whenever anything changes..
        [Category("Brilanix Control")]
        public event EventHandler   Changed;

        #endregion Public Events

        #region Properties


        /// <summary>
        /// Sets and Gets the label name for this group.
        /// </summary>
        [Category("Brilanix Control")]
        public string LabelName
        {
            // Reads the caption straight from lblName; Parse overwrites it with the section's
            // "name" attribute.
            get { return lblName.Text; }
            // lblName is AutoSize, so a longer caption widens the label; pnlLine stays at its
            // designer position and is not moved to follow it.
            set { lblName.Text = value; }
        }

        /// <summary>
        /// Sets and Gets the xml data for this custom control.
        /// </summary>
        [Category("Brilanix Control")]
        public XmlNode XmlData      
        {
            // Returns the stored node itself, not a copy, so attribute writes made through it,
            // such as the combo handler's "value" updates, are visible to whoever holds the same
            // document.
            get { return _xmlData; }
            set 
            { 
                // A null assignment is ignored: the previous node and every control built from it
                // stay in place.
                if (value != null)
                {
                    // Stored before parsing, so XmlData already returns the new section while
                    // Parse runs and while any handler fires during it.
                    _xmlData = value;
                    // Parse only appends controls and never removes any, so assigning a second
                    // section stacks its editors under the first set and grows the height further.
                    Parse(_xmlData);
                }
            }
        }
        
        /// <summary>
        /// Plain storage with no checks. Changing it later does not re-resolve image paths that
        /// Parse has already registered in ResourceHandler.Images.
        /// </summary>
        public string PackName
        {
            get
            {
                return _packname;
            }
            set
            {
                _packname = value;
            }
        }

        #endregion Properties

        #region Private Methods

        /// <summary>
        /// Parses and packs the setting sections..
        /// </summary>
        /// <param name="xmlData">Setting section xml string.</param>
        private void Parse(XmlNode xmlData)
        {
            // The section's element name must contain "setting" in any letter case, so "Setting",
            // "settings" or "GroupSettings" all pass. Anything else stops parsing with an
            // ArgumentException before any control is created. The combo handler later applies a
            // stricter test of its own.
            if (!xmlData.Name.ToLower().Contains("setting"))
            {
                throw new ArgumentException("Not a valid xml string.");
            }

            // The section must carry a "name" attribute, or this line throws a
            // NullReferenceException. Its value becomes the group caption shown in lblName.
            this.LabelName = xmlData.Attributes["name"].Value;

            if (xmlData != null)
            {
                // The cast needs the section to be an element. An optional "help" attribute adds a
                // wrapped explanatory label below everything placed so far, before any editor.
                if (((XmlElement)xmlData).HasAttribute("help"))
                {
                    Label lblHelp = new Label();
                    // The combo handler looks for the name "lblHelp" so that it leaves this label
                    // in place when it clears editors.
                    lblHelp.Name = "lblHelp";
                    lblHelp.Text = xmlData.Attributes["help"].Value;
                    lblHelp.Location = this.GetLocation(this);
                    // The width is fixed at 360 and AutoSize is turned off, so the text wraps
                    // within that width and the height can be set from the measurement below.
                    lblHelp.Width = 360;
                    lblHelp.AutoSize = false;
                    Size size = lblHelp.Size;
                    SizeF stringSize = new SizeF();
                    // MeasureString with a width limit returns the height of the text as wrapped
                    // at that width. It measures in this panel's Font, which the label inherits as
                    // an ambient property once it is added, because the label's own Font is never
                    // set.
                    using (Graphics g = lblHelp.CreateGraphics())
                        stringSize = g.MeasureString(
                        lblHelp.Text, this.Font, size.Width);
                    // The measured height is truncated to an int and 2 pixels are added. For
                    // example, text measuring 27.6 high gives a label 29 pixels high.
                    lblHelp.Height = ((int)stringSize.Height) + 2;
                    this.Controls.Add(lblHelp);
                    // The panel grows by the label height plus a 4-pixel gap, so a 29-pixel label
                    // adds 33 to Height.
                    this.Height += lblHelp.Height + 4;
                }
            }
            // Every child node is treated as an element with a "type" attribute. A text or comment
            // child has no attributes, and an element without "type" has no such attribute, so
            // either one throws a NullReferenceException here. Type names are compared in lower
            // case. Unknown types are skipped because the switch has no default.
            foreach (XmlNode xmlnode in xmlData.ChildNodes)
            {
                // Every case keeps one display rule. With no "display" attribute the editor is
                // built. With "display" exactly "true", case-sensitive, the same steps run in a
                // second copy. Any other value, such as "false" or "True", skips the node
                // entirely.
                switch (xmlnode.Attributes["type"].Value.ToLower())
                {
                    case "string":
                        #region string.
                        if (xmlnode != null)
                        {
                            if (((XmlElement)xmlnode).HasAttribute("display") == false)  
                            {
                                // The string editor is created, wired and given its node before
                                // dependentOf is checked. A node with dependentOf therefore still
                                // produces an editor, but that editor is never added to the panel;
                                // the combo handler builds a fresh one when a selection matches.
                                StringControl strctrl = new StringControl();
                                strctrl.Changed += new EventHandler(strctrl_Changed);
                                strctrl.XmlData = xmlnode;
                                // Only independent nodes are placed at load. Dependent ones wait
                                // for their hook combo.
                                if (xmlnode.Attributes["dependentOf"] == null)
                                {
                                    strctrl.Location = this.GetLocation(this);
                                    this.Controls.Add(strctrl);
                                    // Each placed editor adds its height plus an 8-pixel gap,
                                    // while GetLocation leaves only 5 pixels between controls. The
                                    // panel therefore ends up a few pixels taller than its
                                    // contents per editor.
                                    this.Height += strctrl.Height + 8;
                                }
                            }
                            else
                            {
                                // Same steps as the branch above, for nodes whose display is
                                // "true".
                                if (xmlnode.Attributes["display"].Value == "true")
                                {
                                    StringControl strctrl = new StringControl();
                                    strctrl.Changed += new EventHandler(strctrl_Changed);
                                    strctrl.XmlData = xmlnode;
                                    if (xmlnode.Attributes["dependentOf"] == null)
                                    {
                                        strctrl.Location = this.GetLocation(this);
                                        this.Controls.Add(strctrl);
                                        this.Height += strctrl.Height + 8;
                                    }
                                }
                            }
                        }
                        #endregion string.
                        break;

                    case "combo":
                        #region Combo
                        if (xmlnode != null)
                        {
                            if (((XmlElement)xmlnode).HasAttribute("display") == false)
                            {
                                // Unlike the other types, the combo is positioned and added before
                                // its XmlData is set, and SelectedValueChanged is attached only
                                // when it is placed. A dependent combo node still gets its XmlData
                                // assigned below, but it is neither shown nor hooked here.
                                ComboBoxControl cmbctrl = new ComboBoxControl();
                                if (xmlnode.Attributes["dependentOf"] == null)  // Now create only those controls whose "dependendOf" attribute is null.
                                {
                                    cmbctrl.Location = this.GetLocation(this);
                                    this.Controls.Add(cmbctrl);
                                    cmbctrl.SelectedValueChanged += new EventHandler(cmbctrl_SelectedValueChanged);
                                    // A combo adds only its own height, with no 8-pixel gap.
                                    this.Height += cmbctrl.Height;
                                }
                                // The handler is attached before XmlData is assigned. If loading
                                // the node raises SelectedValueChanged,
                                // cmbctrl_SelectedValueChanged already runs during Parse and can
                                // rebuild dependents before the remaining children have been
                                // parsed.
                                cmbctrl.XmlData = xmlnode;
                            }
                            else
                            {
                                if (xmlnode.Attributes["display"].Value == "true")
                                {

                                    // Second copy of the combo steps, for display "true".
                                    ComboBoxControl cmbctrl = new ComboBoxControl();
                                    if (xmlnode.Attributes["dependentOf"] == null)  // Now create only those controls whose "dependendOf" attribute is null.
                                    {
                                        cmbctrl.Location = this.GetLocation(this);
                                        this.Controls.Add(cmbctrl);
                                        cmbctrl.SelectedValueChanged += new EventHandler(cmbctrl_SelectedValueChanged);
                                        this.Height += cmbctrl.Height;
                                    }
                                    cmbctrl.XmlData = xmlnode;
                                }

                            }

                        }
                        #endregion Combo
                        break;
                    case "supercombo":
                        #region supercombo
                        if (xmlnode != null)
                        {
                            if (((XmlElement)xmlnode).HasAttribute("display") == false)
                            {
                                // SuperCombo, text box, choice, scenario, match-pair and number
                                // editors do not check dependentOf in Parse. They are placed
                                // whenever the display rule allows, even when their node has
                                // dependentOf.
                                SuperCombo sc = new SuperCombo();
                                sc.Changed += new EventHandler(sc_Changed);
                                sc.XmlData = xmlnode;
                                sc.Location = this.GetLocation(this);
                                this.Controls.Add(sc);
                                this.Height += sc.Height + 8;
                            }
                            else
                            {
                                if (xmlnode.Attributes["display"].Value == "true")
                                {
                                    // Display "true" copy of the SuperCombo steps.
                                    SuperCombo sc = new SuperCombo();
                                    sc.Changed += new EventHandler(sc_Changed);
                                    sc.XmlData = xmlnode;
                                    sc.Location = this.GetLocation(this);
                                    this.Controls.Add(sc);
                                    this.Height += sc.Height + 8;
                                }
                            }

                        }
                        #endregion supercombo
                        break;
                    case "font":
                        #region Font
                        if (xmlnode != null)
                        {
                            if (((XmlElement)xmlnode).HasAttribute("display") == false)
                            {
                                // The font editor follows the string editor's pattern: it is
                                // created and loaded first, and placed only when the node has no
                                // dependentOf.
                                FontDlg fntdlg = new FontDlg();
                                fntdlg.Changed += new EventHandler(fntdlg_Changed);
                                fntdlg.XmlData = xmlnode;
                                if (xmlnode.Attributes["dependentOf"] == null)
                                {
                                    fntdlg.Location = this.GetLocation(this);
                                    this.Controls.Add(fntdlg);
                                    this.Height += fntdlg.Height + 8;
                                }
                            }
                            else
                            {
                                if (xmlnode.Attributes["display"].Value == "true")
                                {
                                    // Display "true" copy of the font steps.
                                    FontDlg fntdlg = new FontDlg();
                                    fntdlg.Changed += new EventHandler(fntdlg_Changed);
                                    fntdlg.XmlData = xmlnode;
                                    if (xmlnode.Attributes["dependentOf"] == null)
                                    {
                                        fntdlg.Location = this.GetLocation(this);
                                        this.Controls.Add(fntdlg);
                                        this.Height += fntdlg.Height + 8;
                                    }
                                }

                            }
                        }
                        #endregion Font
                        break;
                    case "color":
                        #region Color
                        if (xmlnode != null)
                        {
                            if (((XmlElement)xmlnode).HasAttribute("display") == false)
                            {
                                // The color editor follows the same pattern as font and string.
                                ColorDlg clrdlg = new ColorDlg();
                                clrdlg.Changed += new EventHandler(clrdlg_Changed);
                                clrdlg.XmlData = xmlnode;
                                if (xmlnode.Attributes["dependentOf"] == null)
                                {
                                    clrdlg.Location = this.GetLocation(this);
                                    this.Controls.Add(clrdlg);
                                    this.Height += clrdlg.Height + 8;
                                }
                            }
                            else
                            {
                                if (xmlnode.Attributes["display"].Value == "true")
                                {

                                    // Display "true" copy of the color steps.
                                    ColorDlg clrdlg = new ColorDlg();
                                    clrdlg.Changed += new EventHandler(clrdlg_Changed);
                                    clrdlg.XmlData = xmlnode;
                                    if (xmlnode.Attributes["dependentOf"] == null)
                                    {
                                        clrdlg.Location = this.GetLocation(this);
                                        this.Controls.Add(clrdlg);
                                        this.Height += clrdlg.Height + 8;
                                    }
                                }

                            }

                        }
                        #endregion Color
                        break;

                    case "boolean":
                        #region Boolean
                        if (xmlnode != null)
                        {
                            if (((XmlElement)xmlnode).HasAttribute("display") == false)
                            {
                                // The boolean editor is positioned and added to the panel before
                                // it receives its node. The height added below is read after
                                // loading, so it reflects whatever size the editor takes on from
                                // the node.
                                BooleanControl boolctrl = new BooleanControl();
                                boolctrl.Changed += new EventHandler(boolctrl_Changed);
                                boolctrl.Location = this.GetLocation(this);
                                this.Controls.Add(boolctrl);
                                boolctrl.XmlData = xmlnode;
                                this.Height += boolctrl.Height +8;
                            }
                            else
                            {
                                if (xmlnode.Attributes["display"].Value == "true")
                                {

                                    // Display "true" copy of the boolean steps.
                                    BooleanControl boolctrl = new BooleanControl();
                                    boolctrl.Changed += new EventHandler(boolctrl_Changed);
                                    boolctrl.Location = this.GetLocation(this);
                                    this.Controls.Add(boolctrl);
                                    boolctrl.XmlData = xmlnode;
                                    this.Height += boolctrl.Height +8;
                                }

                            }

                        }
                        #endregion Boolean
                        break;

                    case "textbox":
                        #region TextBox
                        if (xmlnode != null)
                        {
                            if (((XmlElement)xmlnode).HasAttribute("display") == false)
                            {
                                // The text box editor is wired to txtctrl_Changed and always
                                // placed, regardless of dependentOf.
                                TextBoxControl txtctrl = new TextBoxControl();
                                txtctrl.Changed += new EventHandler(txtctrl_Changed);
                                txtctrl.XmlData = xmlnode;
                                txtctrl.Location = this.GetLocation(this);
                                this.Controls.Add(txtctrl);
                                this.Height += txtctrl.Height + 8;
                            }
                            else
                            {
                                if (xmlnode.Attributes["display"].Value == "true")
                                {
                                    // Display "true" copy of the text box steps.
                                    TextBoxControl txtctrl = new TextBoxControl();
                                    txtctrl.Changed += new EventHandler(txtctrl_Changed);
                                    txtctrl.XmlData = xmlnode;
                                    txtctrl.Location = this.GetLocation(this);
                                    this.Controls.Add(txtctrl);
                                    this.Height += txtctrl.Height + 8;
                                }

                            }

                        }
                        #endregion TextBox
                        break;

                    case "choice":
                        #region Choice
                        if (xmlnode != null)
                        {
                            if (((XmlElement)xmlnode).HasAttribute("display") == false)
                            {
                                // The choice editor is always placed, regardless of dependentOf. A
                                // later hook selection removes it again, because the combo
                                // handler's removal scan clears Choice controls.
                                Choice choicectrl = new Choice();
                                choicectrl.Changed += new EventHandler(choicectrl_Changed);
                                choicectrl.XmlData = xmlnode;
                                choicectrl.Location = this.GetLocation(this);
                                this.Controls.Add(choicectrl);
                                this.Height += choicectrl.Height + 8;
                            }
                            else
                            {
                                if (xmlnode.Attributes["display"].Value == "true")
                                {
                                    // Display "true" copy of the choice steps.
                                    Choice choicectrl = new Choice();
                                    choicectrl.Changed += new EventHandler(choicectrl_Changed);
                                    choicectrl.XmlData = xmlnode;
                                    choicectrl.Location = this.GetLocation(this);
                                    this.Controls.Add(choicectrl);
                                    this.Height += choicectrl.Height + 8;
                                }

                            }
                        }
                        #endregion Choice
                        break;

                    case "scn":
                        #region Scenario
                        if (xmlnode != null)
                        {
                            if (((XmlElement)xmlnode).HasAttribute("display") == false)  
                            {
                                // Scenario and match-pair editors get no Changed handler, so edits
                                // made in them do not raise this control's Changed.
                                ScenarioType s = new ScenarioType();
                                s.XmlData = xmlnode;
                                s.Location = this.GetLocation(this);
                                this.Controls.Add(s);
                                this.Height += s.Height + 8;
                            }
                            else
                            {
                                if (xmlnode.Attributes["display"].Value == "true")
                                {
                                    // Display "true" copy of the scenario steps.
                                    ScenarioType s = new ScenarioType();
                                    s.XmlData = xmlnode;
                                    s.Location = this.GetLocation(this);
                                    this.Controls.Add(s);
                                    this.Height += s.Height + 8;
                                }
                            }
                        }
                        #endregion Scenario
                        break;

                    case "mtp":
                        #region MatchThePair
                        if (xmlnode != null)
                        {
                            if (((XmlElement)xmlnode).HasAttribute("display") == false)  
                            {
                                // Match-pair editors are placed like scenario editors, with the
                                // same fixed 8-pixel gap.
                                MatchPair m = new MatchPair();
                                m.XmlData = xmlnode;
                                m.Location = this.GetLocation(this);
                                this.Controls.Add(m);
                                this.Height += m.Height + 8;
                            }
                            else
                            {
                                if (xmlnode.Attributes["display"].Value == "true")
                                {
                                    // Display "true" copy of the match-pair steps.
                                    MatchPair m = new MatchPair();
                                    m.XmlData = xmlnode;
                                    m.Location = this.GetLocation(this);
                                    this.Controls.Add(m);
                                    this.Height += m.Height + 8;
                                }
                            }
                        }
                        #endregion MatchThePair
                        break;

                    case "number":
                        #region Quiz Timer
                        if (xmlnode != null)
                        {
                            if (((XmlElement)xmlnode).HasAttribute("display") == false)
                            {
                                // A "number" node is edited with the same StringControl as
                                // "string", but it is wired to intctrl_Changed and, unlike
                                // "string", it is placed even when dependentOf is present.
                                StringControl strctrl = new StringControl();
                                strctrl.Changed += new EventHandler(intctrl_Changed);
                                strctrl.XmlData = xmlnode;
                                strctrl.Location = this.GetLocation(this);
                                this.Controls.Add(strctrl);
                                this.Height += strctrl.Height + 8;
                            }
                            else
                            {
                                if (xmlnode.Attributes["display"].Value == "true")
                                {
                                    // Display "true" copy of the number steps.
                                    StringControl strctrl = new StringControl();
                                    strctrl.Changed += new EventHandler(intctrl_Changed);
                                    strctrl.XmlData = xmlnode;
                                    strctrl.Location = this.GetLocation(this);
                                    this.Controls.Add(strctrl);
                                    this.Height += strctrl.Height + 8;
                                }
                            }
                        }
                        #endregion Quiz Timer
                        break;

                    case "image":
                        if (xmlnode != null)
                        {
                            if (((XmlElement)xmlnode).HasAttribute("display") == false)
                            {
                                // The image editor is created and wired first, but only a node
                                // without dependentOf gets its XmlData, is placed and has its file
                                // registered. A dependent image node leaves behind an editor that
                                // is never added here.
                                ImageControl imgctrl = new ImageControl();
                                imgctrl.Changed += new EventHandler(imgcntrl_Changed);
                                if (!((XmlElement)xmlnode).HasAttribute("dependentOf"))
                                {
                                    imgctrl.XmlData = xmlnode;

                                    imgctrl.Location = this.GetLocation(this);
                                    this.Controls.Add(imgctrl);
                                    this.Height += imgctrl.Height + 8;

                                    // The "value" attribute holds the file name followed by
                                    // '*'-separated parts, and only the text before the first '*'
                                    // is kept. For example, "sky.jpg*800*600" gives "sky.jpg",
                                    // while a value with no '*' is used whole. A missing "value"
                                    // attribute throws.
                                    string fileName = xmlnode.Attributes["value"].Value.Split("*".ToCharArray())[0];
                                    string fullPath = string.Empty;
                                    // The pack's own "Default Background" folder is tried first.
                                    // If the file is not there, the Images folder under
                                    // ResourceHandler.AppDataPath is used without checking that
                                    // the file exists. For example, pack path P gives P\Default
                                    // Background\sky.jpg first, then AppDataPath\Images\sky.jpg.
                                    if (File.Exists(PacksRecord.GetPackPath(_packname) + "\\Default Background\\" + fileName))
                                    {
                                        fullPath = PacksRecord.GetPackPath(_packname) + "\\Default Background\\" + fileName;
                                    }
                                    else
                                    {
                                        fullPath = ResourceHandler.AppDataPath + @"\Images\" + fileName;
                                    }
                                    // The resolved path is recorded in ResourceHandler.Images
                                    // under the node's "name" attribute. Nothing here looks for an
                                    // existing key, so each parse of the same node adds another
                                    // entry.
                                    ResourceHandler.Images.Add(new DictionaryEntry(xmlnode.Attributes["name"].Value, fullPath));
                                }
                            }
                            else
                            {
                                if (xmlnode.Attributes["display"].Value == "true")
                                {
                                    // Display "true" copy of the image steps, including the same
                                    // path resolution and registration.
                                    ImageControl imgctrl = new ImageControl();
                                    imgctrl.Changed += new EventHandler(imgcntrl_Changed);
                                    if (!((XmlElement)xmlnode).HasAttribute("dependentOf"))
                                    {
                                        imgctrl.XmlData = xmlnode;

                                        imgctrl.Location = this.GetLocation(this);
                                        this.Controls.Add(imgctrl);
                                        this.Height += imgctrl.Height + 8;

                                        string fileName = xmlnode.Attributes["value"].Value.Split("*".ToCharArray())[0];
                                        string fullPath = string.Empty;
                                        if (File.Exists(PacksRecord.GetPackPath(_packname) + "\\Default Background\\" + fileName))
                                        {
                                            fullPath = PacksRecord.GetPackPath(_packname) + "\\Default Background\\" + fileName;
                                        }
                                        else
                                        {
                                            fullPath = ResourceHandler.AppDataPath + @"\Images\" + fileName;
                                        }
                                        ResourceHandler.Images.Add(new DictionaryEntry(xmlnode.Attributes["name"].Value, fullPath));
                                    }
                                }
                            }
                        }
                        break;
                }
            }
        }

        #region Event Handlers
        /// <summary>
        /// Every editor handler below has the same body. It re-raises Changed with this panel as
        /// sender and null event arguments, so subscribers learn only that something in the section
        /// changed, not which editor or value changed.
        /// </summary>
        private void boolctrl_Changed(object sender, EventArgs e)
        {
            if (this.Changed != null)
            {
                this.Changed(this, null);
            }
        }
        /// <summary>
        /// Forwards changes from Choice editors placed by Parse or rebuilt by the combo handler.
        /// </summary>
        private void choicectrl_Changed(object sender, EventArgs e)
        {
            if (this.Changed != null)
            {
                this.Changed(this, null);
            }
        }
       

        /// <summary>
        /// Forwards changes reported by the frmItems dialog that popup_btnClick opens for a brief
        /// popup.
        /// </summary>
        void items_Changed(object sender, EventArgs e)
        {
            if (Changed != null)
                Changed(this, null);
        }

        /// <summary>
        /// Click handler for popup buttons. Within this class it is attached only to BriefPopup
        /// controls built by cmbctrl_SelectedValueChanged. The sender's runtime type chooses which
        /// dialog opens.
        /// </summary>
        void popup_btnClick(object sender, EventArgs e)
        {
            if (sender is SimplePopup)
            {
                SimplePopup simple = sender as SimplePopup;
                // A SimplePopup opens the question list only when its node's name contains
                // "question" in any case, and hands over the node's first child. The form is shown
                // modeless, so no result is read back and nothing is written to the XML here.
                if (simple.XmlData.Attributes["name"].Value.ToLower().Contains("question"))
                {
                    frmQuestionList questionList = new frmQuestionList();
                    questionList.StartPosition = FormStartPosition.CenterScreen;
                    questionList.XmlData = simple.XmlData.FirstChild;
                    // Passing the owner window from ResourceHandler makes the question list an
                    // owned form, which stays above its owner.
                    questionList.Show(ResourceHandler.GetPowerPointIWin32Window());
                }
            }

            // A BriefPopup opens frmItems modally on a clone of its node. Cancelling therefore
            // leaves the document untouched, and only OK writes the edit back.
            if (sender is BriefPopup)
            {
                BriefPopup brief = sender as BriefPopup;
                frmItems items = new frmItems();
                items.Changed += new EventHandler(items_Changed);
                // The title joins the application name and the node's "name": with ApplicationName
                // "App" and a node named "Rounds", the title reads "App - Rounds".
                items.Text = ResourceHandler.ApplicationName + " - " + brief.XmlData.Attributes["name"].Value;
                items.FormBorderStyle = FormBorderStyle.FixedSingle;
                items.StartPosition = FormStartPosition.CenterScreen;

                XmlNode parent = brief.XmlData.ParentNode;
                foreach (XmlNode itemNode in parent.ChildNodes)
                {
                    // The popup's siblings are scanned for the first element whose name contains
                    // "Item" and whose "genre" is "showQsScore". Any sibling whose name contains
                    // "Item" must carry "genre", or reading it throws. With no match,
                    // ShowQuesSetScore keeps whatever default the form has.
                    if (itemNode.Name.Contains("Item") && itemNode.Attributes["genre"].Value == "showQsScore")
                    {
                        // Convert.ToBoolean accepts "true" or "false" in any case; any other value
                        // throws a FormatException and the dialog never opens.
                        items.ShowQuesSetScore = Convert.ToBoolean(itemNode.Attributes["value"].Value);
                        break;
                    }
                }
                // Clone copies the element deeply and keeps the same OwnerDocument, which the
                // InsertBefore below relies on. The clone has no parent, so edits made in the
                // dialog do not touch the live tree.
                items.XmlData = brief.XmlData.Clone();
                if (items.ShowDialog(ResourceHandler.GetPowerPointIWin32Window()) == DialogResult.OK)
                {
                    // The popup now holds the edited node. The lookup below uses this node's tag
                    // and "name", so an edit that renames it matches a different element or none
                    // at all.
                    brief.XmlData = items.XmlData;
                    XmlNode popupNode = null;
                    // Searches the whole owner document, not just this section, for popup
                    // elements spelt as this one. The first one whose "name" matches is the node to
                    // replace. Names must therefore be unique across the document. If none
                    // matches, popupNode stays null and the next lines throw.
                    XmlNodeList popupNodes = brief.XmlData.OwnerDocument.GetElementsByTagName(brief.XmlData.Name);
                    foreach (XmlNode node in popupNodes)
                    {
                        if (node.Attributes["name"].Value.Equals(brief.XmlData.Attributes["name"].Value))
                        {
                            popupNode = node;
                            break;
                        }
                    }
                    // Inserting the edited node before the old one and then removing the old one
                    // swaps it in place, keeping its position among its siblings. items.XmlData
                    // must belong to the same document, or InsertBefore throws an
                    // ArgumentException.
                    popupNode.ParentNode.InsertBefore(items.XmlData, popupNode);
                    popupNode.ParentNode.RemoveChild(popupNode);
                    // Changed is raised only after an OK result has been written back into the
                    // document.
                    if (Changed != null)
                        Changed(this, null);
                }
                // The form is disposed after either result; a form shown with ShowDialog is not
                // disposed when it closes, so this call is what releases it.
                items.Dispose();
            }
        }
        /// <summary>
        /// Receives changes only from SuperCombo editors placed by Parse; those built by the combo
        /// handler have no handler attached.
        /// </summary>
        private void sc_Changed(object sender, EventArgs e)
        {
            if (this.Changed != null)
            {
                this.Changed(this, null);
            }
        }
        /// <summary>
        /// Wired to TextBoxControl editors from both Parse and the combo rebuild.
        /// </summary>
        private void txtctrl_Changed(object sender, EventArgs e)
        {
            if (this.Changed != null)
            {
                this.Changed(this, null);
            }
        }

        /// <summary>
        /// Wired to StringControl editors for "string" nodes, from Parse and from the combo
        /// rebuild.
        /// </summary>
        private void strctrl_Changed(object sender, EventArgs e)
        {
            if (this.Changed != null)
            {
                this.Changed(this, null);
            }
        }
        /// <summary>
        /// Wired to FontDlg editors, whether or not they were ever placed on the panel.
        /// </summary>
        private void fntdlg_Changed(object sender, EventArgs e)
        {
            if (this.Changed != null)
            {
                this.Changed(this, null);
            }
        }

        /// <summary>
        /// Wired to ColorDlg editors, whether or not they were ever placed on the panel.
        /// </summary>
        private void clrdlg_Changed(object sender, EventArgs e)
        {
            if (this.Changed != null)
            {
                this.Changed(this, null);
            }
        }
      

        /// <summary>
        /// Attached even to image editors that Parse leaves off the panel because their node has
        /// dependentOf.
        /// </summary>
        private void imgcntrl_Changed(object sender, EventArgs e)
        {
            if (this.Changed != null)
            {
                this.Changed(this, null);
            }
        }

        /// <summary>
        /// Wired to StringControl editors built for "number" nodes; it has the same effect as
        /// strctrl_Changed.
        /// </summary>
        private void intctrl_Changed(object sender, EventArgs e)
        {
            if (this.Changed != null)
            {
                this.Changed(this, null);
            }
        }

        /// <summary>
        /// Runs whenever a combo built by this panel changes selection. It stores the selection in
        /// the combo's node. For a hook combo directly under a "setting" section, it clears
        /// editors, rebuilds the dependents matching the new index, recomputes the height and
        /// restacks the parent tab page. For a combo named "theme" without hookId, it registers the
        /// theme image. Changed is raised at the end of every path that does not throw.
        /// </summary>
        void cmbctrl_SelectedValueChanged(object sender, EventArgs e)
        {
            try
            {
                // incrementor shifts the zero-based SelectedIndex into the numbering used by the
                // children's "index" attributes. With the default of 1, selecting the first entry
                // targets index 1.
                int incrementor = 1;
                int indexGroupsPassed = 0;
                // The sender must be a ComboBoxControl; otherwise the as-cast gives null and the
                // next line throws.
                ComboBoxControl comboctrl = sender as ComboBoxControl;
                XmlNode xmlnode = comboctrl.XmlData;
                // The selection is written into the node's "value" attribute before anything else,
                // so the XML reflects it even if rebuilding throws later. The node must already
                // carry a "value" attribute, or this assignment throws.
                xmlnode.Attributes["value"].Value = comboctrl.SelectedValue;
                XmlNode prevXmlNode = null;
                // Only combos whose node carries "hookId" drive dependents; every other combo
                // falls through to the theme handling below.
                if (xmlnode.Attributes["hookId"] != null)
                {
                    // This is an exact match after lower-casing. A parent named "Settings" passes
                    // Parse's check but skips the rebuild here, leaving only the value update and
                    // Changed.
                    if (xmlnode.ParentNode.Name.ToLower() == "setting")
                    {
                        if (((XmlElement)xmlnode.ParentNode).HasAttribute("incrementor"))
                        {
                            // The parent's "incrementor" must be an integer string, or
                            // Convert.ToInt32 throws. For example, "2" makes selection 0 target
                            // index 2.
                            incrementor = Convert.ToInt32(xmlnode.ParentNode.Attributes["incrementor"].Value);
                        }
                        else
                        {
                            incrementor = 1;
                        }

                        // The removal loop refreshes controlCount after each removal, so the bound
                        // follows the shrinking collection.
                        int controlCount = this.Controls.Count;
                        for (int i = 0; i < controlCount; i++)
                        {
                            Control control = this.Controls[i];
                            // Everything except combos, lblName, pnlLine and lblHelp is examined
                            // for removal here; combos are handled further down.
                            if (!(control is ComboBoxControl) && control.Name != "lblName" && control.Name != "pnlLine" && control.Name != "lblHelp")
                            {
                                StringControl controlString = null;
                                if (control is StringControl)
                                {
                                    controlString = control as StringControl;
                                    // Dependent StringControl editors, which cover both "string"
                                    // and "number" nodes, are removed and disposed. Setting i to 0
                                    // before continue makes the loop's increment resume at index
                                    // 1, so index 0 is never re-examined; while lblName, added
                                    // first by InitializeComponent, stays at index 0, that index
                                    // holds it.
                                    if (((XmlElement)controlString.XmlData).HasAttribute("dependentOf"))
                                    {
                                        this.Controls.RemoveAt(i);
                                        control.Dispose();
                                        controlCount = this.Controls.Count;
                                        i = 0;
                                        continue;
                                    }
                                }

                                if (controlString != null)
                                {
                                    // A StringControl whose GroupName starts with "Duration" stays
                                    // on the panel.
                                    if (controlString.GroupName.StartsWith("Duration"))
                                        continue;
                                }

                                // The remaining StringControl, TextBoxControl and BooleanControl
                                // editors stay on the panel, whether or not their node has
                                // dependentOf.
                                if (control is TextBoxControl || control is BooleanControl || control is StringControl)
                                    continue;

                                // Any other editor, such as a SuperCombo, Choice, FontDlg,
                                // ColorDlg, ImageControl, BriefPopup, ScenarioType or MatchPair,
                                // is removed and disposed, including ones that Parse placed for
                                // nodes without dependentOf. No continue follows, so the combo
                                // checks below see this removed control, skip it because it is no
                                // combo, and the scan resumes at index 1.
                                this.Controls.RemoveAt(i);
                                control.Dispose();
                                controlCount = this.Controls.Count;
                                i = 0;

                            }
                            ComboBoxControl comboControl = null;
                            if (control is ComboBoxControl)
                            {
                                comboControl = control as ComboBoxControl;
                                // The operands are evaluated left to right, so Controls[0] is read
                                // only for combos whose node has dependentOf. Such a combo must
                                // have at least one child control, or this throws. The text of
                                // that first child is what gets compared with the three fixed
                                // captions.
                                if (((XmlElement)comboControl.XmlData).HasAttribute("dependentOf") && control.Controls[0].Text != "Start Timer" &&
                                    ((XmlElement)comboControl.XmlData).HasAttribute("dependentOf") && control.Controls[0].Text != "All Notes Style" &&
                                    ((XmlElement)comboControl.XmlData).HasAttribute("dependentOf") && control.Controls[0].Text != "Theme")
                                {
                                    // Between this branch and the next one, every combo whose node
                                    // has dependentOf is removed; the three captions only decide
                                    // which of the two branches removes it.
                                    this.Controls.RemoveAt(i);
                                    // The combo raising this selection is not disposed while it does.
                                    if (control != comboctrl)
                                        control.Dispose();
                                    controlCount = this.Controls.Count;
                                    i = 0;
                                    continue;
                                }
                            }
                            // Dependent combos captioned "Start Timer", "All Notes Style" or "Theme"
                            // are removed here, to be rebuilt below; non-dependent combos stay.
                            if (comboControl != null && ((XmlElement)comboControl.XmlData).HasAttribute("dependentOf") &&
                                    ((control is ComboBoxControl && control.Controls[0].Text == "Start Timer") ||
                                    (control is ComboBoxControl && control.Controls[0].Text == "All Notes Style") ||
                                    (control is ComboBoxControl && control.Controls[0].Text == "Theme")))
                            {

                                // No continue follows here: after i is reset, the increment
                                // resumes the scan at index 1.
                                this.Controls.RemoveAt(i);
                                // The combo raising this selection is not disposed while it does.
                                if (control != comboctrl)
                                    control.Dispose();
                                controlCount = this.Controls.Count;
                                i = 0;
                            }
                        }

                        // The panel height is recomputed from scratch as the sum of each remaining
                        // control's height plus 8, ignoring their positions. For example, lblName
                        // at 13 and pnlLine at 1 with one 30-high editor give 21 + 9 + 38 = 68.
                        int smHeight = 0;
                        foreach (Control cntrl in this.Controls)
                        {
                            smHeight += cntrl.Height + 8;
                        }

                        this.Height = smHeight;
                        // Enumerating an XmlNode walks its child nodes in document order, over the
                        // whole section that Parse received.
                        foreach (XmlNode child in this.XmlData)
                        {
                            // indexGroupsPassed counts how many times "index" changes between
                            // consecutive children, which is roughly the number of index groups
                            // passed so far. If the previous child has "index", the current one
                            // must have it too or this line throws. For example, indexes 1,1,2,2,3
                            // raise the counter to 2 by the last child.
                            if (prevXmlNode != null)
                            {
                                if (((XmlElement)prevXmlNode).HasAttribute("index"))
                                {
                                    if (prevXmlNode.Attributes["index"].Value != child.Attributes["index"].Value)
                                    {
                                        indexGroupsPassed += 1;
                                    }
                                }
                            }
                            // Only children with dependentOf are considered for rebuilding. Each
                            // case compares dependentOf with this combo's hookId, so dependents of
                            // other hook combos in the same section fail that test, except under
                            // the brief rule below.
                            if (child.Attributes["dependentOf"] != null)
                            {
                                // Each case applies the same test. With target = SelectedIndex +
                                // incrementor, a child is added when target > indexGroupsPassed,
                                // "display" is absent or "true", its dependentOf equals this
                                // combo's hookId, and its index equals target or, with
                                // ShowAll="true", is at most target. For example, SelectedIndex 1
                                // with incrementor 1 gives target 2: a child with index 2 is
                                // added, and one with index 1 only if ShowAll is "true".
                                switch (child.Attributes["type"].Value.ToLower())
                                {
                                    #region String.
                                    case "string":
                                        {
                                            if (child != null)
                                            {
                                                if (((XmlElement)child).HasAttribute("display"))
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        if (child.Attributes["display"].Value == "true")
                                                        {
                                                            // The editor is created and loaded before the hookId
                                                            // and index test, so a child that fails that test
                                                            // leaves behind an editor that is never placed.
                                                            StringControl strctrl = new StringControl();
                                                            strctrl.Changed += new EventHandler(strctrl_Changed);
                                                            strctrl.XmlData = child;
                                                            if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                            {
                                                                // With ShowAll, the editors for every index up to
                                                                // the target accumulate; for example, target 3 adds
                                                                // indexes 1, 2 and 3. The index must be an integer
                                                                // or int.Parse throws, but it is only parsed once
                                                                // dependentOf has matched.
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                                {
                                                                    strctrl.Location = this.GetLocation(this);
                                                                    this.Controls.Add(strctrl);
                                                                    // Editors added here grow the panel by their height
                                                                    // alone, without the 8-pixel gap that Parse and the
                                                                    // recomputation above use.
                                                                    this.Height += strctrl.Height;
                                                                }
                                                            }
                                                            else
                                                            {
                                                                // Without ShowAll only the exact target index is
                                                                // shown, so moving from target 2 to target 3
                                                                // replaces index 2's string editors with index 3's.
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor)
                                                                {

                                                                    strctrl.Location = this.GetLocation(this);
                                                                    this.Controls.Add(strctrl);
                                                                    this.Height += strctrl.Height;
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    // Same test as the display branch above, without the
                                                    // display check, for children that have no display
                                                    // attribute.
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        StringControl strctrl = new StringControl();
                                                        strctrl.Changed += new EventHandler(strctrl_Changed);
                                                        strctrl.XmlData = child;

                                                        if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                            {
                                                                strctrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(strctrl);
                                                                this.Height += strctrl.Height;
                                                            }
                                                        }
                                                        else
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor )
                                                            {

                                                                strctrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(strctrl);
                                                                this.Height += strctrl.Height;
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                        break;
                                    #endregion String.
                                    #region Font.
                                    case "font":
                                        {
                                            if (child != null)
                                            {
                                                if (((XmlElement)child).HasAttribute("display"))
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        if (child.Attributes["display"].Value == "true")
                                                        {
                                                            // FontDlg children follow the string rule unchanged.
                                                            // FontDlg editors are removed by the scan above, so
                                                            // only the current selection's fonts remain.
                                                            FontDlg fontdlg = new FontDlg();
                                                            fontdlg.Changed += new EventHandler(fntdlg_Changed);
                                                            fontdlg.XmlData = child;
                                                            if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                                {
                                                                    fontdlg.Location = this.GetLocation(this);
                                                                    this.Controls.Add(fontdlg);
                                                                    this.Height += fontdlg.Height;
                                                                }
                                                            }
                                                            else
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor )
                                                                {
                                                                    fontdlg.Location = this.GetLocation(this);
                                                                    this.Controls.Add(fontdlg);
                                                                    this.Height += fontdlg.Height;
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        // Same font construction for children without a
                                                        // display attribute.
                                                        FontDlg fontdlg = new FontDlg();
                                                        fontdlg.Changed += new EventHandler(fntdlg_Changed);
                                                        fontdlg.XmlData = child;
                                                        if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                            {
                                                                fontdlg.Location = this.GetLocation(this);
                                                                this.Controls.Add(fontdlg);
                                                                this.Height += fontdlg.Height;
                                                            }
                                                        }
                                                        else
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor )
                                                            {
                                                                fontdlg.Location = this.GetLocation(this);
                                                                this.Controls.Add(fontdlg);
                                                                this.Height += fontdlg.Height;
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                        break;
                                    #endregion Font.
                                    #region Color
                                    case "color":
                                        {
                                            if (child != null)
                                            {
                                                if (((XmlElement)child).HasAttribute("display"))
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        if (child.Attributes["display"].Value == "true")
                                                        {

                                                            // ColorDlg children follow the same rule, and they
                                                            // too are cleared by the scan above on every hook
                                                            // selection.
                                                            ColorDlg clrdlg = new ColorDlg();
                                                            clrdlg.Changed += new EventHandler(clrdlg_Changed);
                                                            clrdlg.XmlData = child;
                                                            if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                                {
                                                                    clrdlg.Location = this.GetLocation(this);
                                                                    this.Controls.Add(clrdlg);
                                                                    this.Height += clrdlg.Height;
                                                                }
                                                            }
                                                            else
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor)
                                                                {
                                                                    clrdlg.Location = this.GetLocation(this);
                                                                    this.Controls.Add(clrdlg);
                                                                    this.Height += clrdlg.Height;
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        // Same color construction for children without a
                                                        // display attribute.
                                                        ColorDlg clrdlg = new ColorDlg();
                                                        clrdlg.Changed += new EventHandler(clrdlg_Changed);
                                                        clrdlg.XmlData = child;
                                                        if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                            {
                                                                clrdlg.Location = this.GetLocation(this);
                                                                this.Controls.Add(clrdlg);
                                                                this.Height += clrdlg.Height;
                                                            }
                                                        }
                                                        else
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor )
                                                            {
                                                                clrdlg.Location = this.GetLocation(this);
                                                                this.Controls.Add(clrdlg);
                                                                this.Height += clrdlg.Height;
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                        break;
                                    #endregion Color
                                    #region Number
                                    case "number":
                                        {
                                            if (child != null)
                                            {
                                                if (((XmlElement)child).HasAttribute("display"))
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        if (child.Attributes["display"].Value == "true")
                                                        {
                                                            // Number children are built as StringControl and
                                                            // wired to intctrl_Changed. Because they are
                                                            // StringControl with dependentOf, the removal scan
                                                            // clears them again on the next selection.
                                                            StringControl strctrl = new StringControl();
                                                            strctrl.Changed += new EventHandler(intctrl_Changed);
                                                            strctrl.XmlData = child;
                                                            if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                                {
                                                                    strctrl.Location = this.GetLocation(this);
                                                                    this.Controls.Add(strctrl);
                                                                    this.Height += strctrl.Height;
                                                                }
                                                            }
                                                            else
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor )
                                                                {
                                                                    strctrl.Location = this.GetLocation(this);
                                                                    this.Controls.Add(strctrl);
                                                                    this.Height += strctrl.Height;
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        // Same number construction for children without a
                                                        // display attribute.
                                                        StringControl strctrl = new StringControl();
                                                        strctrl.Changed += new EventHandler(intctrl_Changed);
                                                        strctrl.XmlData = child;
                                                        if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                            {
                                                                strctrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(strctrl);
                                                                this.Height += strctrl.Height;
                                                            }
                                                        }
                                                        else
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor )
                                                            {
                                                                strctrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(strctrl);
                                                                this.Height += strctrl.Height;
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                        break;
                                    #endregion Number
                                    #region Combo
                                    case "combo":
                                        {
                                            if (child != null)
                                            {
                                                if (((XmlElement)child).HasAttribute("display"))
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        if (child.Attributes["display"].Value == "true")
                                                        {
                                                            // A dependent combo is itself hooked to this
                                                            // handler, so selecting in it can rebuild a further
                                                            // level of its own dependents.
                                                            ComboBoxControl cmbctrl = new ComboBoxControl();
                                                            if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                                {
                                                                    cmbctrl.Location = this.GetLocation(this);
                                                                    this.Controls.Add(cmbctrl);
                                                                    // The handler is attached before XmlData is
                                                                    // assigned. If loading the node raises
                                                                    // SelectedValueChanged, this method re-enters for
                                                                    // the new combo while the outer rebuild loop is
                                                                    // still running.
                                                                    cmbctrl.SelectedValueChanged += new EventHandler(cmbctrl_SelectedValueChanged);
                                                                    cmbctrl.XmlData = child;
                                                                    this.Height += cmbctrl.Height;
                                                                }
                                                            }
                                                            else
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor )
                                                                {
                                                                    cmbctrl.Location = this.GetLocation(this);
                                                                    this.Controls.Add(cmbctrl);
                                                                    cmbctrl.SelectedValueChanged += new EventHandler(cmbctrl_SelectedValueChanged);
                                                                    cmbctrl.XmlData = child;
                                                                    this.Height += cmbctrl.Height;
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        // Same combo construction for children without a
                                                        // display attribute.
                                                        ComboBoxControl cmbctrl = new ComboBoxControl();
                                                        if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                            {
                                                                cmbctrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(cmbctrl);
                                                                cmbctrl.SelectedValueChanged += new EventHandler(cmbctrl_SelectedValueChanged);
                                                                cmbctrl.XmlData = child;
                                                                this.Height += cmbctrl.Height;
                                                            }
                                                        }
                                                        else
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor )
                                                            {
                                                                cmbctrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(cmbctrl);
                                                                cmbctrl.SelectedValueChanged += new EventHandler(cmbctrl_SelectedValueChanged);
                                                                cmbctrl.XmlData = child;
                                                                this.Height += cmbctrl.Height;
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                        break;
                                    #endregion Combo.
                                    #region Image
                                    case "image":
                                        {
                                            if (child != null)
                                            {
                                                if (((XmlElement)child).HasAttribute("display"))
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        if (child.Attributes["display"].Value == "true")
                                                        {
                                                            // Dependent image editors are rebuilt here with the
                                                            // same path resolution that Parse uses.
                                                            ImageControl imagectrl = new ImageControl();
                                                            imagectrl.Changed += new EventHandler(imgcntrl_Changed);
                                                            imagectrl.XmlData = child;

                                                            string fileName = child.Attributes["value"].Value.Split("*".ToCharArray())[0];
                                                            string fullPath = string.Empty;
                                                            if (File.Exists(PacksRecord.GetPackPath(_packname) + "\\Default Background\\" + fileName))
                                                            {
                                                                fullPath = PacksRecord.GetPackPath(_packname) + "\\Default Background\\" + fileName;
                                                            }
                                                            else
                                                            {
                                                                fullPath = ResourceHandler.AppDataPath + @"\Images\" + fileName;
                                                            }
                                                            // The image path is registered before the hookId and
                                                            // index test. Every dependent image child that
                                                            // passes the group test and the display check adds
                                                            // an entry to ResourceHandler.Images, even when its
                                                            // editor is not shown.
                                                            ResourceHandler.Images.Add(new DictionaryEntry(child.Attributes["name"].Value, fullPath));

                                                            if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                                {
                                                                    imagectrl.Location = this.GetLocation(this);
                                                                    this.Controls.Add(imagectrl);
                                                                    this.Height += imagectrl.Height;
                                                                }
                                                            }
                                                            else
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor)
                                                                {
                                                                    imagectrl.Location = this.GetLocation(this);
                                                                    this.Controls.Add(imagectrl);
                                                                    this.Height += imagectrl.Height;
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        ImageControl imagectrl = new ImageControl();
                                                        imagectrl.Changed += new EventHandler(imgcntrl_Changed);
                                                        imagectrl.XmlData = child;

                                                        string fileName = child.Attributes["value"].Value.Split("*".ToCharArray())[0];
                                                        string fullPath = string.Empty;
                                                        if (File.Exists(PacksRecord.GetPackPath(_packname) + "\\Default Background\\" + fileName))
                                                        {
                                                            fullPath = PacksRecord.GetPackPath(_packname) + "\\Default Background\\" + fileName;
                                                        }
                                                        else
                                                        {
                                                            fullPath = ResourceHandler.AppDataPath + @"\Images\" + fileName;
                                                        }
                                                        // Registration again comes before placement, so
                                                        // children without display also add an entry on
                                                        // every selection that passes the group test.
                                                        ResourceHandler.Images.Add(new DictionaryEntry(child.Attributes["name"].Value, fullPath));

                                                        if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                            {
                                                                imagectrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(imagectrl);
                                                                this.Height += imagectrl.Height;
                                                            }
                                                        }
                                                        else
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor)
                                                            {
                                                                imagectrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(imagectrl);
                                                                this.Height += imagectrl.Height;
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                        break;
                                    #endregion Image.
                                    #region Boolean
                                    case "boolean":
                                        {
                                            if (child != null)
                                            {
                                                if (((XmlElement)child).HasAttribute("display"))
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        if (child.Attributes["display"].Value == "true")
                                                        {
                                                            // Dependent boolean editors survive the removal scan
                                                            // above, so ones added on an earlier selection stay
                                                            // on the panel while this selection may add more.
                                                            BooleanControl boolctrl = new BooleanControl();
                                                            boolctrl.Changed += new EventHandler(boolctrl_Changed);
                                                            boolctrl.XmlData = child;
                                                            if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                                {
                                                                    boolctrl.Location = this.GetLocation(this);
                                                                    this.Controls.Add(boolctrl);
                                                                    this.Height += boolctrl.Height;
                                                                }
                                                            }
                                                            else
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor )
                                                                {
                                                                    boolctrl.Location = this.GetLocation(this);
                                                                    this.Controls.Add(boolctrl);
                                                                    this.Height += boolctrl.Height;
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        // Same boolean construction for children without a
                                                        // display attribute.
                                                        BooleanControl boolctrl = new BooleanControl();
                                                        boolctrl.Changed += new EventHandler(boolctrl_Changed);
                                                        boolctrl.XmlData = child;
                                                        if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                            {
                                                                boolctrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(boolctrl);
                                                                this.Height += boolctrl.Height;
                                                            }
                                                        }
                                                        else
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor )
                                                            {
                                                                boolctrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(boolctrl);
                                                                this.Height += boolctrl.Height;
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                        break;
                                    #endregion Boolean.
                                    #region supercombo
                                    case "supercombo":
                                        {
                                            if (child != null)
                                            {
                                                if (((XmlElement)child).HasAttribute("display"))
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        if (child.Attributes["display"].Value == "true")
                                                        {
                                                            // SuperCombo editors built here get no Changed
                                                            // handler, unlike those from Parse, so their edits
                                                            // do not raise this panel's Changed.
                                                            SuperCombo sc = new SuperCombo();
                                                            sc.XmlData = child;
                                                            if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                                {
                                                                    sc.Location = this.GetLocation(this);
                                                                    this.Controls.Add(sc);
                                                                    this.Height += sc.Height;
                                                                }
                                                            }
                                                            else
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor)
                                                                {
                                                                    sc.Location = this.GetLocation(this);
                                                                    this.Controls.Add(sc);
                                                                    this.Height += sc.Height;
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        // Same SuperCombo construction, without a handler,
                                                        // for children that have no display attribute.
                                                        SuperCombo sc = new SuperCombo();
                                                        sc.XmlData = child;
                                                        if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                            {
                                                                sc.Location = this.GetLocation(this);
                                                                this.Controls.Add(sc);
                                                                this.Height += sc.Height;
                                                            }
                                                        }
                                                        else
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor )
                                                            {
                                                                sc.Location = this.GetLocation(this);
                                                                this.Controls.Add(sc);
                                                                this.Height += sc.Height;
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                        break;
                                    #endregion supercombo
                                    #region Textbox.
                                    case "textbox":
                                        {
                                            if (child != null)
                                            {
                                                if (((XmlElement)child).HasAttribute("display"))
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        if (child.Attributes["display"].Value == "true")
                                                        {
                                                            // Like booleans, dependent text boxes are kept by
                                                            // the removal scan, so they build up across
                                                            // selections that match them.
                                                            TextBoxControl txtctrl = new TextBoxControl();
                                                            txtctrl.Changed += new EventHandler(txtctrl_Changed);
                                                            txtctrl.XmlData = child;
                                                            if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                                {
                                                                    txtctrl.Location = this.GetLocation(this);
                                                                    this.Controls.Add(txtctrl);
                                                                    this.Height += txtctrl.Height;
                                                                }
                                                            }
                                                            else
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor )
                                                                {
                                                                    txtctrl.Location = this.GetLocation(this);
                                                                    this.Controls.Add(txtctrl);
                                                                    this.Height += txtctrl.Height;
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        // Same text box construction for children without a
                                                        // display attribute.
                                                        TextBoxControl txtctrl = new TextBoxControl();
                                                        txtctrl.Changed += new EventHandler(txtctrl_Changed);
                                                        txtctrl.XmlData = child;
                                                        if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                            {
                                                                txtctrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(txtctrl);
                                                                this.Height += txtctrl.Height;
                                                            }
                                                        }
                                                        else
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor )
                                                            {
                                                                txtctrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(txtctrl);
                                                                this.Height += txtctrl.Height;
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                        break;
                                    #endregion Textbox.
                                    #region Choice
                                    case "choice":
                                        {
                                            if (child != null)
                                            {
                                                if (((XmlElement)child).HasAttribute("display"))
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        if (child.Attributes["display"].Value == "true")
                                                        {
                                                            // Choice editors are removed by the scan on every
                                                            // hook selection and rebuilt here when they match.
                                                            Choice chcctrl = new Choice();
                                                            chcctrl.Changed += new EventHandler(choicectrl_Changed);
                                                            chcctrl.XmlData = child;
                                                            if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                                {
                                                                    chcctrl.Location = this.GetLocation(this);
                                                                    this.Controls.Add(chcctrl);
                                                                    this.Height += chcctrl.Height;
                                                                }
                                                            }
                                                            else
                                                            {
                                                                if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor)
                                                                {
                                                                    chcctrl.Location = this.GetLocation(this);
                                                                    this.Controls.Add(chcctrl);
                                                                    this.Height += chcctrl.Height;
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        // Same choice construction for children without a
                                                        // display attribute.
                                                        Choice chcctrl = new Choice();
                                                        chcctrl.Changed += new EventHandler(choicectrl_Changed);
                                                        chcctrl.XmlData = child;
                                                        if (((XmlElement)child).HasAttribute("ShowAll") && child.Attributes["ShowAll"].Value == "true")
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                            {
                                                                chcctrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(chcctrl);
                                                                this.Height += chcctrl.Height;
                                                            }
                                                        }
                                                        else
                                                        {
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) == comboctrl.SelectedIndex + incrementor )
                                                            {
                                                                chcctrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(chcctrl);
                                                                this.Height += chcctrl.Height;
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                        break;
                                    #endregion Choice
                                    #region Brief
                                    case "brief":
                                        {
                                            if (child != null)
                                            {
                                                if (((XmlElement)child).HasAttribute("display"))
                                                {
                                                    
                                                    // Brief children follow their own rule. With
                                                    // "display" present and the group test passing, a
                                                    // "true" child is added when dependentOf matches and
                                                    // its index is at most the target, whether or not
                                                    // ShowAll is set.
                                                    if (comboctrl.SelectedIndex + incrementor > indexGroupsPassed)
                                                    {
                                                        if (child.Attributes["display"].Value == "true")
                                                        {
                                                            BriefPopup briefctrl = new BriefPopup();
                                                            briefctrl.XmlData = child;
                                                            if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                            {
                                                                briefctrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(briefctrl);
                                                                this.Height += briefctrl.Height;
                                                                // Only placed popups get popup_btnClick, which opens
                                                                // frmItems when the popup's button is clicked.
                                                                briefctrl.btnClick += new EventHandler(popup_btnClick);
                                                            }
                                                        }
                                                    }
                                                    else
                                                    {
                                                        // When the group test fails, a child whose "index"
                                                        // is empty is added only if its dependentOf names a
                                                        // different hook than this combo.
                                                        if (((XmlElement)child).HasAttribute("index") && string.IsNullOrEmpty(child.Attributes["index"].Value))
                                                        {
                                                            if (child.Attributes["dependentOf"].Value != comboctrl.XmlData.Attributes["hookId"].Value)
                                                            {
                                                                BriefPopup briefctrl = new BriefPopup();
                                                                briefctrl.XmlData = child;
                                                                briefctrl.Location = this.GetLocation(this);
                                                                this.Controls.Add(briefctrl);
                                                                this.Height += briefctrl.Height;
                                                                briefctrl.btnClick += new EventHandler(popup_btnClick);
                                                            }
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    BriefPopup briefctrl = new BriefPopup();
                                                    briefctrl.XmlData = child;
                                                    briefctrl.btnClick += new EventHandler(popup_btnClick);
                                                    // Without "display", the popup is added when its
                                                    // index is non-empty, its dependentOf matches and
                                                    // its index is at most the target. The group test is
                                                    // not applied in this branch, and the click handler
                                                    // is attached even if the popup is never placed.
                                                    if (((XmlElement)child).HasAttribute("index") && !string.IsNullOrEmpty(child.Attributes["index"].Value))
                                                    {
                                                        if (child.Attributes["dependentOf"].Value == comboctrl.XmlData.Attributes["hookId"].Value && int.Parse(child.Attributes["index"].Value) <= comboctrl.SelectedIndex + incrementor)
                                                        {
                                                            
                                                            briefctrl.Location = this.GetLocation(this);
                                                            this.Controls.Add(briefctrl);
                                                            this.Height += briefctrl.Height;
                                                        }
                                                    }
                                                    
                                                   
                                                }
                                            }
                                        }
                                        break;
                                        #endregion Brief
                                }
                            }
                            // prevXmlNode advances for every child, including those without
                            // dependentOf, so index changes between any two consecutive children
                            // feed the group counter.
                            prevXmlNode = child;
                        }
                        // Extra padding depends on the selection and the number of controls. For
                        // example, SelectedIndex 0 with 6 controls adds 20, and SelectedIndex 3
                        // with incrementor 1 and 12 controls adds (3 + 1) * 12 = 48.
                        if (comboctrl.SelectedIndex <= 2 && this.Controls.Count <= 10)
                        {
                            this.Height += 20;
                        }
                        else if (comboctrl.SelectedIndex >= 2 && this.Controls.Count > 10)
                        {
                            this.Height += (comboctrl.SelectedIndex + incrementor) * 12;
                        }
                        else if (comboctrl.SelectedIndex >= 2 && this.Controls.Count <= 10)
                        {
                            // This branch is reached only for SelectedIndex above 2 with at most
                            // 10 controls, because index 2 with at most 10 controls took the first
                            // branch. For example, SelectedIndex 4 with incrementor 1 adds 20.
                            this.Height += (comboctrl.SelectedIndex + incrementor) * 4;
                        }
                        else
                        {
                            // The remaining case is SelectedIndex below 2, including -1 when
                            // nothing is selected, with more than 10 controls; it adds a flat 40.
                            this.Height += 40;
                        }
                        // When this panel sits directly on a TabPage, every control after the
                        // first is moved to X 10 and placed right under the previous one, in the
                        // page's Controls order and with no gap, so the panels below follow this
                        // one's new height. The first control keeps its position. For example, a
                        // panel at Y 10 with height 120 puts the next control at Y 130.
                        if (this.Parent is TabPage)
                        {
                            TabPage page = this.Parent as TabPage;
                            for (int i = 1; i < page.Controls.Count; i++)
                            {
                                page.Controls[i].Location = new Point(10, page.Controls[i - 1].Location.Y + page.Controls[i - 1].Height);
                            }
                        }
                    }
                }
                else
                {
                    if (xmlnode.Attributes["name"] != null)
                    {
                        // Without hookId, only a node whose "name" is "theme" after trimming and
                        // lower-casing gets further handling; other combos just update their value
                        // and raise Changed.
                        if (xmlnode.Attributes["name"].Value.ToLower().Trim().Equals("theme"))
                        {
                            try
                            {
                                string imageFullPath = string.Empty;
                                string iFileName = string.Empty;
                                int temp;
                                // The theme node must carry an "index" attribute, or reading it
                                // throws; a non-numeric value leaves the parsed number at 0.
                                int.TryParse(xmlnode.Attributes["index"].Value, out temp);
                                temp = temp + comboctrl.SelectedIndex + 1;
                                // The leading "//" makes this search the whole document, not just
                                // the parent. The first Item named "Background Image" supplies the
                                // key. If no such item exists, backgroundNode is null and the next use
                                // throws.
                                XmlNode backgroundNode = xmlnode.ParentNode.SelectSingleNode("//Item[@name='Background Image']");
                                // The selected value is taken as a file name without extension:
                                // selecting "blue" gives
                                // CommonPath\Activities\Assets\Themes\blue.jpg.
                                imageFullPath = comboctrl.SelectedValue + ".jpg";
                                iFileName = imageFullPath;
                                imageFullPath = ResourceHandler.CommonPath + @"\Activities\Assets\Themes\" + imageFullPath;
                                // The entry is keyed by the found node's "name", which the query
                                // guarantees is "Background Image", so each theme selection adds
                                // another entry under that key.
                                ResourceHandler.Images.Add(new DictionaryEntry(backgroundNode.Attributes["name"].Value, imageFullPath));

                                // Image.FromFile throws if the theme file does not exist, after
                                // the entry above has already been added.
                                // Builds "file*width*height", the same form that the '*' split in
                                // the image handling reads back. For example, "blue.jpg*1024*768".
                                using (System.Drawing.Image img = System.Drawing.Image.FromFile(imageFullPath))
                                    iFileName = iFileName + "*" + img.Width + "*" + img.Height;
                            }
                            catch (Exception ex)
                            {
                                // Rethrows the caught exception to the outer handler, with its
                                // stack trace restarted at this throw.
                                throw ex;
                            }
                        }
                    }
                }

                // Raised once per selection change, after the value write and any rebuild. An
                // exception earlier skips it, because it leaves through the catch below.
                if (this.Changed != null)
                {
                    this.Changed(this, null);
                }
            }
            catch (Exception ex)
            {
                // Rethrows to whoever raised the selection event, with the stack trace restarted
                // here.
                throw ex;
            }
        }

        #endregion Event Handlers

        /// <summary>
        /// Returns the point for the next control added to the panel: X 0, just below the lowest
        /// control found. Every call in this class passes this panel.
        /// </summary>
        private Point GetLocation(NormalSettings panel)
        {
            try
            {
                Point location = new Point();

                // InitializeComponent adds lblName and pnlLine, so this branch runs only if both
                // have been removed; it then uses the panel's own Top within its parent plus 5.
                if (panel.Controls.Count <= 0)
                {
                    location.X = 0;
                    location.Y = panel.Top + 5;
                }
                else
                {
                    int controlHeight = 0;
                    // The scan records a control's bottom only when that control's top lies below
                    // the bottom recorded so far, so a control starting above it is ignored even
                    // if it reaches lower. For example, lblName at Y 2 with height 13 records 15,
                    // pnlLine at Y 9 is skipped, and an editor at Y 20 with height 30 records 50,
                    // so the next control goes to Y 55.
                    foreach (Control ctrl in panel.Controls)
                        if (ctrl.Location.Y > controlHeight)
                            controlHeight = ctrl.Location.Y + ctrl.Height;
                    location.X = 0;
                    location.Y = controlHeight + 5;
                }
                return location;
            }
            catch (Exception ex)
            {
                // Rethrows the caught exception to the caller, with its stack trace restarted at
                // this throw.
                throw ex;
            }
        }

        #endregion Private Methods

        #region Component Designer generated code
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Its Name "lblName" is what the combo handler matches to keep this label during removal;
        /// it also receives the section's caption.
        /// </summary>
        private System.Windows.Forms.Label lblName;
        /// <summary>
        /// Its Name "pnlLine" is what the combo handler matches to keep this divider line during
        /// removal.
        /// </summary>
        private System.Windows.Forms.Panel pnlLine;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Only the designer's components container is disposed here. Child controls are
            // disposed by the base Control.Dispose through the Controls collection, so editors
            // that were created but never added to Controls are not reached by it.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblName = new System.Windows.Forms.Label();
            this.pnlLine = new System.Windows.Forms.Panel();
            this.SuspendLayout();
            // 
            // lblName
            // 
            this.lblName.AutoSize = true;
            this.lblName.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblName.ForeColor = System.Drawing.Color.Brown;
            this.lblName.Location = new System.Drawing.Point(2, 2);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(78, 13);
            this.lblName.TabIndex = 0;
            this.lblName.Text = "Group Settings";
            // 
            // pnlLine
            // 
            this.pnlLine.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.pnlLine.BackColor = System.Drawing.SystemColors.ControlDark;
            this.pnlLine.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.pnlLine.Location = new System.Drawing.Point(84, 9);
            this.pnlLine.Name = "pnlLine";
            this.pnlLine.Size = new System.Drawing.Size(295, 1);
            this.pnlLine.TabIndex = 5;
            // 
            // NormalSettings
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblName);
            this.Controls.Add(this.pnlLine);
            this.Name = "NormalSettings";
            this.Size = new System.Drawing.Size(380, 18);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
        #endregion
    }
}
