/*
 * Runs as the installer custom action: on install it checks for an administrator, registers
 * CAPICOM through RegSvr32, waits until no POWERPNT process is running, writes the product's
 * registry values, checks for the Flash control, copies a DLL and runs prm to install the core
 * pack. On uninstall it repeats the administrator, CAPICOM and process checks, makes the user
 * deactivate the core pack if its license is still active, runs prm to remove it, and deletes two
 * registry values when the pack metadata lists no packs. The installer keeps one frmProgramList
 * dialog. check_with_ProgList clears it and checkProgName fills it before checkProgsRunning shows
 * it. A failed check in Install or Uninstall throws InstallException, which makes the installer
 * framework roll back.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Configuration.Install;
using System.Diagnostics;
using System.IO;
using GardaTia.Logging;
using GardaTia.Resources;
using GardaTia.Licensing;
using System.Windows.Forms;
using Microsoft.Win32;
using System.Drawing;
using Resources;
using System.Collections.Generic;
using System.Threading;
using System.Globalization;
using System.Security.Principal;
using System.Xml;
namespace AddinSetupCustomAction
{
    /// <summary>
    /// Modal dialog that lists the programs blocking setup. Try Again closes it with Retry and
    /// Cancel closes it with Cancel, and checkProgsRunning acts on the value ShowDialog returns.
    /// The Cancel button is created hidden and the control box is off, so Try Again is the visible
    /// way to close the dialog.
    /// </summary>
    public class frmProgramList : System.Windows.Forms.Form
    {
        /// <summary>
        /// Display only: SelectionMode None means the user can read the entries but cannot select
        /// them.
        /// </summary>
        private System.Windows.Forms.ListBox lstBox;
        private System.Windows.Forms.Label lblProgLabel;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            this.lstBox = new System.Windows.Forms.ListBox();
            this.lblProgLabel = new System.Windows.Forms.Label();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lstBox
            // 
            this.lstBox.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lstBox.FormattingEnabled = true;
            this.lstBox.Location = new System.Drawing.Point(12, 93);
            this.lstBox.Name = "lstBox";
            this.lstBox.SelectionMode = System.Windows.Forms.SelectionMode.None;
            this.lstBox.Size = new System.Drawing.Size(253, 69);
            this.lstBox.TabIndex = 0;
            // 
            // lblProgLabel
            // 
            this.lblProgLabel.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblProgLabel.Location = new System.Drawing.Point(12, 31);
            this.lblProgLabel.Name = "lblProgLabel";
            this.lblProgLabel.Size = new System.Drawing.Size(256, 46);
            this.lblProgLabel.TabIndex = 1;
            this.lblProgLabel.Text = "label1";
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(101, 184);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(70, 25);
            this.btnOK.TabIndex = 2;
            this.btnOK.Text = "Try Again";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(198, 184);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(70, 25);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Visible = false;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // frmProgramList
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(268, 219);
            this.ControlBox = false;
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.lblProgLabel);
            this.Controls.Add(this.lstBox);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmProgramList";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "YawnBuster";
            this.TopMost = true;
            this.ResumeLayout(false);

        }
               
        private System.Windows.Forms.DialogResult dialogResult;

        /// <summary>
        /// The designer sets the label text to a placeholder, so setLabel must run after
        /// InitializeComponent to replace it with the instruction text.
        /// </summary>
        public frmProgramList()
        {
            InitializeComponent();
            setLabel();
        }
        private void setLabel()
        {
            lblProgLabel.Text = "Please close the following programs before installing/uninstalling YawnBuster Packs";
        }
        /// <summary>
        /// FindString with -1 searches from the first item for an entry that starts with str,
        /// ignoring case, and str is added only when no entry does. For example, adding the same
        /// window caption twice in one scan leaves a single line. A new string that is a prefix of
        /// an existing entry is also skipped.
        /// </summary>
        public void fillListBox(string str)
        {
            int i = lstBox.FindString(str,-1);
            if (i == -1)
            {
                lstBox.Items.Add(str);
            }
        }
        /// <summary>
        /// Called at the start of every scan so the list shows only programs found by that scan,
        /// not ones closed since the last Try Again.
        /// </summary>
        public void clearListBox()
        {
            if (lstBox.Items.Count > 0)
                lstBox.Items.Clear();
        }

        /// <summary>
        /// Only reachable if the hidden button is made visible; Cancel makes checkProgsRunning
        /// report that programs are still open.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
            Close();
        }       
        /// <summary>
        /// Retry tells checkProgsRunning to scan the processes again.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            DialogResult = System.Windows.Forms.DialogResult.Retry;
            Close();
        }
    }
    /// <summary>
    /// This Setup class is part of the AddinSetup Project and it's a Custom Action class which is responsible 
    /// for opertaions that are required while installing/Uninstalling AddinSetup.
    /// </summary>
    [RunInstaller(true)]
    public class AddinSetupCustomAction : Installer
    {
        /// <summary>
        /// One dialog instance for the installer's lifetime. A form shown with ShowDialog is hidden
        /// rather than disposed when it closes, so the same instance can be shown again on each
        /// retry.
        /// </summary>
        frmProgramList objProgramList = new frmProgramList();
        public AddinSetupCustomAction()
            : base()
        {
        }

        /// <summary>
        /// This is an override method implementation which is an entry point method for the setup class
        /// Called when the setup is installing the primary AddinSetup pack
        /// </summary>
        /// <param name="stateSaver">objects that is holding the custom action args</param>
        [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand)]
        public override void Install(IDictionary stateSaver)
        {
            // Stays empty until the install succeeds far enough to log the operating system.
            string strOSName = string.Empty;
            Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("en-US");// Set the culture to the US cluture for resource handling issue
            base.Install(stateSaver);
            // Install path passed in as custom action data. It is stored in the registry, used as
            // the working directory for prm and as the source of the copied files. If it is null,
            // SetValue throws and the install fails.
            string prmstr = Context.Parameters["target"];
            // Every step below either completes or throws; the catch logs the exception and
            // rethrows it.
            try
            {
                //Authenticate user
                if (IsAuthenticated())
                {
                    //Register required system files
                    if (RegisterCapicom())
                    {
                        // Checking for programs that are reqd to be closed
                        if (!(checkProgsRunning()))
                        {

                            //********* Process started ****************//
                            string appName = ResourceHandler.ApplicationName;
                            string regKeyName = ResourceHandler.GetString("Registry_Install_Protection_Key_Name");


                            //First create the registry values
                            RegistryKey rKeyHLM = Registry.LocalMachine.OpenSubKey("SOFTWARE", true);

                            //First create the section
                            RegistryKey subSection = rKeyHLM.CreateSubKey("Northwind Software");
                            //First create the protection key and set the values
                            RegistryKey appProtectKey = subSection.CreateSubKey(appName);
                            // Holds the install date that is written to the registry and logged
                            // later; it stays empty if the product key could not be created.
                            string strKeyvalue = "";
                            // Builds CommonApplicationData\<application
                            // name>\Packs\PackMetaData.xml. The path is stored as
                            // IMPackMetaDataPath, and OnlyEssentialPresent reads it back during
                            // uninstall.
                            string strPMDPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)
                                                + @"\"
                                                + ResourceHandler.ApplicationName
                                                + @"\Packs\PackMetaData.xml";
                            string strInstalledYBVersion = ResourceHandler.InstalledYBVersion;
                            if (appProtectKey != null)
                            {

                                //Store the install date
                                DateTime dtInstalledDT = DateTime.Now;
                                // Month, day and four-digit year separated by hyphens. The en-US
                                // culture set at the top of Install fixes the calendar used for
                                // this format.
                                strKeyvalue = dtInstalledDT.ToString("MM-dd-yyyy");


                                //Set the install path of the application, the pack meta data path and the version
                                appProtectKey.SetValue("ApplicationPath", prmstr, RegistryValueKind.String);
                                appProtectKey.SetValue("ActivityBuilderKey", strKeyvalue, RegistryValueKind.String);
                                appProtectKey.SetValue("IMPackMetaDataPath", strPMDPath, RegistryValueKind.String);
                                appProtectKey.SetValue("Version", strInstalledYBVersion, RegistryValueKind.String);
                            }

                            // Keys are closed child first, after all values are written.
                            appProtectKey.Close();
                            subSection.Close();
                            rKeyHLM.Close();

                            //Ensure Flash Install
                            if (!(detectFlash()))
                            {
                                // This is thrown after the registry values have already been
                                // written; detectFlash has already shown the message and opened
                                // the install site.
                                throw new System.Configuration.Install.InstallException("Flash not found");
                            }

                            //Copy required files to System folder (cmbuild)
                            copyRequiredFiles(prmstr);

                            //Install core pack          
                            string strCorePackName = ResourceHandler.GetString("Software_Core_Pack_Name");
                            ProcessStartInfo processStartInfo = new ProcessStartInfo();
                            // FileName has no path. With the default shell execute, the working
                            // directory set below is where the prm executable is looked up, so prm
                            // must sit in the install folder.
                            processStartInfo.FileName = "prm";
                            // The pack name is quoted so a name with spaces reaches prm as one
                            // argument after the i command.
                            processStartInfo.Arguments = "i " + "\"" + strCorePackName + "\"";
                            processStartInfo.WorkingDirectory = prmstr;
                            processStartInfo.WindowStyle= System.Diagnostics.ProcessWindowStyle.Normal;
                            processStartInfo.CreateNoWindow = false;
                            Process process = new Process();
                            process.StartInfo = processStartInfo;
                            process.Start();
                            // Blocks until prm exits, so the log entries and the commit come only
                            // after the core pack install has finished.
                            process.WaitForExit();

                            //Installed successfully
                            //Log install details and Microsoft office information.
                            LogManager.Log("Installed on:" + strKeyvalue);
                            LogManager.Log("Installed Location:" + prmstr);
                            strOSName = GetUserOperatingsystem();
                            LogManager.Log("Operating System:" + strOSName);
                            // Three version lookups joined by new lines; a version that is not
                            // installed adds an empty line.
                            LogManager.Log("MicroSoft Office versions installed:" + GetOfficeInformation());
                            
                            // The commit runs inside Install, only after every earlier step has
                            // passed.
                            base.Commit(stateSaver);
                        }
                        else
                        {
                            // Reached when the user leaves the program dialog while a listed
                            // program is still running.
                            throw new System.Configuration.Install.InstallException("Programs not closed");
                        }
                    }
                    else
                    {
                        throw new System.Configuration.Install.InstallException("CAPICOM not registered");
                    }
                }
                else
                {
                    LogManager.Log("Install Error:User is not admin user.");
                    throw new System.Configuration.Install.InstallException("User is not admin user");
                }
            }
            catch (Exception ex)
            {
                // Any exception in the steps above is logged and passed on, so the installer rolls
                // back and reports the failure.
                LogManager.Log(ex);
                throw;
            }
        }

        /// <summary>
        /// The method which registers the required files for installation of the product.
        /// Here it registers the CAPICOM.DLL which is required as a dependency for licensing module.
        /// This handles the issue in dependency resolution of YawnBuster
        /// </summary>
        /// <returns>Result of registration true in case of success and false otherwise</returns>
        private bool RegisterCapicom()
        {
            // Returns true once RegSvr32 has exited, whatever its exit code. Returns false only
            // when building or starting the process throws, for example when the executable cannot
            // be found.
            try
            {
                string sysPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.System);
                // RegSvr32 and CAPICOM.dll are both expected in the Windows system folder.
                string regsvrPath = Path.Combine(sysPath, "RegSvr32.exe");
                string regCapicom = Path.Combine(sysPath, "CAPICOM.dll");
                ProcessStartInfo procRunRegSvr = new ProcessStartInfo();
                Process processRunRegSvr = new Process();
                //Registration process
                procRunRegSvr.FileName = regsvrPath;
                // The /s switch suppresses RegSvr32's own result dialogs.
                procRunRegSvr.Arguments = regCapicom + " /s";//for silent install

                processRunRegSvr.StartInfo = procRunRegSvr;
                //Start applicabtion
                processRunRegSvr.Start();
                processRunRegSvr.WaitForExit();
                return true;
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
                return false;
            }
        }

        /// <summary>
        /// The method which returns whether the setup is install for a second time
        /// </summary>
        /// <returns>True if setup is for a second time, false otherwise</returns>
        private bool IsPackInstalled()
        {
            // Returns true when the product key exists and holds a value named exactly
            // ApplicationPath, which Install writes. A registry error is logged and treated as not
            // installed.
            bool blnFlag = false;
            try
            {
                RegistryKey rKeyHLM = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Northwind Software\YawnBuster");
                if (rKeyHLM != null)
                {
                    string[] strNames = rKeyHLM.GetValueNames();
                    foreach (string strRegValueName in strNames)
                    {
                        if (strRegValueName.Equals("ApplicationPath"))
                        {
                            blnFlag = true;
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }
            return blnFlag;
        }
        /// <summary>
        /// Custom action which removes the registry values at the time of uninstall
        /// </summary>
        /// <param name="savedState">object holding the parameters</param>
        [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand)]
        public override void Uninstall(IDictionary savedState)
        {
            Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("en-US");// Set the culture to the US culture for resource handling issue
            // The base uninstall runs before any of the checks below, so it has already run when
            // one of them throws.
            base.Uninstall(savedState);
            string strProductName = ResourceHandler.GetString("Software_Core_Pack_Name");            

            //Authenticate user
            if (IsAuthenticated())
            {
                //Register required system files
                if (RegisterCapicom())
                {
                    // The key path comes from the Registry_Key_Path resource plus the application
                    // name. It must point to the key that Install created.
                    string registryPath = ResourceHandler.GetString("Registry_Key_Path") + @"\" + ResourceHandler.ApplicationName;
                    RegistryKey rKeyHLM = Registry.LocalMachine.OpenSubKey(registryPath, false);
                    // Convert.ToString turns a missing value, returned as null, into an empty
                    // string, which then becomes prm's working directory.
                    string prmstr = Convert.ToString(rKeyHLM.GetValue("ApplicationPath"));
                    rKeyHLM.Close();
                    // Checking for programs that are reqd to be closed
                    if (!(checkProgsRunning()))
                    {
                        //Check the activation status of the product
                        GardaTia.Licensing.LicenseManager objLicmgr = new GardaTia.Licensing.LicenseManager();
                        bool blnResult = false;
                        // The return value is the activation status that is checked here.
                        // blnResult is filled by the call and is not read afterwards.
                        bool blnStatus = objLicmgr.IsPackActivated(strProductName, ref blnResult);
                        if (blnStatus)
                        {
                            string message = "You have not yet deactivated '" + strProductName + "'. Please deactivate it before un-installing.";
                            string title = "YawnBuster Un-install";
                            // The user is told first and then shown the license deactivation form;
                            // activation is checked again once the form returns.
                            TopMostMessageBox.Show(message, title, MessageBoxButtons.OK);
                            showDeactivationScreen(ref objLicmgr);
                            blnStatus = objLicmgr.IsPackActivated(strProductName, ref blnResult);
                            // If the pack is still active after the form closes, uninstall stops
                            // with an exception so the installer rolls back.
                            if (blnStatus)
                            {
                                message = "Failed to deactivate your copy of '" + strProductName + "'..setup aborting";
                                title = "YawnBuster Un-install";
                                //Display the error message
                                System.Windows.Forms.MessageBox.Show(message,
                                                                        title,
                                                                        System.Windows.Forms.MessageBoxButtons.OK,
                                                                        System.Windows.Forms.MessageBoxIcon.Stop);
                                objLicmgr = null;
                                //Throw the exception to roll back
                                throw new System.Configuration.Install.InstallException("Setup failed");
                            }


                        }
                        ProcessStartInfo processStartInfo = new ProcessStartInfo();
                        processStartInfo.FileName = "prm";
                        // Same call pattern as in Install, with the u command and the pack name
                        // quoted.
                        processStartInfo.Arguments = "u " + "\"" + strProductName + "\"";
                        processStartInfo.WorkingDirectory = prmstr;
                        processStartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal;
                        processStartInfo.CreateNoWindow = false;
                        Process process = new Process();
                        process.StartInfo = processStartInfo;
                        process.Start();
                        process.WaitForExit();
                        objLicmgr = null;
                        processStartInfo = null;
                        process = null;
                        //Removing the registry values if package only has essential packs
                        if(OnlyEssentialPresent())
                        {
                            // Only ApplicationPath and IMPackMetaDataPath are removed;
                            // ActivityBuilderKey and Version stay. Both values must exist at this
                            // point, because DeleteValue without a flag throws when a value is
                            // missing.
                            RegistryKey rKeyHLM2 = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Northwind Software\" + ResourceHandler.ApplicationName, true);
                            rKeyHLM2.DeleteValue("ApplicationPath");
                            rKeyHLM2.DeleteValue("IMPackMetaDataPath");
                            rKeyHLM2.Close();
                        }
                        
                    }
                    else
                    {
                        LogManager.Log("Programs not closed");
                        throw new System.Configuration.Install.InstallException("Programs not closed");
                    }
                }
                else
                {
                    throw new System.Configuration.Install.InstallException("CAPICOM not registered");
                }
            }
            else
            {
                LogManager.Log("Uninstall Error:User is not admin user.");
                throw new System.Configuration.Install.InstallException("User is not admin user");
            }
        }

        private bool OnlyEssentialPresent()
        {
            // Returns true only when the metadata file named in the registry loads and holds no
            // Packs/Pack element. A missing key or a load or XPath failure returns false, and the
            // failure is logged.
            bool status = false;
            RegistryKey rKeyHLM = null;
            try
            {
                rKeyHLM = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Northwind Software\" + ResourceHandler.ApplicationName);
                if (rKeyHLM != null)
                {
                    string packmetadataPath = (string)rKeyHLM.GetValue("IMPackMetaDataPath");
                    XmlDocument XmlMetaData = new XmlDocument();
                    // With no resolver, the loader does not fetch external resources such as DTDs
                    // referenced by the file.
                    XmlMetaData.XmlResolver = null;
                    XmlMetaData.Load(packmetadataPath);
                    // The XPath is evaluated from the document node, so it matches Pack children
                    // of a root element named Packs. For example, a root Packs with two Pack
                    // children gives a count of 2 and false. An empty Packs root, or a root with
                    // another name, gives a count of 0 and true.
                    if (XmlMetaData.SelectNodes("Packs/Pack").Count == 0)
                    {
                        status = true;
                    }
                    else
                    {
                        status = false;
                    }
                }
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
                status = false;
            }
            finally
            {
                if (rKeyHLM != null)
                    rKeyHLM.Close();
            }
            return status;
        }

        #region Program List functions
        /// <summary>
        /// Returns false once no listed program is running and true when the user cancels while one
        /// still is. Trace: first scan finds a match, the dialog is shown, Retry rescans, and the
        /// loop keeps showing the dialog until a rescan finds nothing (false) or the dialog returns
        /// Cancel (true).
        /// </summary>
        private bool checkProgsRunning()
        {
            bool found = false;
            
            found = check_with_ProgList();
            if (found)
            {
                // TopMost and BringToFront are set before every show so the dialog is not left
                // behind the installer window.
                objProgramList.TopMost = true;
                objProgramList.BringToFront();
                DialogResult dlgResult = objProgramList.ShowDialog();
                if (dlgResult == System.Windows.Forms.DialogResult.Retry)
                {
                    // If this rescan finds nothing, the loop is skipped and the method ends with
                    // false.
                    found = check_with_ProgList();
                    while (found == true)
                    {
                        objProgramList.TopMost = true;
                        objProgramList.BringToFront();
                        dlgResult = objProgramList.ShowDialog();
                        if (dlgResult == System.Windows.Forms.DialogResult.Cancel)
                        {
                            return (true);
                        }
                        else
                        {
                            found = check_with_ProgList();
                        }
                    }
                }
                else if (dlgResult == System.Windows.Forms.DialogResult.Cancel)
                {
                    return (true);
                }
            }
            else 
            {
                return (false);
            }

            return (false);
        }
        /// <summary>
        /// Clears the dialog list, then runs every program check before looking at the results, so
        /// the list holds each match of this scan. It returns true if any check matched. Adding
        /// another checkProgName call here extends the check to more programs.
        /// </summary>
        private bool check_with_ProgList()
        {
            objProgramList.clearListBox();            

            List<bool> progList = new List<bool>();
            //POWERPNT is the process name for PowerPoint
            progList.Add(checkProgName("POWERPNT"));
            for (int i = 0; i < progList.Count; i++)
            {
                if (progList[i])
                {
                    return (true);
                }
            }
            return (false);
        }
        private bool checkProgName(string progname)
        {
            // Takes one process snapshot per call; a process that starts later is caught by the
            // next scan.
            Process[] processes = Process.GetProcesses();
            foreach (Process p in processes)
            {
                // Mono reads a listed process's name only when asked, and throws for a process
                // that has ended since the list was taken: that one is no longer open.
                string name;
                try
                {
                    name = p.ProcessName;
                }
                catch (InvalidOperationException)
                {
                    continue;
                }
                // Case-insensitive substring match, so a process name such as POWERPNT matches,
                // and so does any longer name that contains it.
                if (name.ToLower().Contains(progname.ToLower()))
                {
                    // The main window caption is shown when the process has one with text;
                    // otherwise the bare process name is shown.
                    if (!String.IsNullOrEmpty(p.MainWindowTitle))
                    {
                        objProgramList.fillListBox(p.MainWindowTitle);
                    }
                    else
                    {
                        objProgramList.fillListBox(p.ProcessName);
                    }
                    // Returns at the first match, so each call adds at most one entry even when
                    // several matching processes run.
                    return (true);
                }
            }
            return (false);
        }
        #endregion

        /// <summary>
        /// The method which copies the files from an existing directory to system folders
        /// </summary>
        /// <param name="prmstr">install path</param>
        /// <returns>true if file copy was a success, false otherwise</returns>
        public bool copyRequiredFiles(string prmstr)
        {
            // Copies di_Blowfish.dll from the temp subfolder of the install path into the system
            // folder, only if the file is not already there, so an existing copy is kept. A
            // missing source file makes File.Copy throw, and Install's catch logs the exception
            // and fails the install.
            string sysPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.System);
            string blowfish = Path.Combine(sysPath, "di_Blowfish.dll");
            if (!File.Exists(blowfish))
                File.Copy(prmstr + @"\temp\di_Blowfish.dll", blowfish);
            return true;
        }
        public bool detectFlash()
        {
            try
            {
                // Application.StartupPath is the folder of the running host executable, not the
                // install target, so test.swf is looked up there.
                string flash = Path.Combine(Application.StartupPath, "test.swf");
                // Creating the COM class throws when the Flash control is not registered, which
                // sends control to the catch below.
                ShockwaveFlashObjects.ShockwaveFlash objFlash = new ShockwaveFlashObjects.ShockwaveFlashClass();
                if (objFlash == null)
                    throw new Exception("Flash not found.");

                // Loading, playing and stopping the test movie checks that the control actually
                // works, not just that it can be created.
                objFlash.LoadMovie(0, flash);
                objFlash.Play();
                objFlash.StopPlay();
                objFlash = null;
            }
            catch (Exception ex)
            {
                string message = ResourceHandler.GetString("FLASH_NOT_FOUND");
                string title = ("YawnBuster Installation");
                System.Windows.Forms.MessageBox.Show(message,
                                                    title,
                                                    System.Windows.Forms.MessageBoxButtons.OK,
                                                    MessageBoxIcon.Stop);
                string strFlashInstallSite = ResourceHandler.GetString("FLASH_INSTALL_SITE");
                // Process.Start with a single string goes through the shell, so the resource value
                // is opened by whatever handles it, such as the default browser for a web address.
                Process.Start(strFlashInstallSite);
                LogManager.Log(ex);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Checks whether the current Windows identity is in the built-in Administrators role; on
        /// false it also shows the error message before returning.
        /// </summary>
        public bool IsAuthenticated()
        {
            //Check for administraive privileges
            WindowsIdentity identity = System.Security.Principal.WindowsIdentity.GetCurrent();
            WindowsPrincipal principle = new System.Security.Principal.WindowsPrincipal(identity);
            bool blnFlag = principle.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator);
            if (!blnFlag)
            {
                // The user sees this message here; callers only log and fail.
                string message = ResourceHandler.GetString("AUTHENTICATION_ISSUE");
                string title = ResourceHandler.ApplicationName;
                //Display the error message
                System.Windows.Forms.MessageBox.Show(message,
                                                        title,
                                                        System.Windows.Forms.MessageBoxButtons.OK,
                                                        MessageBoxIcon.Stop);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Shows the license manager's deactivation form and returns true whenever the form
        /// returns. An exception from the form passes through the empty finally to Uninstall, which
        /// has no catch of its own.
        /// </summary>
        public bool showDeactivationScreen(ref GardaTia.Licensing.LicenseManager _prmLicmgr)
        {

            try
            {
                _prmLicmgr.showDeactivationForm();
            }
            finally
            {
            }
            return true;
        }

        private string GetUserOperatingsystem()
        {
            OperatingSystem os = System.Environment.OSVersion;
            // VersionString gives the platform, version number and service pack as one line for
            // the install log.
            return os.VersionString;
        }
        /// <summary>
        /// Example: if only the last of the three versions is found, the result is two new lines
        /// followed by that install path.
        /// </summary>
        private string GetOfficeInformation()
        {
            string officeInformation = string.Empty;
            officeInformation = GetMicrosoftOfficeInstallPath("10.0");
            officeInformation = officeInformation + System.Environment.NewLine + GetMicrosoftOfficeInstallPath("11.0");
            officeInformation = officeInformation + System.Environment.NewLine + GetMicrosoftOfficeInstallPath("12.0");
            return officeInformation;

        }
        /// <summary>
        /// Reads the Path value under the Powerpoint InstallRoot key for one version number. A
        /// missing key, a missing value or any read error gives an empty string; Convert.ToString
        /// turns a null value into an empty string.
        /// </summary>
        private string GetMicrosoftOfficeInstallPath(string prmsOfficeVersion)
        {
            RegistryKey rKeyLM = null;
            // Registry key names are not case-sensitive, so the lowercase office segment still
            // matches.
            string path = @"SOFTWARE\Microsoft\office\" + prmsOfficeVersion + @"\Powerpoint\InstallRoot";
            string officeInstallRoot = string.Empty;
            try
            {
                rKeyLM = Registry.LocalMachine.OpenSubKey(path, false);
                if (null == rKeyLM)
                {
                    return "";
                }
                officeInstallRoot = Convert.ToString(rKeyLM.GetValue("Path"));
                rKeyLM.Close();
                return officeInstallRoot;
            }
            catch (Exception)
            {
                return "";
            }
        }
    }
}
