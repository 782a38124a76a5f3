/*
 * Describes one downloadable program file taken from a database row and replaces the local copy
 * when its modification time differs from the published one. A caller builds an instance from a
 * DbDataReader, calls CheckNeedForUpdate to set IsUpdateNeeded, then calls DoUpdateIfNeeded, which
 * reads that flag. The update downloads the file under a revision-prefixed name into the
 * destination folder, deletes the old file, renames the download into place and stamps it with the
 * published time. At each failing step the user is asked to retry or cancel. Destination folders
 * may start with a token that ParseDirectory resolves to a real folder.
 */
using System;
using System.IO;
using System.Net;
using System.Windows.Forms;


// Note that there is a nice paradigm for getting the win32(64) environment variable:
// http://msdn.microsoft.com/en-us/library/system.environment.is64bitprocess.aspx
// The three cases that constitute "32 bit" listed in that page as the code for "32 bit" are as follows:
//			(8 != IntPtr.Size || (!String.IsNullOrEmpty(Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432"))) );
// The three cases are:
//		- running 32 bit CLR with a 32 bit OS; in this case the IntPtr.Size is 4.
//		- running 32 bit CLR on in a 64-bit OS; in this case the IntPtr.Size is still 4 (32 bit) and the environment variable PROCESSOR_ARCHITEW6432 is nonempty.
//		- Running 64 bit CLR in a 64-bit OS; in ths case IntPtr.Size is 8.
//	The above logic is also true for Access-VLBA when it is being executed in 64-bit Excel.

namespace N1_Updater
{
    class SwUpdate
    {

        /// <summary>
        /// Suffixes appended to FileName to form the status lines that DoUpdateIfNeeded returns.
        /// </summary>
        public const string SUCCESS = " successfully replaced.";
        public const string FAILURE = " could not be updated.";
        public const string UP_TO_DATE = " is up to date.";
        public const string DATE_FAIL = " has wrong date.";


        /// <summary>
        /// Base folder read by GetDefaultTemplatesDirectory for the (DefaultTemplates) token. A
        /// subfolder name is joined to it without a separator, so it needs a trailing backslash.
        /// </summary>
        public static string DefaultTemplatePath;

        private double _dSwRev;
        private string _sDestFolder;
        private string _sFileName;
        private int _nFileSize;
        private DateTime _dmDateModified;
        private bool _bIsUpdateNeeded;



        public double SwRev
        {
            get { return _dSwRev; }
            set { _dSwRev = value; }
        }

        public string DestFolder
        {
            get { return _sDestFolder; }
            set { _sDestFolder = value; }
        }

        public string FileName
        {
            get { return _sFileName; }
            set { _sFileName = value; }
        }
        public string NameWithoutSpaces
        {
            get
            {
                return FileName.Replace(" ", "");
            }
        }

        public int FileSize
        {
            get
            {
                return _nFileSize;
            }
            set { _nFileSize = value; }
        }

        public DateTime DateModified
        {
            get
            {
                return _dmDateModified;
            }
            set { _dmDateModified = value; }
        }

        /// <summary>
        /// Prefixes the file name, with spaces removed, with the revision split into a three-digit
        /// major part and a two-digit minor part. For SwRev 5.07 and FileName 'My File.xla', the
        /// floor gives 5, 100 * 0.07 rounds to 7, and the result is 005_07_MyFile.xla. Rounding
        /// matters because the subtraction can leave a value just below the intended hundredths.
        /// </summary>
        public string FileNamePrepended
        {
            get
            {
                int nMajorRev = (int)Math.Floor(SwRev);
                int nMinorRev = (int)Math.Round(100 * (SwRev - nMajorRev));
                return String.Format("{0:000}_{1:00}_" + NameWithoutSpaces, nMajorRev, nMinorRev);
            }
        }

        public bool IsUpdateNeeded
        {
            get { return _bIsUpdateNeeded; }
            set { _bIsUpdateNeeded = value; }
        }


        // Constructor
        public SwUpdate(System.Data.Common.DbDataReader dr)
        {
            // The casts require the columns to hold exactly double, string and int values; a
            // different type or a DBNull throws InvalidCastException. FileDateTime goes through
            // Convert.ToDateTime, so it may also arrive as text.
            SwRev = (double)dr["SwRev"];
            DestFolder = (string)dr["DestFolder"];
            FileName = (string)dr["FileName"];
            FileSize = (int)dr["FileSize"];
            DateModified = Convert.ToDateTime(dr["FileDateTime"]);
        }


        /// <summary>
        /// Sets IsUpdateNeeded by comparing the local file's last write time with DateModified.
        /// Returns an empty string, or a message for the user when the destination folder cannot be
        /// resolved, in which case the flag stays false.
        /// </summary>
        public string CheckNeedForUpdate()
        {
            FileInfo fiLocal = null;

            IsUpdateNeeded = false;

            // 1.6.0 10/10/13 See if Data directory is available or not.
            string sDir = ParseDirectory(this.DestFolder);
            if (sDir == null)
            {
                string sTxt =
                    "Updater could not find a directory corresponding to '" + DestFolder + "'. " +
                    "Please make sure that Narrative 1 installation is complete and that Add-Ins have been added to " +
                    "MS Word and Excel. If this does not work, please contact Lorlanex Support. ";
                return sTxt;
            }

            string sFilePath = (sDir + this.FileName);
            if (File.Exists(sFilePath))
            {
                fiLocal = new FileInfo(sFilePath);
                DateTime dmLocal = fiLocal.LastWriteTime;

                // The difference is taken in absolute seconds. Over 10000 s means update and under
                // 1 s means current. A whole-second value of exactly 3600 also counts as current,
                // so a file off by one hour is left alone; anything else means update. For
                // example, 0.4 s and 3600.7 s give no update, while 2 s and 5000 s do.
                TimeSpan TS = dmLocal - DateModified;
                double dSec = Math.Abs(TS.TotalSeconds);
                long nSec = (long)dSec;

                if (dSec > 10000)
                {  // substantially different.  
                    IsUpdateNeeded = true;
                }
                else if (nSec < 1)
                {
                    IsUpdateNeeded = false;
                }
                else if (3599 < nSec && nSec < 3601)
                {
                    IsUpdateNeeded = false;
                }
                else
                {
                    IsUpdateNeeded = true;
                }
            }
            else
            { // The File does not already exist locally.
                // A missing local file always needs the download.
                IsUpdateNeeded = true;
            }

            return "";

        }


        /// <summary>
        /// Resolves a folder spec to an existing folder path ending in a backslash, or returns null
        /// when the result does not exist. The (ProgramFiles) and (AppRoaming) tokens are replaced
        /// and the rest of the text is appended directly, so (AppRoaming)\X becomes the roaming
        /// application-data folder plus \X. (DefaultTemplates) ignores any text after it, and any
        /// other spec is used as given.
        /// </summary>
        public static string ParseDirectory(string sDir)
        {
            sDir = sDir.Trim();

            if (sDir.StartsWith("(ProgramFiles)", StringComparison.Ordinal))
            {
                // 14 and 12 are the lengths of the two tokens, so Substring keeps only what
                // follows them.
                sDir = GetProgramFilesX86PlusSubdirectory(sDir.Substring(14));
            }
            else if (sDir.StartsWith("(AppRoaming)", StringComparison.Ordinal))
            {
                sDir = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + sDir.Substring(12);
            }
            else if (sDir.StartsWith("(DefaultTemplates)", StringComparison.Ordinal))
            {
                // GetDefaultTemplatesDirectory returns an empty string on failure, which
                // Directory.Exists rejects, so this case then returns null.
                sDir = GetDefaultTemplatesDirectory();
            }
            else
            {

            }

            if (!Directory.Exists(sDir))
            { // the case [ Word 2007 or Excel 2007 is either not installed or improperly configured ].		
                return null;
            }
            else
            {
                // An existing folder path is never empty, so taking its last character stays in
                // range.
                if (sDir.Substring(sDir.Length - 1) != @"\")
                {
                    sDir += @"\";
                }
                return sDir;
            }
        }

        /// <summary>
        /// Picks the 32-bit Program Files folder: ProgramFiles(x86) when the process is 64-bit or
        /// is a 32-bit process on a 64-bit system (PROCESSOR_ARCHITEW6432 set), otherwise
        /// ProgramFiles. If the combined folder is missing, it falls back to the folder the
        /// application started from, so ParseDirectory then finds an existing folder.
        /// </summary>
        private static string GetProgramFilesX86PlusSubdirectory(string sSubdirectory)
        {
            string sDir;
            if (8 == System.IntPtr.Size || (!String.IsNullOrEmpty(Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432"))))
            {
                sDir = System.Environment.GetEnvironmentVariable("ProgramFiles(x86)") + sSubdirectory;
            }
            else
            {
                sDir = System.Environment.GetEnvironmentVariable("ProgramFiles") + sSubdirectory;
            }

            if (!Directory.Exists(sDir))
            {
                sDir = System.Windows.Forms.Application.StartupPath;
            }

            return sDir;
        }


        /// <summary>
        /// Base address for downloads; DoUpdateIfNeeded appends FileNamePrepended to it.
        /// </summary>
        private static string RootPath = "http://updates.example/updater/";

        /// <summary>
        /// Performs the replacement only when CheckNeedForUpdate set IsUpdateNeeded, and returns a
        /// one-line status built from the file name. The download goes to the prepended name first,
        /// so the old file is deleted only after the download has succeeded.
        /// </summary>
        public string DoUpdateIfNeeded()
        {
            if (!IsUpdateNeeded)
            {
                return FileName + UP_TO_DATE;
            }

            // The updater's own executable, matched in any letter case, is not replaced here; only
            // a message is returned.
            if (string.Compare(FileName, "N1_Updater.exe", true) == 0)
            { // Case insensitive comparison for this.
                return "DRARAVAN Updater will be updated in DRARAVAN Workbook. ";
            }

            // So, we are ready to update the file.  
            string sRetryCancel;
            string sMessage;
            string sStarter = "";
            string sDestFolder = ParseDirectory(this.DestFolder);

            // 1. Delete a straggler in the right place (mostly database.accdb).
            while (File.Exists(sDestFolder + this.FileNamePrepended))
            { // sometimes it takes a couple tries to delete this.
                // Any file already at the prepended name, such as a download left behind when an
                // earlier run stopped at step 3, is removed first. The loop repeats until it is
                // gone, with Retry trying again and Cancel abandoning the update.
                FileInfo fiStaleUpdate = new FileInfo(sDestFolder + this.FileNamePrepended);
                try
                {
                    fiStaleUpdate.Delete();
                }
                catch (Exception e)
                {
                    sRetryCancel = "Unable to delete the old file named: " + this.FileNamePrepended + Environment.NewLine +
                        "The following error was reported: " + Environment.NewLine +
                        e.Message;

                    sMessage = sRetryCancel + sStarter;
                    DialogResult res = System.Windows.Forms.MessageBox.Show(text: sMessage, caption: "Retry?",
                        buttons: MessageBoxButtons.RetryCancel);
                    if (res == DialogResult.Cancel)
                    {
                        return this.FileName + FAILURE;
                    }
                }
            }

            // 2. Download the next file.
            WebClient myDL = new WebClient();
            bool bRetry = true;
            while (bRetry)
            {
                try
                {
                    // The flag is cleared before the attempt so that a successful download ends
                    // the loop; the catch sets it again only when the user chooses Retry.
                    bRetry = false;
                    myDL.DownloadFile(RootPath + this.FileNamePrepended, sDestFolder + this.FileNamePrepended);
                }
                catch (Exception e)
                {
                    sRetryCancel = "Could not download file named: " + this.FileNamePrepended + ". " + Environment.NewLine +
                        "The following error was reported: " + Environment.NewLine +
                        e.Message;

                    sMessage = sRetryCancel + sStarter;
                    DialogResult res = System.Windows.Forms.MessageBox.Show(text: sMessage, caption: "Retry?",
                        buttons: MessageBoxButtons.RetryCancel);
                    if (res == DialogResult.Cancel)
                    {
                        // The client is disposed on both the cancel path and the success path.
                        myDL.Dispose();
                        return this.FileName + FAILURE;
                    }

                    bRetry = true;
                }
            }
            myDL.Dispose();


            // 3.  Delete the existing file with the right name, or "OfficeBusy"
            string sDestFile = sDestFolder + this.FileName;
            FileInfo OldInfo = null;

            // Any failure to delete the current file shows the OfficeBusy dialog. Try Again
            // repeats the delete, and Skip returns failure, leaving the download under its
            // prepended name for the next run's first step to remove.
            while (File.Exists(sDestFile))
            {
                OldInfo = new FileInfo(sDestFile);
                try
                {
                    OldInfo.Delete();
                }
                catch
                {
                    F_Messages pFrm = new F_Messages();

                    DialogResult resMsg = pFrm.ShowForm(F_Messages.eeMessage.OfficeBusy);
                    if (DialogResult.Cancel == resMsg)
                    {
                        return this.FileName + FAILURE;
                    }
                }
            }

            // 4. Rename the Destination File with the Prepended Name
            bRetry = true;
            while (bRetry)
            {
                try
                {
                    bRetry = false;
                    // The target name is free at this point, so the move only renames the download
                    // into place; the retry loop works like the download loop above.
                    File.Move(sDestFolder + this.FileNamePrepended, sDestFolder + this.FileName);
                }
                catch (Exception e)
                {
                    sRetryCancel = "Could not rename file named: " + this.FileName + ". " + Environment.NewLine +
                        "The following error was reported: " + Environment.NewLine +
                        e.Message + Environment.NewLine;

                    sMessage = sRetryCancel + sStarter;
                    DialogResult eRetryCancel = System.Windows.Forms.MessageBox.Show(sMessage, "Retry?", MessageBoxButtons.RetryCancel);

                    if (eRetryCancel == DialogResult.Cancel)
                    {
                        return this.FileName + FAILURE;
                    }

                    bRetry = true;
                }
            }

            // Update the date.

            FileInfo fiReplacementFile = new FileInfo(sDestFolder + this.FileName);
            try
            {
                // Stamping the published time onto the file lets the next CheckNeedForUpdate find
                // a difference under one second and skip it. For one specific file name, the build
                // time is also written to the registry.
                fiReplacementFile.LastWriteTime = this.DateModified;
                if (this.FileName.ToLower() == "n1engine.xla")
                {
                    ModifyRegistry myRegistry = new ModifyRegistry();
                    myRegistry.BaseRegistryKey = Microsoft.Win32.Registry.CurrentUser;
                    myRegistry.SubKey = "SOFTWARE\\VB and VBA Program Settings\\Lorlanex\\Narrative Software";
                    // Formats the time as month-day-year with a 12-hour clock and AM or PM, after
                    // the word Build.
                    string sBuildMessage = String.Format("Build {0:M-d-yyyy h:mm tt}", this.DateModified);
                    myRegistry.Write("Build", sBuildMessage);
                }
            }
            catch (Exception e)
            {
                // The file is already replaced here, so this failure returns the separate date
                // message rather than FAILURE.
                sRetryCancel = "Could not set date for file named: " + this.FileName + ". " + Environment.NewLine +
                    "The following error was reported: " + Environment.NewLine +
                    e.Message + Environment.NewLine;

                sMessage = sRetryCancel + sStarter;
                System.Windows.Forms.MessageBox.Show(sMessage);

                return this.FileName + DATE_FAIL;
            }


            // 6. Return the Success (or Failure) Message
            return this.FileName + SUCCESS;
        }



        /// <summary>
        /// Finds or creates the General Use folder for default templates and returns it, or shows a
        /// message and returns an empty string when neither location works. The configured
        /// DefaultTemplatePath is tried first. Only when it is empty or does not exist does the
        /// code fall back to a fixed path under the user's Documents folder.
        /// </summary>
        private static string GetDefaultTemplatesDirectory()
        {
            // 5.5.0 2/28/2010  The "Lorlanex Templates" key points to the Path where
            // the Lorlanex Templates structure lives (including "Default Templates", "Installed Templates", etc.
            string sErr = "";

            // First, look at the "Lorlanex Templates" setting that C_DbSetup found. That tells where the Lorlanex Templates folder lives.
            string sPath = EmptyIfNull(DefaultTemplatePath);
            if (sPath.Length > 0)
            { // look for existing directories.
                if (Directory.Exists(sPath))
                { // should be the normal outcome.
                    sPath += (@"Default Templates\General Use\");
                    if (Directory.Exists(sPath))
                    {
                        return sPath;
                    }

                    // If the configured base exists but the subfolder does not, the subfolder is
                    // created. A creation error is shown and an empty string returned without
                    // trying the Documents fallback.
                    string sMessage = ForceDirToExist(sPath);
                    if (sMessage.Length > 0)
                    {
                        System.Windows.Forms.MessageBox.Show(sMessage);
                        return "";
                    }    
                    return sPath;
                }
            }


            // Second, set the sPath to the My Documents directory.
            sPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal);

            if (!Directory.Exists(sPath))
            {
                sErr = "System cannot find your 'My Documents' folder. ";
            }
            else
            {
                // This fallback path has no trailing backslash; ParseDirectory adds one.
                // CreateDirectory also builds any missing parent folders.
                sPath += @"\Lorlanex\Lorlanex Templates\Default Templates\General Use";
                {
                    string sMessage = ForceDirToExist(sPath);
                    if (sMessage.Length > 0) sErr = sMessage;
                }

            }

            if (sErr.Length > 0)
            {
                sErr += (" Please contact Lorlanex Support.");
                System.Windows.Forms.MessageBox.Show(sErr);
                return "";
            }

            return sPath;
        }

        private static string EmptyIfNull(string sInput)
        {
            if (sInput == null) { return ""; }
            else { return sInput; }
        }

        /// <summary>
        /// Returns an empty string when the folder already exists or was created, otherwise an
        /// error message that includes the exception text.
        /// </summary>
        private static string ForceDirToExist(string sDir)
        {
            if (Directory.Exists(sDir))
            {
                return "";
            }

            try
            {
                System.IO.Directory.CreateDirectory(sDir);
            }
            catch (Exception e)
            {
                return "Could not creat directory: " + sDir + Environment.NewLine + e.Message;
            }

            return "";
        }
    }
}
