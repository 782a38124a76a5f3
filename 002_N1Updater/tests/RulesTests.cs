/*
 * Tests the file-update rules of SwUpdate and the settings handling of C_DbSetup without the form.
 * NewUpdate builds an SwUpdate from a one-row DataTableReader with revision 7.5 and a fixed file
 * time. The harness supplies fresh folders and the redirected environment variables that
 * ParseDirectory and C_DbSetup read.
 */
using System;
using System.Data;
using System.IO;
using Xunit;

namespace N1_Updater.Tests
{
    public class RulesTests : IDisposable
    {
        private C_Harness h = new C_Harness();

        public void Dispose() { h.Dispose(); }

        private static SwUpdate NewUpdate(string sDestFolder, string sFileName)
        {
            DataTable dt = new DataTable();
            dt.Columns.Add("SwRev", typeof(double));
            dt.Columns.Add("DestFolder", typeof(string));
            dt.Columns.Add("FileName", typeof(string));
            dt.Columns.Add("FileSize", typeof(int));
            dt.Columns.Add("FileDateTime", typeof(DateTime));
            dt.Rows.Add(7.5, sDestFolder, sFileName, 10, new DateTime(2026, 11, 30, 10, 0, 0));
            DataTableReader dr = dt.CreateDataReader();
            // Moves to the only row, so the SwUpdate constructor has a current row to read.
            dr.Read();
            return new SwUpdate(dr);
        }

        /// <summary>
        /// A local file within half a second of the update's time, or exactly an hour either side
        /// of it, counts as current. Offsets of 5, 3602 and 20000 seconds need an update.
        /// </summary>
        [Theory]
        [InlineData(0.5, false)]
        [InlineData(3600, false)]
        [InlineData(-3600, false)]
        [InlineData(5, true)]
        [InlineData(3602, true)]
        [InlineData(20000, true)]
        public void CheckNeedForUpdate_TakesOnlyAnEqualTimeOrAnHourApartAsCurrent(double dSeconds, bool bNeeded)
        {
            SwUpdate swUpdate = NewUpdate(C_Harness.RUN + "Data", "N1Data.accdb");
            File.WriteAllText(C_Harness.RUN + "Data/N1Data.accdb", "x");
            File.SetLastWriteTime(C_Harness.RUN + "Data/N1Data.accdb", swUpdate.DateModified.AddSeconds(dSeconds));

            // An empty result means there is no problem to report.
            Assert.Equal("", swUpdate.CheckNeedForUpdate());
            Assert.Equal(bNeeded, swUpdate.IsUpdateNeeded);
        }

        [Fact]
        public void CheckNeedForUpdate_NeedsAMissingFile_AndReportsAMissingFolder()
        {
            SwUpdate swUpdate = NewUpdate(C_Harness.RUN + "Data", "N1Data.accdb");
            // A missing file in an existing folder needs an update without an error; a missing
            // folder returns a message instead.
            Assert.Equal("", swUpdate.CheckNeedForUpdate());
            Assert.True(swUpdate.IsUpdateNeeded);

            swUpdate = NewUpdate(C_Harness.RUN + "Nowhere", "N1Data.accdb");
            Assert.StartsWith("Updater could not find a directory corresponding to '" + C_Harness.RUN + "Nowhere'.", swUpdate.CheckNeedForUpdate());
            // Revision 7.5 gives the prefix 007_50_, and the blank is dropped from the name, so
            // General Letter.dot becomes 007_50_GeneralLetter.dot.
            Assert.Equal("007_50_GeneralLetter.dot", NewUpdate("x", "General Letter.dot").FileNamePrepended);
        }

        [Fact]
        public void ParseDirectory_ResolvesEachFormAndEndsWithASeparator()
        {
            // ParseDirectory reads this static path for the (DefaultTemplates) token, so it is set
            // first.
            SwUpdate.DefaultTemplatePath = C_Harness.RUN + "Templates/";

            Assert.Equal(C_Harness.RUN + "Program Files (x86)\\Lorlanex\\", SwUpdate.ParseDirectory("(ProgramFiles)\\Lorlanex"));
            // A token folder that does not exist falls back to the startup path.
            Assert.Equal(System.Windows.Forms.Application.StartupPath + "\\", SwUpdate.ParseDirectory("(ProgramFiles)\\Missing"));
            // Blanks around the text are trimmed before the token is matched.
            Assert.Equal(C_Harness.RUN + "AppData\\Lorlanex\\", SwUpdate.ParseDirectory(" (AppRoaming)\\Lorlanex "));
            // The templates token expands to a fixed subfolder, which is created when it is
            // absent.
            Assert.Equal(C_Harness.RUN + "Templates/Default Templates\\General Use\\", SwUpdate.ParseDirectory("(DefaultTemplates)"));
            Assert.True(Directory.Exists(C_Harness.RUN + "Templates/Default Templates/General Use"));
            // An existing plain path gets exactly one trailing backslash, and a path that does not
            // exist yields null.
            Assert.Equal(C_Harness.RUN + "Data\\", SwUpdate.ParseDirectory(C_Harness.RUN + "Data"));
            Assert.Equal(C_Harness.RUN + "Data\\", SwUpdate.ParseDirectory(C_Harness.RUN + "Data\\"));
            Assert.Null(SwUpdate.ParseDirectory(C_Harness.RUN + "Nowhere"));
        }

        [Fact]
        public void DbSetup_ReadsTheSettingsFile_OnlyWhileTheRegistryHasNoDatabase()
        {
            C_DbSetup dbSetup = new C_DbSetup();
            // With no Database value in the registry, every field comes from the copied settings
            // file.
            Assert.Equal(new[] { "N1Demo", "demo", "demo", "127.0.0.1", "n1common", "n1common", C_Harness.RUN + "Templates/", "Demo Office" },
                new[] { dbSetup.ConnName, dbSetup.Username, dbSetup.Password, dbSetup.CommonHost, dbSetup.CommonUser, dbSetup.CommonPwd, dbSetup.DefaultTemplates, dbSetup.RegName });
            Assert.False(dbSetup.IsSqlServer);

            // A templates line added to the file replaces the default templates path.
            File.AppendAllText(C_Harness.RUN + "DbSetup.dat", "Lorlanex Templates:C:\\Users\\Public\\Templates\\" + Environment.NewLine);
            Assert.Equal("C:\\Users\\Public\\Templates\\", new C_DbSetup().DefaultTemplates);

            ModifyRegistry myRegistry = new ModifyRegistry { SubKey = "SOFTWARE\\VB and VBA Program Settings\\Lorlanex\\Narrative Software" };
            // A Database value in the registry wins: the connection name comes from it and the
            // user name stays empty.
            myRegistry.Write("Database", "FromRegistry");
            try
            {
                dbSetup = new C_DbSetup();
                Assert.Equal("FromRegistry", dbSetup.ConnName);
                Assert.Equal("", dbSetup.Username);
            }
            finally
            {
                // Removes the value even when an assertion fails, so later tests read the settings
                // file again.
                Microsoft.Win32.Registry.CurrentUser.OpenSubKey(myRegistry.SubKey, true).DeleteValue("Database");
            }
        }

        [Fact]
        public void Munge_InterleavesTheFourValuesPaddedWithBlanks()
        {
            C_DbSetup dbSetup = new C_DbSetup { RegName = "Reg", Username = "ab", Password = "xyz", ConnName = "d" };
            // Shorter values are padded with blanks to the longest length, 3 here. Characters are
            // then taken position by position from RegName, Username, Password and ConnName: R a x
            // d, then e b y blank, then g blank z blank.
            Assert.Equal("Raxdeby g z ", dbSetup.Munge());

            dbSetup.RegName = "";
            // An empty RegName is replaced by 'Ignored Anyway', so all four values pad to 14
            // characters and the result has 56.
            Assert.Equal(4 * "Ignored Anyway".Length, dbSetup.Munge().Length);
            Assert.StartsWith("Iaxd", dbSetup.Munge());
        }

        [Fact]
        public void ConnectStringCommon_DropsThePort_AndFillsTheMySqlAccount()
        {
            // The port after the comma is dropped, and the account comes from the settings file.
            C_DbSetup dbSetup = new C_DbSetup { CommonHost = "127.0.0.1,3306" };
            Assert.Equal("Server=127.0.0.1;Uid=n1common;Pwd=n1common;database=N1CommonDB; check parameters=false; Allow Zero Datetime=true;", dbSetup.ConnectStringCommon());

            dbSetup.CommonUser = "";
            // An empty common user falls back to a fixed account name.
            Assert.Contains(";Uid=N1CommonExcel;", dbSetup.ConnectStringCommon());

            dbSetup.IsSqlServer = true;
            dbSetup.CommonUser = "";
            // For SQL Server an empty common user switches to integrated security.
            Assert.Equal("Server=127.0.0.1;Database=N1CommonDb;Integrated Security=SSPI;", dbSetup.ConnectStringCommon());
            dbSetup.CommonUser = "sa";
            dbSetup.CommonPwd = "pw";
            // With a user set, the user and password go into the connection string.
            Assert.Equal("Server=127.0.0.1;Database=N1CommonDB;User Id=sa;Password=pw;", dbSetup.ConnectStringCommon());
        }
    }
}
