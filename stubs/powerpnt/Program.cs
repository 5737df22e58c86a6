// Stand-in for the PowerPoint program (powerpnt.exe), which cannot be had here. Usage:
//   powerpnt.exe [/safe] [presentation file]
// /safe starts without add-ins, as PowerPoint's safe mode does.
using System;
using System.Windows.Forms;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.PowerPoint;

namespace PowerPntStandIn
{
    internal static class Program
    {
        [STAThread]
        private static void Main(string[] args)
        {
            System.Windows.Forms.Application.EnableVisualStyles();
            var application = new ApplicationClass();
            string file = null;
            bool safe = false;
            foreach (string arg in args)
            {
                if (string.Equals(arg, "/safe", StringComparison.OrdinalIgnoreCase))
                    safe = true;
                else
                    file = arg;
            }

            var form = new MainForm(application);
            if (file != null)
                form.OpenFile(file);
            else
            {
                // Like PowerPoint, start with a new presentation of one blank slide.
                Presentation presentation = application.Presentations.Add();
                presentation.Slides.Add(1, PpSlideLayout.ppLayoutBlank);
                presentation.Saved = MsoTriState.msoTrue;
            }

            var loader = new AddinLoader();
            if (!safe)
                loader.LoadAll(application);
            form.Loader = loader;
            form.ShowMessages(loader.Messages);
            form.RefreshAll();
            form.Shown += (s, e) => loader.StartupComplete();
            System.Windows.Forms.Application.Run(form);
        }
    }
}
