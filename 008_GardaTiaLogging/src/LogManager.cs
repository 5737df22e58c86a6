/*
 * Appends timestamped entries for exceptions or plain messages to one log file under the
 * machine-wide application data folder. Both Log overloads create the folder if it is missing,
 * open the file for append, write a blank line, the time, the details and a separator line, and
 * close the file again on each call.
 */
using System;
using System.IO;
using GardaTia.Resources;


namespace GardaTia.Logging
{
    public class LogManager
    {
        private static string _logFolder = (Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\" + ResourceHandler.ApplicationName);
        private static string _logFilePath = _logFolder + @"\" + ResourceHandler.LogFileName;
        public static string LogFilePath
        {
            get { return _logFilePath; }
            set
            {
                // Null or empty assignments are ignored, so the previous path stays in effect.
                if (!String.IsNullOrEmpty(value))
                    _logFilePath = value;
            }
        }
        


        public static void Log(Exception ex)
        {
            // Only _logFolder is created here, not the folder of a path assigned through
            // LogFilePath.
            if(!Directory.Exists(_logFolder))
            {
                Directory.CreateDirectory(_logFolder);
            }
            // FileShare.ReadWrite lets other handles read or write the file while this entry is
            // written.
            using (FileStream logStream = new FileStream(_logFilePath, FileMode.Append, FileAccess.Write, FileShare.ReadWrite))
                using (StreamWriter writer = new StreamWriter(logStream))
                {
                    writer.WriteLine();
                    // DateTime.Now.ToString() gives local time in the current culture's format.
                    writer.WriteLine("Time: " + DateTime.Now.ToString());
                    writer.WriteLine("Message: " + ex.Message);
                    // TargetSite is the method that threw, written as its declaring type name, a
                    // dot, and the method name.
                    writer.WriteLine("Source: " + ex.TargetSite.DeclaringType.ToString() + "." + ex.TargetSite.Name);
                    writer.WriteLine("Module: " + ex.TargetSite.Module);
                    writer.WriteLine("================================================================");
                }
        }

        public static void Log(string Message)
        {
            if (!Directory.Exists(_logFolder))
            {
                Directory.CreateDirectory(_logFolder);
            }
            using (FileStream logStream = new FileStream(_logFilePath, FileMode.Append, FileAccess.Write, FileShare.ReadWrite))
                using (StreamWriter writer = new StreamWriter(logStream))
                {
                    writer.WriteLine();
                    writer.WriteLine("Time: " + DateTime.Now.ToString());
                    writer.WriteLine("Message: " + Message);
                    writer.WriteLine("================================================================");
                }
        }
    }
}
