/*
 * Holds the application's shared static state: a resource manager over the embedded Sink
 * resources, the names and paths derived from it, and global settings such as setup type, current
 * activity, images and a question template. Static fields initialise in declaration order, and the
 * install path is read from a registry key built from resource strings, so the resource manager
 * and application name must be ready first. SystemParametersInfo calls change keyboard cues, focus
 * borders and system cursors. One lazily created splash screen is shown, hidden or closed through
 * static methods, and an owner window is found from the current process.
 */
using System;
using System.Collections;
using System.Text;
using System.Resources;
using System.Windows.Forms;
using System.Diagnostics;
using GardaTia.Resources;
using Microsoft.Win32;
using System.Xml;
using System.Runtime.InteropServices;
namespace GardaTia.Resources
{
    public enum MessageKeys
    {
        ApplicationName,
        LogFileName,
        DeleteWarning
    }

    public enum SupportedOfficeVersions
    {
        Office2003 = 11,
        Office2007 = 12
    }

    public class ResourceHandler
    {
        public enum SetupTypes
        {
            Regular,
            Trial,
            NFR,
            Full,
            FullTrial
        }

        public enum BrilanixCursors
        {
            Wait = 32514,
            Normal = 32512
        }

        private static SetupTypes _setupType;
        private static SplashScreen _splash;
        /// <summary>
        /// Declared before every other static field that reads resources, because the name and log
        /// file initialisers below call GetString on it.
        /// </summary>
        private static ResourceManager _resManager = new ResourceManager("GardaTia.Resources.Sink", System.Reflection.Assembly.GetExecutingAssembly());
        private static string _applicationName = _resManager.GetString("ApplicationName");
        private static string _logFileName = _resManager.GetString("LogFileName");
        
        
        /// <summary>
        /// Runs GetAppPath during type initialisation, which needs _resManager and _applicationName
        /// set above. If the registry lookup fails, the path is just the application name. Neither
        /// this path nor _appDataPath is recomputed if ApplicationName is changed later.
        /// </summary>
        private static string _commonPath = GetAppPath() + _applicationName;
        /// <summary>
        /// For example, an application name of X under a common data folder C:\ProgramData gives
        /// C:\ProgramData\X.
        /// </summary>
        private static string _appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\" + _applicationName; 
        private static string _currentActivity = string.Empty;
        private static ArrayList _images = new ArrayList();
        private static XmlNode _questionTemplate = null;
        private static NativeWindow pptMainWindow = null;


        public static string InstalledYBVersion
        {
            get
            {
                return _resManager.GetString("YBInstalledVersion");
            }
        }

        public static string YBEssentialPackName
        {
            get
            {
                return _resManager.GetString("Software_Core_Pack_Name");
            }
        }

        #region AltKeyFixing
        private const uint SPI_SETKEYBOARDCUES = 0x100B;
        private const uint SPI_SETCURSORS = 0x0057;
        private const uint SPI_SETFOCUSBORDERHEIGHT = 0x2011;
        #endregion


        #region Properties
        private static int pptAppVersion;
        public static int PowerpointVersion
        {
            get { return ResourceHandler.pptAppVersion; }
            set { ResourceHandler.pptAppVersion = value; }
        }

        public static SetupTypes SetupType
        {
            get { return ResourceHandler._setupType; }
            set { ResourceHandler._setupType = value; }
        }

        public static string CurrentActivity
        {
            get { return ResourceHandler._currentActivity; }
            set { ResourceHandler._currentActivity = value; }
        }

        public static string AppDataPath
        {
            get { return ResourceHandler._appDataPath; }
            set { ResourceHandler._appDataPath = value; }
        }
        
        public static XmlNode QuestionTemplate
        {
            get { return ResourceHandler._questionTemplate; }
            set { ResourceHandler._questionTemplate = value; }
        }

         
        public static ArrayList Images
        {
            get { return ResourceHandler._images; }
            // Replaces the shared list for all callers; a null value is stored as given.
            set { _images = value; }
        }

        public static string CommonPath
        {
            get { return _commonPath; }
            set { _commonPath = value; }
        }

        public static string LogFileName
        {
            get { return _logFileName; }
            // Null or empty values are ignored, so the name read from resources is kept.
            set { if (!string.IsNullOrEmpty(value))
                _logFileName = value; }
        }

        public static string NoPresentationPresent
        {
            get { return _resManager.GetString("NoPresentationOpen"); }
        }
        #endregion Properties


        #region Static methods
        [DllImport("user32.dll")]
        private static extern void
        SystemParametersInfo(uint uiAction, uint uiParam,IntPtr pvParam, uint fWinIni);

        /// <summary>
        /// Both calls pass 0 as fWinIni, so the settings change for the current session without
        /// being written to the user profile or broadcast.
        /// </summary>
        public static void GetAltKeyFixed()
        {
            int keyboard = 1;
            ResourceHandler.SystemParametersInfo(SPI_SETKEYBOARDCUES, 0, (IntPtr)keyboard, 0); //To make the control/program user keyboard friendly
                        
            int focus = 0;
            ResourceHandler.SystemParametersInfo(SPI_SETFOCUSBORDERHEIGHT, 0, (IntPtr)focus, 0); // this hides the dotted border during the focus event.
        }

        public static void SetCursor(BrilanixCursors cur)
        {
            int cursor = (int)cur;
            SystemParametersInfo(SPI_SETCURSORS, 0, (IntPtr)cursor, 0);
        }
        #endregion
        #region Fetching the Application Name
        private static string GetAppPath()
        {
            string commonFilesPath = string.Empty;
            try
            {
                // The key path is the Registry_Key_Path resource plus the application name, opened
                // read-only under HKEY_LOCAL_MACHINE.
                string commPath = GetString("Registry_Key_Path") + "\\" + ApplicationName;
                // If the key is missing, OpenSubKey yields null and the GetValue call throws. The
                // empty catch then leaves the result empty, as it does for any registry or access
                // error.
                using (RegistryKey regPath = Registry.LocalMachine.OpenSubKey(commPath, false))
                    commonFilesPath = Convert.ToString(regPath.GetValue("ApplicationPath"));
            }
            catch { }
            return commonFilesPath;
        }

        public static string ApplicationName
        {
            get { return _applicationName; }
            // As with LogFileName, null or empty values are ignored.
            set { if (!string.IsNullOrEmpty(value))
                _applicationName = value; }
        }

        public static string GetString(string Key)
        {
            return _resManager.GetString(Key);
        }

        public static ResourceManager GetResourceHandler
        {
            get { return _resManager; }
        }
#endregion Fetching the Application Name

        /// <summary>
        /// This shows the wait screen. 
        /// </summary>
        public static void showWaitScreen()
        {
            // One splash instance is created lazily and reused across show and hide calls until
            // closeWaitScreen discards it.
            if (_splash == null)
            {
                _splash = new SplashScreen();
            }
                _splash.Show();
                // Pumps pending messages so the splash paints before the caller continues working
                // on this thread.
                Application.DoEvents();
                            
        }

        /// <summary>
        /// Hides the wait screen.
        /// </summary>
        public static void hideWaitScreen()
        {
            if (_splash != null)
            {
                // Hiding keeps the instance, so the next showWaitScreen reuses it.
                _splash.Hide();
            }
        }

        public static void closeWaitScreen()
        {
            if (_splash != null)
            {
                _splash.Close();
                _splash.Dispose();
                // Clearing the field makes the next showWaitScreen build a new form instead of
                // using the disposed one.
                _splash = null;
            }
        }

        /// <summary>
        /// The handle is taken from the process main window on the first call only and cached; if
        /// it was zero then, later calls still return that wrapper. Under Mono, which has no main
        /// window handle, the host's main form (its first open form, when shown) is returned instead.
        /// </summary>
        public static IWin32Window GetPowerPointIWin32Window()
        {
            // The open-forms fallback is checked on every call, before the cache, so it is used
            // whenever the process still has no main window handle.
            if (System.Diagnostics.Process.GetCurrentProcess().MainWindowHandle == IntPtr.Zero && Application.OpenForms.Count > 0 && !Application.OpenForms[0].IsDisposed && Application.OpenForms[0].Visible)
                return Application.OpenForms[0];
            if (pptMainWindow == null)
            {
                pptMainWindow = new NativeWindow();
                pptMainWindow.AssignHandle(System.Diagnostics.Process.GetCurrentProcess().MainWindowHandle);
            }
            return pptMainWindow;
        }
    }
}
