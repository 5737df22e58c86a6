/*
 * A settings dialog that loads three options (completion message flag, default group activity
 * size, aspect-ratio lock) from attributes of the first "Assembly" element in AssemblyInfo.xml
 * under the common application data folder, shows them in two check boxes and a drop-down, and
 * writes them back on OK. The constructor builds the controls, reads the file into fields, then
 * selects the matching size entry. Each read or save reloads the file and uses the shared XML
 * fields only for that one call. Callers read the results through the public properties after the
 * dialog closes.
 */
using GardaTia.Logging;
using GardaTia.Resources;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Xml;

namespace GardaTia
{
    public class frmAppSettings : Form
    {
        #region Declarations
        /// <summary>
        /// Fallback size number, used when no number can be parsed, and the value that makes
        /// ShowDefaultSize true.
        /// </summary>
        private const string _default_Activity_Size = "80";
        private System.ComponentModel.IContainer components = null;
        private bool _showDefaultSize = false, _showCompleteMsg = false, _lockAspectRatio=false;
        private CheckBox chkBox_LockAspectRatio;
        private CheckBox chkBox_ShowCompleteMsg;
        private Button btnOk;
        private Button btnCancel;
        private PictureBox picBottombar;
        private HelpProvider hlpBrilanix;
        private ComboBox cmb_ActivitySize;
        private Label lbl_DefaultSize;
        /// <summary>
        /// _activitySize holds the full list text as stored (for example "80% (default optimum
        /// size)"), while _activitySizeNumber holds only its number ("80").
        /// </summary>
        private string _activitySize, _activitySizeNumber;
        /// <summary>
        /// Scratch objects, set and cleared within a single read or save.
        /// </summary>
        private System.Xml.XmlDocument lobjxmlDom;
        private System.Xml.XmlNode lobjxmlNode;
        #endregion

        #region Form_Events_Overridden_Methods
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// OK and Cancel carry DialogResult values and are the Accept and Cancel buttons, so Enter
        /// and Esc reach them; the size entry at index 2 is the 80% fallback used by init_ComboBox.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmAppSettings));
            this.chkBox_LockAspectRatio = new System.Windows.Forms.CheckBox();
            this.chkBox_ShowCompleteMsg = new System.Windows.Forms.CheckBox();
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.picBottombar = new System.Windows.Forms.PictureBox();
            this.hlpBrilanix = new System.Windows.Forms.HelpProvider();
            this.cmb_ActivitySize = new System.Windows.Forms.ComboBox();
            this.lbl_DefaultSize = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.picBottombar)).BeginInit();
            this.SuspendLayout();
            // 
            // chkBox_LockAspectRatio
            // 
            this.chkBox_LockAspectRatio.AutoSize = true;
            this.chkBox_LockAspectRatio.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkBox_LockAspectRatio.Location = new System.Drawing.Point(9, 118);
            this.chkBox_LockAspectRatio.Name = "chkBox_LockAspectRatio";
            this.chkBox_LockAspectRatio.Size = new System.Drawing.Size(241, 17);
            this.chkBox_LockAspectRatio.TabIndex = 4;
            this.chkBox_LockAspectRatio.Tag = "&OK";
            this.chkBox_LockAspectRatio.Text = "Lock Aspect Ratio for Group Activities";
            this.chkBox_LockAspectRatio.UseVisualStyleBackColor = true;
            // 
            // chkBox_ShowCompleteMsg
            // 
            this.chkBox_ShowCompleteMsg.AutoSize = true;
            this.chkBox_ShowCompleteMsg.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkBox_ShowCompleteMsg.Location = new System.Drawing.Point(9, 71);
            this.chkBox_ShowCompleteMsg.Name = "chkBox_ShowCompleteMsg";
            this.chkBox_ShowCompleteMsg.Size = new System.Drawing.Size(345, 17);
            this.chkBox_ShowCompleteMsg.TabIndex = 5;
            this.chkBox_ShowCompleteMsg.Text = "Show Group Activity customization completion message";
            this.chkBox_ShowCompleteMsg.UseVisualStyleBackColor = true;
            // 
            // btnOk
            // 
            this.btnOk.BackColor = System.Drawing.Color.Transparent;
            this.btnOk.BackgroundImage = global::GardaTia.UI.Properties.Resources.buttonbg70x25;
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOk.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOk.ForeColor = System.Drawing.Color.Black;
            this.btnOk.Location = new System.Drawing.Point(221, 187);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(70, 25);
            this.btnOk.TabIndex = 8;
            this.btnOk.Text = "&OK";
            this.btnOk.UseVisualStyleBackColor = false;
            this.btnOk.Click += new System.EventHandler(this.btn_OK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.BackColor = System.Drawing.Color.Transparent;
            this.btnCancel.BackgroundImage = global::GardaTia.UI.Properties.Resources.buttonbg70x25;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCancel.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnCancel.ForeColor = System.Drawing.Color.Black;
            this.btnCancel.Location = new System.Drawing.Point(299, 187);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(70, 25);
            this.btnCancel.TabIndex = 9;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new System.EventHandler(this.btn_Cancel_Click);
            // 
            // picBottombar
            // 
            this.picBottombar.BackColor = System.Drawing.Color.Transparent;
            this.picBottombar.BackgroundImage = global::GardaTia.UI.Properties.Resources.newbottompart;
            this.picBottombar.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.picBottombar.Location = new System.Drawing.Point(0, 166);
            this.picBottombar.Name = "picBottombar";
            this.picBottombar.Size = new System.Drawing.Size(380, 68);
            this.picBottombar.TabIndex = 42;
            this.picBottombar.TabStop = false;
            // 
            // cmb_ActivitySize
            // 
            this.cmb_ActivitySize.DisplayMember = "10";
            this.cmb_ActivitySize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmb_ActivitySize.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmb_ActivitySize.FormattingEnabled = true;
            this.cmb_ActivitySize.Items.AddRange(new object[] {
            "100% (Captures whole Slide)",
            "90%",
            "80% (Default Optimum Size)",
            "70%",
            "60%",
            "50%",
            "40%",
            "30%",
            "20%",
            "10%"});
            this.cmb_ActivitySize.Location = new System.Drawing.Point(174, 24);
            this.cmb_ActivitySize.Name = "cmb_ActivitySize";
            this.cmb_ActivitySize.Size = new System.Drawing.Size(195, 21);
            this.cmb_ActivitySize.TabIndex = 43;
            // 
            // lbl_DefaultSize
            // 
            this.lbl_DefaultSize.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbl_DefaultSize.Location = new System.Drawing.Point(6, 27);
            this.lbl_DefaultSize.Name = "lbl_DefaultSize";
            this.lbl_DefaultSize.Size = new System.Drawing.Size(168, 18);
            this.lbl_DefaultSize.TabIndex = 44;
            this.lbl_DefaultSize.Text = "Default Group Activity Size  ";
            // 
            // frmAppSettings
            // 
            this.AcceptButton = this.btnOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(380, 234);
            this.Controls.Add(this.lbl_DefaultSize);
            this.Controls.Add(this.cmb_ActivitySize);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.chkBox_ShowCompleteMsg);
            this.Controls.Add(this.chkBox_LockAspectRatio);
            this.Controls.Add(this.picBottombar);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.HelpButton = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmAppSettings";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "YawnBuster Application Settings";
            this.Load += new System.EventHandler(this.frmAppSettings_Load);
            this.HelpButtonClicked += new System.ComponentModel.CancelEventHandler(this.frmAppSettings_HelpButtonClicked);
            ((System.ComponentModel.ISupportInitialize)(this.picBottombar)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        public frmAppSettings()
        {
            // The order matters: controls must exist before init_CheckBoxes sets them, and
            // init_CheckBoxes must fill _activitySize first, because a null size would make
            // findComboIndex throw on ToLower.
            this.InitializeComponent();
            this.init_CheckBoxes();
            this.init_ComboBox(_activitySize);
        }

        #endregion

        #region Properties
        /// <summary>
        /// Gets or sets state of "LockAspectRatio"
        /// </summary>
        public bool LockAspectRatio
        {
            get { return _lockAspectRatio; }
            set { _lockAspectRatio = value; }
        }
        /// <summary>
        /// Gets or sets state of "ShowDefaultSize"
        /// </summary>
        public bool ShowDefaultSize
        {
            // True when the stored size number equals "80"; setting it only changes the field.
            get { return _showDefaultSize; }
            set { _showDefaultSize = value; }
        }

        /// <summary>
        /// Gets or sets state of "ShowCompleteMsg"
        /// </summary>
        public bool ShowCompleteMsg
        {
            get { return _showCompleteMsg; }
            set
            {
                _showCompleteMsg = value;
                // Unlike the other properties, this setter writes straight to the file, and only
                // if the attribute already exists.
                this.save_valueXML("ShowCompleteMsg", _showCompleteMsg.ToString());
            }
        }

        public string ActivitySize
        {
            // Returns the number only, such as "70" for the "70%" entry.
            get { return _activitySizeNumber; }
            set { _activitySizeNumber = value; }
        }
        #endregion

        #region Local_Functions
        private void init_ComboBox(string size)
        {
            int index = 0;
            // An empty value means the file had no readable size, so the 80% entry is picked; any
            // unmatched value also falls back to index 2.
            if (size == "" || size == string.Empty)
            {
                index = this.findComboIndex(cmb_ActivitySize, "80%");
                if (index != -1)
                    cmb_ActivitySize.SelectedIndex = index;
                else
                    cmb_ActivitySize.SelectedIndex = 2;
            }
            else
            {
                index = this.findComboIndex(cmb_ActivitySize, size);
                if (index != -1)
                    cmb_ActivitySize.SelectedIndex = index;
                else
                    cmb_ActivitySize.SelectedIndex = 2;
            }
        }
        private int findComboIndex(ComboBox cmb_ActSize, string searchStr)
        {
            // Matching is a case-insensitive substring test, and the first item that contains the
            // text wins: "70%" gives index 3, but "0%" would already match "100%..." at index 0.
            int findComboIndex = 0;
            for (findComboIndex = 0; findComboIndex < cmb_ActSize.Items.Count; findComboIndex++)
                if (cmb_ActSize.Items[findComboIndex].ToString().ToLower().Contains(searchStr.ToLower()) == true)
                    return findComboIndex;
            return -1;
        }
        private void init_CheckBoxes()
        {
            // The stored text is lowercased, which bool.TryParse accepts; a missing or bad value
            // leaves the field false.
            bool.TryParse(this.read_valueXML("ShowCompleteMsg"), out _showCompleteMsg);
            _activitySize = this.read_valueXML("ActivitySize");
            _activitySizeNumber = extractNumberFrmActivitySize(_activitySize);
            bool.TryParse(this.read_valueXML("LockAspectRatio"), out _lockAspectRatio);

            if (_activitySizeNumber.ToLower() == _default_Activity_Size.ToLower())
            {
                _showDefaultSize = true;
            }
            else
            {
                _showDefaultSize = false;
            }


            chkBox_ShowCompleteMsg.Checked = _showCompleteMsg;
            chkBox_LockAspectRatio.Checked = _lockAspectRatio;
        }

        /// <summary>
        /// Splits on '%' and returns the first numeric piece: "80% (Default Optimum Size)" gives
        /// "80" and " (Default Optimum Size)", so "80" is returned; "" gives no numeric piece, so
        /// the default "80" comes back.
        /// </summary>
        private string extractNumberFrmActivitySize(string ActivitySize)
        {
            string[] strArr = null;
            char[] splitchar = { '%' };
            strArr = ActivitySize.Split(splitchar);
            foreach (string s in strArr)
            {
                if (IsNumeric(s))
                {
                    return s;
                }
            }
            return _default_Activity_Size;
        }
        public static Boolean IsNumeric(object Expression)
        {
            bool isNum;
            double retNum;
            // NumberStyles.Any with invariant culture accepts signs, thousands separators and
            // spaces, so " 80 " also counts as numeric.
            isNum = Double.TryParse(Convert.ToString(Expression), System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo, out retNum);
            return isNum;
        }
        #region XML_Functions
        /// <summary>
        /// Returns the trimmed, lowercased attribute value, or "" when the attribute is missing or
        /// any error occurs; errors are logged, never thrown.
        /// </summary>
        private string read_valueXML(string prmsKey)
        {
            string strAppName = ResourceHandler.ApplicationName;
            string FilePath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\" + strAppName + "\\AssemblyInfo.xml";
            string settingValue = string.Empty;
            try
            {
                lobjxmlDom = new XmlDocument();
                // With no resolver, Load does not fetch external DTDs or entities named in the
                // file.
                lobjxmlDom.XmlResolver = null;
                lobjxmlDom.Load(FilePath);
                string _activitystr = string.Empty;
                if (lobjxmlDom != null)
                {

                    // If no Assembly element exists this is null, and the next line throws; the
                    // catch turns that into "".
                    lobjxmlNode = lobjxmlDom.GetElementsByTagName("Assembly")[0];
                    if (lobjxmlNode.Attributes[prmsKey] != null)
                    {
                        _activitystr = lobjxmlNode.Attributes[prmsKey].Value;
                        _activitystr = _activitystr.ToLower().Trim();
                        settingValue = _activitystr;
                    }
                    else
                    {
                        settingValue = "";
                    }
                }
                else
                {
                    LogManager.Log("Readxml:Unable to load AssemblyInfo Xml file");
                    settingValue = "";
                }
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
                settingValue = "";
            }
            finally
            {
                lobjxmlDom = null;
                lobjxmlNode = null;
            }
            return settingValue;
        }
        /// <summary>
        /// Returns true only when the attribute already existed and the file was saved; it never
        /// adds a missing attribute, and errors are logged and give false.
        /// </summary>
        private Boolean save_valueXML(string prmsKey, string prmNewvalue)
        {
            string strAppName = ResourceHandler.ApplicationName;
            string FilePath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\" + strAppName + "\\AssemblyInfo.xml";
            bool saveStatus = false;
            try
            {
                lobjxmlDom = new XmlDocument();
                lobjxmlDom.XmlResolver = null;
                lobjxmlDom.Load(FilePath);
                if (lobjxmlDom != null)
                {

                    lobjxmlNode = lobjxmlDom.GetElementsByTagName("Assembly")[0];
                    if (lobjxmlNode.Attributes[prmsKey] != null)
                    {
                        lobjxmlNode.Attributes[prmsKey].Value = prmNewvalue;
                        lobjxmlDom.Save(FilePath);
                        saveStatus = true;
                    }
                    else
                    {
                        saveStatus = false;
                    }
                }
                else
                {
                    LogManager.Log("Savexml:Unable to load AssemblyInfo Xml file");
                    saveStatus = false;
                }
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
                return false;
            }
            finally
            {
                lobjxmlDom = null;
                lobjxmlNode = null;
            }
            return saveStatus;
        }
        #endregion
        #endregion Local_Functions

        #region Events
        private void btn_OK_Click(object sender, EventArgs e)
        {
            ResourceHandler.SetCursor(ResourceHandler.BrilanixCursors.Wait);
            // saveSettingsXML returns OK here, so the dialog closes with that result.
            DialogResult? res = saveSettingsXML();
            if (res.HasValue)
            {
                DialogResult = res.Value;
                Close();
            }
            // Restores the cursor set by the wait call above.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
        private DialogResult? saveSettingsXML()
        {
            _showCompleteMsg = chkBox_ShowCompleteMsg.Checked;
            // SelectedItem is set by the constructor and the list is drop-down only, so the stored
            // text is a full entry that init_ComboBox can match on the next open.
            _activitySize = cmb_ActivitySize.SelectedItem.ToString();
            _lockAspectRatio = chkBox_LockAspectRatio.Checked;
            this.save_valueXML("ShowCompleteMsg", _showCompleteMsg.ToString());
            this.save_valueXML("ActivitySize", _activitySize);
            this.save_valueXML("LockAspectRatio", _lockAspectRatio.ToString());
            // Recomputed from the new choice so ActivitySize and ShowDefaultSize reflect what was
            // just saved.
            _activitySizeNumber = extractNumberFrmActivitySize(_activitySize);
            if (_activitySizeNumber.ToLower() == _default_Activity_Size.ToLower())
            {
                _showDefaultSize = true;
            }
            else
            {
                _showDefaultSize = false;
            }

            return DialogResult.OK;
        }
        private void btn_Cancel_Click(object sender, EventArgs e)
        {
            // Nothing is written; the button's Cancel result becomes the dialog result.
            this.Close();
            this.Dispose(true);
        }
        private void frmAppSettings_Load(object sender, EventArgs e)
        {
            // The help file path comes from the common path plus a name looked up in resources.
            hlpBrilanix.HelpNamespace = ResourceHandler.CommonPath + "\\Help\\" + ResourceHandler.GetString("Help_File");
        }
        private void frmAppSettings_HelpButtonClicked(object sender, CancelEventArgs e)
        {
            try
            {
                hlpBrilanix.SetShowHelp(this, true);
                hlpBrilanix.SetHelpKeyword(this, "Application Settings.htm");
                // Opens the Application Settings topic of that file; any failure is logged, not
                // shown.
                Help.ShowHelp(this, hlpBrilanix.HelpNamespace, HelpNavigator.Topic, "Application Settings.htm");
            }
            catch (Exception Ex)
            {
                LogManager.Log(Ex);
            }
        }

        #endregion Events
    }
}
