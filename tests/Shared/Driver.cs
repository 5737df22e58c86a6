using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using GardaTia.Resources;
using Microsoft.Office.Core;

namespace GardaTia.Tests
{
    /// <summary>
    /// Answers the message boxes and drives the dialogs the code under test opens, from a Windows
    /// Forms timer that ticks inside their modal loops. onForm gets each other visible form and
    /// returns true once it has acted on it. Linked into the test projects that open the add-in's
    /// dialogs.
    /// </summary>
    internal class Driver : IDisposable
    {
        public readonly List<string> Messages = new List<string>();
        public readonly List<string> Forms = new List<string>();
        private readonly Timer _timer = new Timer { Interval = 200 };
        private readonly HashSet<Form> _done = new HashSet<Form>();
        private readonly Func<Form, bool> _onForm;

        public Driver(Func<Form, bool> onForm = null)
        {
            _onForm = onForm;
            _timer.Tick += Tick;
            _timer.Start();
        }

        private void Tick(object sender, EventArgs e)
        {
            // Not while the code under test pumps messages itself (Application.DoEvents, as a form
            // does while it loads): a dialog closed then is gone before its own loop starts.
            if (new System.Diagnostics.StackTrace().ToString().Contains("Application.DoEvents"))
                return;
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
            {
                // Acts once the form is shown: a click posted during Load would run inside it.
                if (!f.Visible || _done.Contains(f) || !(bool)typeof(Form).GetField("shown_raised", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f))
                    continue;
                if (f.GetType().Name == "MessageBoxForm")
                {
                    Messages.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
                    _done.Add(f);
                    f.DialogResult = DialogResult.OK;
                }
                else if (_onForm != null && _onForm(f))
                {
                    Forms.Add(f.GetType().Name);
                    _done.Add(f);
                }
            }
        }

        /// <summary>Types the file name into Mono's file dialog (the form of a FileDialog) and presses Save.</summary>
        public static bool Save(Form f, string fileName)
        {
            FileDialog dialog = f.GetType().Name == "DialogForm" ? Field<object>(f, "owner") as FileDialog : null;
            if (dialog == null)
                return false;
            Field<ComboBox>(dialog, "fileNameComboBox").Text = fileName;
            f.BeginInvoke(new Action(Field<Button>(dialog, "openSaveButton").PerformClick));
            return true;
        }

        /// <summary>Connects the add-in to the PowerPoint stand-in as PowerPoint does at its start.</summary>
        public static void StartAddin(Microsoft.Office.Interop.PowerPoint.ApplicationClass app)
        {
            Array custom = new object[0];
            new Connect().OnConnection(app, Extensibility.ext_ConnectMode.ext_cm_Startup, "GardaTia.Connect", ref custom);
        }

        /// <summary>Presses a button of the add-in's toolbar.</summary>
        public static void Click(Microsoft.Office.Interop.PowerPoint.ApplicationClass app, string caption)
        {
            ((CommandBarButton)app.CommandBars[ResourceHandler.ApplicationName].Controls[caption]).Execute();
        }

        private static T Field<T>(object o, string name)
        {
            Type type = o is FileDialog ? typeof(FileDialog) : o.GetType();
            return (T)type.GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
        }

        public void Dispose()
        {
            _timer.Stop();
            _timer.Dispose();
        }
    }
}
