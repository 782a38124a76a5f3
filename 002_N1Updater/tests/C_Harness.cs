/*
 * Builds a fresh copy of the program's folders under RUN for each test and points the program's
 * folder variables there. It also checks every 20 ms for visible modal forms, logs each one's text
 * and answers it through Answer. Tests call Open, then Run, or Press and Wait, which keep the
 * message loop going until the form reaches its Finished step. The folders, environment variables
 * and open forms are shared by the whole process, so the assembly attribute turns off parallel
 * test runs.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace N1_Updater.Tests
{
    /// <summary>
    /// Runs F_N1Updater as start.sh does, in fresh folders under /tmp/Lorlanex, and answers each
    /// modal dialog as it opens, keeping its text.
    /// </summary>
    class C_Harness : IDisposable
    {
        public const string RUN = "/tmp/Lorlanex/";
        public const string PROGRAM_FILES = RUN + "Program Files (x86)/Lorlanex/";
        /// <summary>
        /// Four folders above the test binaries' folder; the settings file and the sample files are
        /// read from there.
        /// </summary>
        public static readonly string HERE = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../");
        public static readonly string SETTINGS = HERE + "DbSetup.dat";

        public readonly List<string> lstDialogs = new List<string>();
        /// <summary>
        /// Default answer: setting DialogResult on a modal form closes it as OK. Tests swap in
        /// other answers before the dialog opens.
        /// </summary>
        public Action<Form> Answer = f => f.DialogResult = DialogResult.OK;
        public F_N1Updater frm;
        private Timer _timer = new Timer { Interval = 20 };

        public C_Harness()
        {
            // Clears the immutable flag an earlier failed test may have left, since
            // Directory.Delete cannot remove such files.
            Chattr("-i", RUN);
            if (Directory.Exists(RUN)) Directory.Delete(RUN, true);
            foreach (string sDir in new[] { "Program Files (x86)/Lorlanex", "AppData/Microsoft/Word/STARTUP", "AppData/Lorlanex", "Templates", "Data" })
                Directory.CreateDirectory(RUN + sDir);
            File.Copy(SETTINGS, RUN + "DbSetup.dat");
            // Sends the program's folder lookups to RUN; the ParseDirectory test in RulesTests
            // expects exactly these results.
            Environment.SetEnvironmentVariable("ProgramFiles(x86)", RUN + "Program Files (x86)");
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", RUN + "AppData");

            _timer.Tick += (o, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal && f.Visible).ToList())
                {
                    // Forms with a private msgbox_text field are logged by that text, and every
                    // other dialog by its caption.
                    FieldInfo fi = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                    lstDialogs.Add(fi != null ? (string)fi.GetValue(f) : f.Text);
                    Answer(f);
                }
            };
            _timer.Start();
        }

        public void Open()
        {
            frm = new F_N1Updater();
            frm.Show();
            // A shorter step timer makes a run take less wall time.
            Field<Timer>(frm, "timer").Interval = 10;
        }

        /// <summary>Clicks the button, then lets the update run until its Finished step is done.</summary>
        public void Run(string sButton)
        {
            Press(frm, sButton);
            Wait();
        }

        public void Wait()
        {
            Timer timer = Field<Timer>(frm, "timer");
            DateTime dmEnd = DateTime.Now.AddSeconds(60);
            // Loops until the step is Finished and the step timer has stopped, or until 60 seconds
            // pass so a stuck run cannot block the suite. DoEvents lets both timers tick
            // meanwhile.
            while ((Field<object>(frm, "_eNextStep").ToString() != "Finished" || timer.Enabled) && DateTime.Now < dmEnd)
            {
                Application.DoEvents();
            }
        }

        public string Status { get { return Field<TextBox>(frm, "txtStatus").Text; } }

        public static T Field<T>(object o, string sName)
        {
            // Reads a private instance field of the object's runtime type. An unknown name makes
            // GetField return null, and the call then throws.
            return (T)o.GetType().GetField(sName, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
        }

        public static void Press(Form f, string sButton)
        {
            Field<Button>(f, sButton).PerformClick();
        }

        /// <summary>chattr +i keeps even root from changing a file or folder.</summary>
        public static void Chattr(string sFlag, string sPath)
        {
            if (!Directory.Exists(sPath) && !File.Exists(sPath)) return;
            // -R applies the flag to everything under a folder; the early return skips paths that
            // do not exist.
            Process.Start("chattr", "-R " + sFlag + " \"" + sPath + "\"").WaitForExit();
        }

        public void Dispose()
        {
            // Stops answering dialogs and drops the immutable flag so the next harness can delete
            // RUN.
            _timer.Stop();
            if (frm != null) frm.Dispose();
            Chattr("-i", RUN);
        }
    }
}
