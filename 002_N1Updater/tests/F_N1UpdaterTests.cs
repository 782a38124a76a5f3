/*
 * Drives the updater form end to end through C_Harness. Each test gets its own harness, so it
 * starts from freshly copied folders and settings. A test presses buttons by name and lets the
 * step timer run. It then checks the status text, the logged dialog texts, the copied files and
 * their write times. Answer is swapped per test to cancel, confirm or decline particular dialogs,
 * and the settings file or folders are changed before Open to push a run onto a failure path.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace N1_Updater.Tests
{
    public class F_N1UpdaterTests : IDisposable
    {
        private C_Harness h = new C_Harness();

        public void Dispose() { h.Dispose(); }

        /// <summary>
        /// Reads a sample file from the test folder; files copied by a run must match its text.
        /// </summary>
        private static string Sample(string sFileName)
        {
            return File.ReadAllText(C_Harness.HERE + "stubs/updates/043_25_" + sFileName);
        }

        [Fact]
        public void Start_ShowsConnectionAndUserFromTheSettings()
        {
            h.Open();

            // The label is built from the connection and user in the copied settings file. Since
            // that file holds both a user and a password, starting opens no dialog.
            Assert.Equal("Connection = 'N1Demo' Username = 'demo'", C_Harness.Field<Label>(h.frm, "lblInfo").Text);
            Assert.Empty(h.lstDialogs);
        }

        [Fact]
        public void Start_WithoutPassword_AsksTwiceThenCloses()
        {
            // Dropping the Password line makes the credentials dialog open instead of returning at
            // once; Answer cancels it each time.
            File.WriteAllLines(C_Harness.RUN + "DbSetup.dat", File.ReadAllLines(C_Harness.SETTINGS).Where(s => !s.StartsWith("Password:")));
            h.Answer = f => { if (f is F_GetDatabaseAndUser) C_Harness.Press(f, "btnCancel"); else f.DialogResult = DialogResult.OK; };

            bool bHung = false;
            // Application.Run blocks until the form closes. The guard ends the loop after 15
            // seconds and marks the test as hung instead of stalling the suite.
            Timer tmrGuard = new Timer { Interval = 15000 };
            tmrGuard.Tick += (o, e) => { bHung = true; Application.ExitThread(); };
            tmrGuard.Start();

            h.frm = new F_N1Updater();
            Application.Run(h.frm);
            tmrGuard.Stop();

            Assert.False(bHung);
            // Two cancelled credential prompts come first, then the closing message, after which
            // the form is disposed.
            Assert.Equal(new[] { "Database and User", "Database and User",
                "Credentials were not entered, so the program is being closed. Please try again later." }, h.lstDialogs);
            Assert.True(h.frm.IsDisposed);
        }

        [Fact]
        public void Go_ReplacesWhatIsOutOfDate_ThenFindsNothingToUpdate()
        {
            // Writes different text with a write time far from the server's, so the file is judged
            // out of date.
            File.WriteAllText(C_Harness.RUN + "AppData/Lorlanex/N1Settings.xml", "old");
            File.SetLastWriteTime(C_Harness.RUN + "AppData/Lorlanex/N1Settings.xml", new DateTime(2025, 1, 1));
            h.Open();

            h.Run("btnGo");

            Assert.Equal("Update Cycle Completed", h.lstDialogs.Last());
            Assert.Equal(100, C_Harness.Field<ProgressBar>(h.frm, "progBar").Value);
            Assert.Contains("* N1Settings.xml needs update", h.Status);
            Assert.Equal(Sample("N1Settings.xml"), File.ReadAllText(C_Harness.RUN + "AppData/Lorlanex/N1Settings.xml"));
            // The replaced file takes the server's write time, so the next run judges it current.
            Assert.Equal(new DateTime(2026, 11, 29, 16, 0, 0), File.GetLastWriteTime(C_Harness.RUN + "AppData/Lorlanex/N1Settings.xml"));
            Assert.Equal(Sample("GeneralLetter.dot"), File.ReadAllText(C_Harness.RUN + "Templates/Default Templates/General Use/General Letter.dot"));
            Assert.Equal(Sample("N1Data.accdb"), File.ReadAllText(C_Harness.RUN + "Data/N1Data.accdb"));
            Assert.Equal(new DateTime(2026, 11, 30, 10, 15, 0), File.GetLastWriteTime(C_Harness.RUN + "AppData/Microsoft/Word/STARTUP/N1Code.dot"));
            Assert.Equal(new DateTime(2026, 11, 30, 10, 15, 0), File.GetLastWriteTime(C_Harness.PROGRAM_FILES + "N1Code.dot"));
            Assert.False(File.Exists(C_Harness.PROGRAM_FILES + "N1_Updater.exe"));
            // A completed run stores a Build value under the key that ModifyRegistry reads here.
            Assert.Equal("Build 11-30-2026 10:20 AM", new ModifyRegistry { SubKey = "SOFTWARE\\VB and VBA Program Settings\\Lorlanex\\Narrative Software" }.Read("Build"));

            // A second run over the updated folders finds every file current and copies none.
            h.Run("btnGo");

            Assert.Contains("  N1Engine.xla does not need update", h.Status);
            Assert.DoesNotContain("needs update", h.Status);
            Assert.Contains("0 files updated", h.Status);
            Assert.Equal("Update Cycle Completed", h.lstDialogs.Last());
        }

        [Fact]
        public void List_NamesVersionedFilesAndUpdatesNothing()
        {
            h.Open();

            // The preview button lists files under their versioned names and copies nothing. It
            // then reports how many files Go would try.
            h.Run("btnGoLoadListOnly");

            Assert.Contains("* 043_25_GeneralLetter.dot needs update", h.Status);
            Assert.False(File.Exists(C_Harness.PROGRAM_FILES + "N1Engine.xla"));
            Assert.Equal("The files were not updated because you clicked the tiny 'Show Preview' button. If you click the center of the large 'Go' button, N1Updater will attempt to update 5 files.", h.lstDialogs.Last());
        }

        [Fact]
        public void LogoDoubleClick_UpdatesWithVersionedNames()
        {
            h.Open();
            PictureBox picLogo = C_Harness.Field<PictureBox>(h.frm, "picLogo");

            // OnDoubleClick is protected, so it is invoked through reflection. No button is
            // pressed, so Wait is called directly.
            typeof(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(picLogo, new object[] { EventArgs.Empty });
            h.Wait();

            Assert.Contains("* 043_25_N1Engine.xla needs update", h.Status);
            Assert.Equal(Sample("N1Engine.xla"), File.ReadAllText(C_Harness.PROGRAM_FILES + "N1Engine.xla"));
            Assert.Equal("Update Cycle Completed", h.lstDialogs.Last());
        }

        [Fact]
        public void Setup_AlwaysAsks_AndTheNextRunUsesTheEntry()
        {
            string sShown = "";
            // Records the user name the dialog was filled with, then submits an unknown name with
            // OK.
            h.Answer = f =>
            {
                if (f is F_GetDatabaseAndUser)
                {
                    sShown = C_Harness.Field<TextBox>(f, "txtUsername").Text;
                    C_Harness.Field<TextBox>(f, "txtUsername").Text = "nobody";
                    C_Harness.Press(f, "btnOK");
                }
                else f.DialogResult = DialogResult.OK;
            };
            h.Open();

            // Setup asks even though the settings already hold a user and password. The Go run
            // then uses the new name and fails its lookup.
            C_Harness.Press(h.frm, "btnSetup");
            h.Run("btnGo");

            Assert.Equal("Database and User", h.lstDialogs[0]);
            Assert.Equal("demo", sShown);
            // The third logged dialog is the lookup failure, and the form is usable again after
            // the failed run.
            Assert.Equal("No record was found corresponding to the name: nobodyNo update will take place.", h.lstDialogs[2]);
            Assert.StartsWith("Problems were encountered.", h.lstDialogs.Last());
            Assert.True(h.frm.Enabled);
        }

        [Fact]
        public void Done_ClosesWhenIdle_AndDuringARunAsksFirst()
        {
            h.Open();
            // Pressing Go without Wait leaves the run in progress when Done is pressed.
            C_Harness.Press(h.frm, "btnGo");
            h.Answer = f => f.DialogResult = DialogResult.No;

            // During a run Done asks first: answering No keeps the form open, and Yes closes it.
            C_Harness.Press(h.frm, "btnDone");

            Assert.Equal("An update is in process and not complete. Do you want to cancel the update?", h.lstDialogs.Last());
            Assert.False(h.frm.IsDisposed);
            h.Answer = f => f.DialogResult = DialogResult.Yes;
            C_Harness.Press(h.frm, "btnDone");
            Assert.True(h.frm.IsDisposed);

            // A new form that has not started a run closes on Done.
            h.Open();
            C_Harness.Press(h.frm, "btnDone");
            Assert.True(h.frm.IsDisposed);
        }

        [Fact]
        public void Go_WithoutTheDatabase_CannotOpenTheConnection()
        {
            // Points the common server at another host so the connection cannot open; the second
            // logged dialog carries the error.
            File.WriteAllText(C_Harness.RUN + "DbSetup.dat", File.ReadAllText(C_Harness.SETTINGS).Replace("CommonServer:127.0.0.1", "CommonServer:127.0.0.2"));
            h.Open();

            h.Run("btnGo");

            Assert.StartsWith("Could not open connection. The following error was reported: ", h.lstDialogs[1]);
            Assert.StartsWith("Problems were encountered.", h.lstDialogs.Last());
        }

        [Fact]
        public void Go_ReportsAMissingFolder_AndSkipsAFileThatCannotBeReplaced()
        {
            // Removing one file's destination folder and making another file immutable cause two
            // separate failures in one run.
            Directory.Delete(C_Harness.RUN + "AppData/Lorlanex");
            File.WriteAllText(C_Harness.PROGRAM_FILES + "N1Engine.xla", "in use");
            C_Harness.Chattr("+i", C_Harness.PROGRAM_FILES + "N1Engine.xla");
            // The messages form is cancelled; every other dialog is confirmed.
            h.Answer = f => { if (f is F_Messages) C_Harness.Press(f, "btnCancel"); else f.DialogResult = DialogResult.OK; };
            h.Open();

            h.Run("btnGo");

            Assert.Contains("N1Settings.xml directory not found.", h.Status);
            Assert.Contains("Is Office Busy?", h.lstDialogs);
            Assert.Contains("N1Engine.xla could not be updated.", h.Status);
            // The immutable file keeps its text, and the form is enabled again afterwards.
            Assert.Equal("in use", File.ReadAllText(C_Harness.PROGRAM_FILES + "N1Engine.xla"));
            Assert.True(h.frm.Enabled);
        }

        [Fact]
        public void Go_InAFolderThatCannotBeWritten_ShowsThePermissionDialog()
        {
            // An immutable program folder blocks every write into it, which brings up the
            // permission dialog.
            C_Harness.Chattr("+i", C_Harness.PROGRAM_FILES);
            h.Open();

            h.Run("btnGo");

            Assert.Contains("Permission Problem?", h.lstDialogs);
            Assert.False(File.Exists(C_Harness.PROGRAM_FILES + "N1Engine.xla"));
            Assert.True(h.frm.Enabled);
            // Opening the help page fails without a browser; the run still ends in Finished.
            Assert.StartsWith("Problems were encountered.", h.lstDialogs.Last());
            // The cursor is back to default even though the run ended with problems.
            Assert.Equal(Cursors.Default, h.frm.Cursor);
        }
    }
}
