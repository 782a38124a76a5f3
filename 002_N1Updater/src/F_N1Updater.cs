/*
 * Runs a file update as a state machine driven by the form's timer, one step per tick. Each tick
 * calls DoNextStep, which does the step named in _eNextStep and then picks the next one. A normal
 * run shows a warning, opens a SQL Server or MySQL connection from the C_DbSetup settings and
 * checks that the program folder can be written. It then calls a stored procedure for a revision
 * number and a list of files, and processes one SwUpdate per tick. The Finished step closes the
 * connection, reports the outcome and stops the timer. GoAction starts a run only while the state
 * is Finished, and the Load handler collects credentials first.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using MySql.Data.MySqlClient;
using System.IO;


namespace N1_Updater
{
    public partial class F_N1Updater : Form
    {
        /// <summary>
        /// Each run opens only one of these two connections, chosen by IsSqlServer in GetConn, and
        /// the other stays null; Finished and btnDone_Click close whichever is not null.
        /// </summary>
        MySqlConnection _connMySQL = null;
        SqlConnection _connSqlServer = null;

        /// <summary>
        /// Finished is also the idle state, since GoAction refuses to start unless the state is
        /// Finished, so this starting value lets the first click through.
        /// </summary>
        eeSteps _eNextStep = eeSteps.Finished;
        /// <summary>
        /// Stays null until GetList first runs, and then holds only the entries that need an
        /// update; the Finished step checks for null to decide whether to report a file count.
        /// </summary>
        List<SwUpdate> _lstUpdates = null;
        double _dblSwRev = 0;
        /// <summary>
        /// Index of the next entry in _lstUpdates; it advances only when an entry is fully done, so
        /// one entry can take more than one tick.
        /// </summary>
        int _iNextUpdate = 0;
        /// <summary>
        /// Sum of FileSize over the listed updates, used as the denominator of the progress bar
        /// during UpdateFiles.
        /// </summary>
        int _iTotalBytesToDownload = 0;
        int _iBytesDownloadedSoFar = 0;
        /// <summary>
        /// Set by GoAction; when true, GetList goes straight to Finished and no file is touched.
        /// </summary>
        bool _bLoadListOnly = false;
        bool _bShowVersions = false;
        /// <summary>
        /// Finished compares these two counts; fewer files updated than listed gives the "not all
        /// files were updated" or preview message.
        /// </summary>
        int _nFilesToBeUpdated = 0;
        int _nFilesThatHaveBeenUpdated = 0;
        /// <summary>
        /// Any failing step or caught exception sets this, and in Finished it outranks every other
        /// outcome message.
        /// </summary>
        bool _bProblemFound = false;

        const string SW_VERSION = "43.25";
        /// <summary>
        /// This path form is passed to SwUpdate.ParseDirectory to get a real folder, and it is also
        /// compared, ignoring case, against SwUpdate.DestFolder.
        /// </summary>
        private const string PROGRAM_FILES  = @"(ProgramFiles)\Lorlanex";

        /// <summary>
        /// Connection details and credentials from the Load handler; GetConn, GetList and both
        /// command builders read them.
        /// </summary>
        C_DbSetup _dbSetupForm_InfoFromN1Engine;

        /// <summary>
        /// A normal run uses these values in their declared order; Undefined has no case in
        /// DoNextStep and falls into the default branch, which throws.
        /// </summary>
        private enum eeSteps
        {
            Undefined,
            Start,
            GetConn,
            CheckProgramFilesDirectory,
            GetList,
            UpdateFiles,
            Finished
        }

        /// <summary>
        /// Steps that may show a modal box stop the timer first, because a WinForms timer keeps
        /// ticking while a message box pumps messages, and that would re-enter this method. Every
        /// failure path sets _bProblemFound, moves to Finished and turns the timer back on, so the
        /// next tick closes the connection and reports.
        /// </summary>
        private void DoNextStep()
        {
            string sMsg = "";
            int iProgress = 0;

            // Taken before the switch, so the exception message names the step that was running
            // even if the case had already changed _eNextStep.
            string sLastStep = _eNextStep.ToString();

            try
            {
                 switch (_eNextStep)
                {

                    // Clears the problem flag left by any earlier run before Start shows its modal
                    // warning.
                    case eeSteps.Start:
                        timer.Enabled = false;
                        _bProblemFound = false;
                        if (Start(out sMsg))
                        {
                            _eNextStep = eeSteps.GetConn;
                        }
                        else
                        {
                            timer.Enabled = false;
                            MessageBox.Show(sMsg);
                            _bProblemFound = true;
                            _eNextStep = eeSteps.Finished;
                        }
                        // Setup steps move the bar to fixed values of 10, 15, 20 and 25 percent,
                        // and UpdateFiles fills 25 to 100 by bytes.
                        AddStatus(10, sMsg);
                        timer.Enabled = true;
                        break;


                    case eeSteps.GetConn:
                        if (GetConn(out sMsg))
                        {
                            _eNextStep = eeSteps.CheckProgramFilesDirectory;
                        }
                        else
                        {
                            timer.Enabled = false;
                            MessageBox.Show(sMsg);
                            _bProblemFound = true;
                            _eNextStep = eeSteps.Finished;
                        }
                        AddStatus(15, sMsg);
                        timer.Enabled = true;
                        break;


                    // sMsg is never set in this case and stays empty, so AddStatus adds no text
                    // here and only moves the bar to 20.
                    case eeSteps.CheckProgramFilesDirectory:
                        timer.Enabled = false;
                        if (CheckProgramFilesDirectory())
                        {
                            _eNextStep = eeSteps.GetList;
                        }
                        else
                        {
                            timer.Enabled = false;
                            F_Messages fMsgs = new F_Messages();
                            fMsgs.ShowForm(F_Messages.eeMessage.PermissionProblem);
                            // Opens a help page in the default handler after the permission
                            // message is closed.
                            Process.Start("http://support.example/set-permissions/");

                            _bProblemFound = true;
                            _eNextStep = eeSteps.Finished;
                        }
                        AddStatus(20, sMsg);
                        timer.Enabled = true;
                        break;


                    case eeSteps.GetList:
                        if (GetList(out sMsg))
                        {
                            // In list-only mode _nFilesThatHaveBeenUpdated stays 0, so Finished
                            // shows the preview message when the list has entries and "Update
                            // Cycle Completed" when it is empty.
                            _nFilesToBeUpdated = _lstUpdates.Count;
                            _iNextUpdate = 0;
                            if (_bLoadListOnly)
                            {
                                _eNextStep = eeSteps.Finished;
                            }
                            else
                            {
                                sMsg = sMsg + Environment.NewLine + Environment.NewLine + "Starting to update files";
                                _eNextStep = eeSteps.UpdateFiles;
                            }
                        }
                        else
                        {
                            timer.Enabled = false;
                            MessageBox.Show(sMsg);
                            _bProblemFound = true;
                            _eNextStep = eeSteps.Finished;
                        }
                        AddStatus(25, sMsg);
                        timer.Enabled = true;
                        break;


                    case eeSteps.UpdateFiles:
                        // One file per tick. Example: with a total of 2,000,000 bytes, after a
                        // 500,000-byte file the bar shows 25 + (int)(75.0 * 500000 / 2000000) = 25
                        // + 18 = 43.
                        timer.Enabled = false;                
                        if (_iNextUpdate < _lstUpdates.Count)
                        {
                            SwUpdate swUpdate = _lstUpdates[_iNextUpdate];
                            sMsg = swUpdate.DoUpdateIfNeeded();
                            //Copy file for Normal to outer folders
                            if (string.Compare(swUpdate.FileName, "N1Code.dot", true) == 0 && 0 != string.Compare(swUpdate.DestFolder, PROGRAM_FILES, true))
                            {
                                // _iNextUpdate is not advanced here, so the next tick processes
                                // this same entry again, now aimed at PROGRAM_FILES. On that pass
                                // the folder comparison fails, and the entry is counted, its bytes
                                // added and the index advanced only once.
                                swUpdate.DestFolder = PROGRAM_FILES;
                            }
                            else
                            {
                                // A file counts as updated only when the message from DoUpdateIfNeeded
                                // ends with SwUpdate.SUCCESS.
                                if (sMsg.Substring(sMsg.Length - SwUpdate.SUCCESS.Length) == SwUpdate.SUCCESS)
                                {
                                    _nFilesThatHaveBeenUpdated++;
                                }
                                // Bytes are added whether or not the update succeeded, so the bar
                                // tracks files processed, not bytes written.
                                _iBytesDownloadedSoFar += swUpdate.FileSize;
                                // A total of zero skips the division and shows 100; on the first
                                // N1Code.dot pass and on the tick that ends the list, iProgress
                                // keeps its starting value of 0.
                                iProgress = (_iTotalBytesToDownload > 0) ? 25 + (int)(75.0 * _iBytesDownloadedSoFar / _iTotalBytesToDownload) : 100;
                                _iNextUpdate++;
                            }
                        }
                        else
                        {
                            // An empty list reaches this branch on the first UpdateFiles tick.
                            _eNextStep = eeSteps.Finished;
                        }
                        AddStatus(iProgress, sMsg);
                        timer.Enabled = true;
                        break;


                    // Runs once per run because it turns the timer off; the state stays Finished,
                    // which is what GoAction checks before a new start.
                    case eeSteps.Finished:
                        bool bFinishedOk = true;
                        sMsg = "Finished updating files" + Environment.NewLine;
                        AddStatus(100, sMsg);

                        // Still null when the run failed before GetList, so no file count is
                        // shown.
                        if (_lstUpdates != null)
                        {
                            AddStatus(100, _nFilesThatHaveBeenUpdated + " files updated");
                            if (_nFilesThatHaveBeenUpdated < _nFilesToBeUpdated)
                            {
                                bFinishedOk = false;
                            }
                        }

                        if (_connMySQL != null)
                            _connMySQL.Close();

                        if (_connSqlServer != null)
                            _connSqlServer.Close();

                        // Cleared so that the next run's GetConn opens a new connection.
                        _connMySQL = null;
                        _connSqlServer = null;

                        Cursor = Cursors.Default;
                        timer.Enabled = false;
                        if (_bProblemFound)
                        {
                            MessageBox.Show("Problems were encountered. Files may still need to be updated. Please correct the problem and run the program again.");
                        }
                        else if (bFinishedOk)
                        { 
                            MessageBox.Show("Update Cycle Completed");
                        }
                        else
                        {
                            // _bLoadListOnly can only reach this branch when at least one file was
                            // listed, because an empty list gives bFinishedOk = true.
                            if (_bLoadListOnly)
                            {
                                sMsg = "The files were not updated because you clicked the tiny 'Show Preview' button. If you click the center of the large 'Go' button, N1Updater will attempt to update " + _nFilesToBeUpdated + " files.";
                            }
                            else
                            {
                                sMsg = "Not all files were updated. Please close all other programs and try again. If that does not work, please shut down and restart your computer and try again after that.";
                            }

                            MessageBox.Show(sMsg);
                        }
                        break;



                    // Only Undefined can reach this branch, and the catch below turns the throw
                    // into a Finished with problems.
                    default:
                        throw new Exception("Unexpected next step = " + _eNextStep.ToString());
                }
              
            }
            catch (Exception ex)
            {
                // Turns the timer back on after the message so the Finished step still runs on the
                // next tick to close connections and summarize.
                timer.Enabled = false;
                MessageBox.Show("Unhandled Exception in Go module: " + Environment.NewLine +
                                "Processing Step: " + sLastStep + Environment.NewLine +
                                ex.Message + Environment.NewLine + ex.StackTrace);
                
                _bProblemFound = true;
                _eNextStep = eeSteps.Finished;
                timer.Enabled = true;
            }

        }


        /// <summary>
        /// Always returns true. The wait cursor set here is put back to the default in the Finished
        /// step.
        /// </summary>
        private bool Start(out string sMsg)
        {

            string sLine1 = "Please be certain that all MS Excel or MS Word documents have been closed before proceeding.";
            MessageBox.Show(sLine1);

            Cursor = Cursors.WaitCursor;
            _iBytesDownloadedSoFar = 0;
            sMsg = "Starting";
            return true;
        }


        /// <summary>
        /// Writes and then deletes a probe file. Any exception, such as a missing folder or no
        /// write permission, gives false after showing its message.
        /// </summary>
        private bool CheckProgramFilesDirectory()
        {
            string sDir = SwUpdate.ParseDirectory(PROGRAM_FILES);

            // The file name is joined with no separator, so the probe lands inside the folder only
            // if ParseDirectory returns a path ending in a separator.
            string sFileName = sDir + "TestFile.txt";
            try
            {
                using (var tw = new StreamWriter(sFileName))
                {
                    tw.WriteLine("This is a test file.");
                    tw.Close();
                }

                File.Delete(sFileName);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                return false;
            }

            
            return true;
        }



        /// <summary>
        /// Appends only non-blank text, each time on a new line, so the first message after a clear
        /// is preceded by a blank line; it then scrolls to the end.
        /// </summary>
        private void AddStatus(int iProgress, string sStatus)
        {

            if (sStatus.Trim().Length > 0)
            {
                txtStatus.Text = txtStatus.Text + Environment.NewLine + sStatus;
            }

            //Scroll to to bottom of display
            txtStatus.SelectionStart = txtStatus.Text.Length;
            txtStatus.ScrollToCaret();

            // Values are clamped only at the top, because ProgressBar.Value throws outside its
            // default 0..100 range and no caller passes a negative.
            if (iProgress > 100) iProgress = 100;
            progBar.Value = iProgress;
        }


        /// <summary>
        /// Opens the connection type chosen by IsSqlServer with the shared connection string; any
        /// exception becomes false plus an error message for the caller's message box.
        /// </summary>
        private bool GetConn(out string sMsg)
        {

            try
            {
                string sConnect = _dbSetupForm_InfoFromN1Engine.ConnectStringCommon();
                if (_dbSetupForm_InfoFromN1Engine.IsSqlServer)
                {
                    _connSqlServer = new SqlConnection(sConnect);
                    _connSqlServer.Open();

                }
                else
                { 
                    _connMySQL = new MySqlConnection(sConnect);
                    _connMySQL.Open();
                }
                sMsg = "Database connection opened.";
                return true;
            }
            catch(Exception ex)
            {
                sMsg = "Could not open connection. The following error was reported: " + Environment.NewLine +
                        ex.Message;
                return false;
            }

        }

        /// <summary>
        /// Rebuilds the list and the totals from scratch on every run. The procedure must return
        /// two result sets: first a row with SwRev, then one row per file. sMsg collects one report
        /// line per file.
        /// </summary>
        private bool GetList(out string sMsg)
        {
            _lstUpdates = new List<SwUpdate>();
            _iTotalBytesToDownload = 0;

            DbDataReader dbr = null;

            DbCommand cmd = null;

            if (_dbSetupForm_InfoFromN1Engine.IsSqlServer)
            {
                cmd = GetSqlServerCommand();
            }
            else
            {
                cmd = GetMySqlCommand();
            }

          

            try
            {

                dbr = cmd.ExecuteReader();
            
                if (dbr.Read())
                {
                    // A SwRev column that is not a double makes this cast throw, which the catch
                    // turns into the access error message.
                    _dblSwRev  = (double)dbr["SwRev"];
                }
                else
                {
                    // Returning false here still runs the finally block, so the reader is closed.
                    sMsg = "No record was found corresponding to the name: " + _dbSetupForm_InfoFromN1Engine.Username;
                    sMsg = sMsg + "No update will take place.";
                    return false;
                }

                // Moves the reader to the second result set, which holds the file rows.
                dbr.NextResult();

                sMsg = "";
                String sDelim = "";
                _nFilesToBeUpdated = 0;
                _nFilesThatHaveBeenUpdated = 0;
                while (dbr.Read())
                {
                    // The updater's own executable is skipped entirely: it is neither listed nor
                    // reported.
                    string sFileName = (string)dbr["FileName"];

                 
                    //Special Case: the updater itself is not updated by this program
                    if (string.Compare(sFileName, "N1_Updater.exe", true) == 0)
                    {
                        //Skip this file
                    }
                    else
                    {
                        SwUpdate swUpdate = new SwUpdate(dbr);
                        // _bShowVersions chooses FileNamePrepended as the label, so the logo and
                        // List entry points report with that form.
                        string sFullName = (_bShowVersions ? swUpdate.FileNamePrepended : swUpdate.FileName);
                        string sErr = swUpdate.CheckNeedForUpdate();
                        // A non-empty result from CheckNeedForUpdate is reported as a missing
                        // folder, and that file is not listed.
                        if (sErr.Length > 0)
                        {
                            sMsg = sMsg + sDelim + sFullName + " directory not found.";
                        }
                        else
                        {
                            if (swUpdate.IsUpdateNeeded)
                            {
                                _lstUpdates.Add(swUpdate);
                                _iTotalBytesToDownload += swUpdate.FileSize;
                                sMsg = sMsg + sDelim + "* " + sFullName + " needs update";


                            }
                            else
                            {
                                sMsg = sMsg + sDelim + "  " + sFullName + " does not need update";

                            }
                        }

                        // Set after the first reported file, so each later line starts on a new
                        // line and the first has no leading break.
                        sDelim = Environment.NewLine;
                    }

                }

                
                return true;
            }
            catch (Exception ex)
            {
                sMsg =  "The following error occurred while attempting to access 'GetLatestSwRevs'." + Environment.NewLine +
                        "Please try this again in a few minutes and if the problem persists, it to Lorlanex Support:" + Environment.NewLine +
                        ex.Message;
                return false;
            }
            finally
            {
                // Runs on every path, including the early return and exceptions, so the reader is
                // closed before the connection is used again.
                if (dbr != null) dbr.Close();
            }
        }



        /// <summary>
        /// Builds the MySQL call to the stored procedure, with "_" names that must match the
        /// procedure's declared parameters. Only Status carries data, the value from Munge(); the
        /// others are sent empty or null.
        /// </summary>
        private DbCommand GetMySqlCommand()
        {

            string sProcName = "N1User_ExcelGet3";

            MySqlCommand cmd = null;
            MySqlParameter param = null;
            string sParamPrefix = "_";          //This should be set to "_" for MySql and to "@" for SQL Server
            
            cmd = new MySqlCommand(sProcName, _connMySQL);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Parameters.Clear();

            //Set up parameters
            param = cmd.Parameters.Add(sParamPrefix + "UserName", MySqlDbType.VarChar, 16);
            param.Direction = ParameterDirection.Input;
            param.Value = "";

            param = cmd.Parameters.Add(sParamPrefix + "Password", MySqlDbType.VarChar, 16);
            param.Direction = ParameterDirection.Input;
            param.Value = "";

            param = cmd.Parameters.Add(sParamPrefix + "Database", MySqlDbType.VarChar, 16);
            param.Direction = ParameterDirection.Input;
            param.Value = "";

            param = cmd.Parameters.Add(sParamPrefix + "Status", MySqlDbType.VarChar, 200);
            param.Direction = ParameterDirection.Input;
            param.Value = _dbSetupForm_InfoFromN1Engine.Munge();

            param = cmd.Parameters.Add(sParamPrefix + "RegistrationKey", MySqlDbType.VarChar, 16);
            param.Direction = ParameterDirection.Input;
            param.Value = null;

            param = cmd.Parameters.Add(sParamPrefix + "UserIsAdminTF", MySqlDbType.Bit);
            param.Direction = ParameterDirection.Input;
            param.Value = null;

            param = cmd.Parameters.Add(sParamPrefix + "UserExpirationDate", MySqlDbType.Date);
            param.Direction = ParameterDirection.Input;
            param.Value = null;

            param = cmd.Parameters.Add(sParamPrefix + "CurrentSoftwareRev", MySqlDbType.Double);
            param.Direction = ParameterDirection.Input;
            param.Value = null;


           

            return cmd;
        }

        /// <summary>
        /// Mirrors GetMySqlCommand for SQL Server, with "@" names and SqlDbType types, so GetList
        /// reads the same columns from either database.
        /// </summary>
        private DbCommand GetSqlServerCommand()
        {

            string sProcName = "N1User_ExcelGet3";

            SqlCommand cmd = null;
            SqlParameter param = null;
            string sParamPrefix = "@";          //This should be set to "_" for MySql and to "@" for SQL Server

            cmd = new SqlCommand(sProcName, _connSqlServer);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Parameters.Clear();

            //Set up parameters
            param = cmd.Parameters.Add(sParamPrefix + "UserName", SqlDbType.Text, 16);
            param.Direction = ParameterDirection.Input;
            param.Value = "";

            param = cmd.Parameters.Add(sParamPrefix + "Password", SqlDbType.Text, 16);
            param.Direction = ParameterDirection.Input;
            param.Value = "";

            param = cmd.Parameters.Add(sParamPrefix + "Database", SqlDbType.Text, 16);
            param.Direction = ParameterDirection.Input;
            param.Value = "";

            param = cmd.Parameters.Add(sParamPrefix + "Status", SqlDbType.Text, 200);
            param.Direction = ParameterDirection.Input;
            param.Value = _dbSetupForm_InfoFromN1Engine.Munge();

            param = cmd.Parameters.Add(sParamPrefix + "RegistrationKey", SqlDbType.Text, 16);
            param.Direction = ParameterDirection.Input;
            param.Value = null;

            param = cmd.Parameters.Add(sParamPrefix + "UserIsAdminTF", SqlDbType.Bit);
            param.Direction = ParameterDirection.Input;
            param.Value = null;

            param = cmd.Parameters.Add(sParamPrefix + "UserExpirationDate", SqlDbType.Date);
            param.Direction = ParameterDirection.Input;
            param.Value =  null;

            param = cmd.Parameters.Add(sParamPrefix + "CurrentSoftwareRev", SqlDbType.Float);
            param.Direction = ParameterDirection.Input;
            param.Value =  null;


           

            return cmd;
        }

        

        /// <summary>
        /// The three entry points differ only in their flags: Go (false, false), logo double-click
        /// (true, false) and List (true, true).
        /// </summary>
        private void btnGo_Click(object sender, EventArgs e)
        {
            bool bShowVersion = false;
            bool bListOnly = false;
            GoAction(bShowVersion, bListOnly);
        }


        private void picLogo_DoubleClick(object sender, EventArgs e)
        {
            bool bShowVersion = true;
            bool bListOnly = false;
            GoAction(bShowVersion, bListOnly);
        }


        private void btnGoLoadListOnly_Click(object sender, EventArgs e)
        {
            bool bShowVersion = true;
            bool bListOnly = true;
            GoAction(bShowVersion, bListOnly);
        }




        /// <summary>
        /// The version-label flag is stored before the busy check, so a rejected click still
        /// changes the labels of the run already going.
        /// </summary>
        private void GoAction(bool bShowVersion, bool bListOnly)
        {
            _bShowVersions = bShowVersion;

            try
            {
                if (_eNextStep != eeSteps.Finished)
                {
                    MessageBox.Show("There is already an Update in process. Please wait for this to continue before restarting it.");
                    return;
                }

                _bLoadListOnly = bListOnly;
                // Start happens on the first tick, one timer interval later, not right away.
                _eNextStep = eeSteps.Start;
                txtStatus.Text = "";
                timer.Enabled = true;

            }
            catch (Exception ex)
            {
                MessageBox.Show("Unhandled Exception in Go module: " + Environment.NewLine +
                                ex.Message + Environment.NewLine + ex.StackTrace);

            }
        }


        /// <summary>
        /// The timer is stopped while the question is open so no step runs during the prompt. No
        /// resumes the run; Yes marks it finished, closes any open connection and closes the form.
        /// </summary>
        private void btnDone_Click(object sender, EventArgs e)
        {
            if (_eNextStep != eeSteps.Finished)
            {
                timer.Enabled = false;
                DialogResult dlgResult;
                string msg = "An update is in process and not complete. Do you want to cancel the update?";
                dlgResult = MessageBox.Show(msg, "Cancel Easy Update", MessageBoxButtons.YesNo);
                if (dlgResult == DialogResult.Yes)
                {
                    _eNextStep = eeSteps.Finished;
                    if (_connMySQL != null)
                        _connMySQL.Close();
                    
                    if (_connSqlServer != null)
                        _connSqlServer.Close();
                    
                    Close();
                }
                else
                {
                    timer.Enabled = true;
                }
             
            }
            else
            {
                Close();
            }


        }

        /// <summary>
        /// Returns the "ProgramFiles(x86)" variable when the process is 64-bit (IntPtr.Size 8) or a
        /// 32-bit process on 64-bit Windows, where PROCESSOR_ARCHITEW6432 is set; otherwise it
        /// returns "ProgramFiles".
        /// </summary>
        static string ProgramFilesX86()
        {
            if (8 == IntPtr.Size
                || (!String.IsNullOrEmpty(Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432"))))
            {
                return Environment.GetEnvironmentVariable("ProgramFiles(x86)");
            }

            return Environment.GetEnvironmentVariable("ProgramFiles");
        }

       

        public F_N1Updater()
        {
            InitializeComponent();
            // Puts SW_VERSION in the title bar.
            Text = "DRARAVAN Updater Version " + SW_VERSION;
        }

        /// <summary>
        /// Fixed margins keep the status box and bar inside the form. Example: a form 600 wide and
        /// 600 high gives a status box 560 by 370, with a bar also 560 wide.
        /// </summary>
        private void F_N1Updater_Resize(object sender, EventArgs e)
        {
            txtStatus.Width = Width - 40;
            progBar.Width = txtStatus.Width;
            txtStatus.Height = Height - 230;

        }

        private void timer_Tick(object sender, EventArgs e)
        {
            // DoEvents lets queued paint messages run after each step, so the status text and bar
            // are redrawn before the next tick.
            DoNextStep();
            Application.DoEvents();
        }

        /// <summary>
        /// Prompts a second time only when username or password is empty. Still empty after that
        /// closes the form. The close is posted, so it happens once the form's message loop runs.
        /// </summary>
        private void F_N1Updater_Load(object sender, EventArgs e)
        {

            // Created before any dialog because SwUpdate.DefaultTemplatePath is static and is set
            // from it here, before GetList creates any SwUpdate.
            _dbSetupForm_InfoFromN1Engine = new C_DbSetup();

            SwUpdate.DefaultTemplatePath = _dbSetupForm_InfoFromN1Engine.DefaultTemplates;

            F_GetDatabaseAndUser frmDb = new F_GetDatabaseAndUser();
            frmDb.ShowForm(_dbSetupForm_InfoFromN1Engine, false);

            if (_dbSetupForm_InfoFromN1Engine.Username.Length == 0 || _dbSetupForm_InfoFromN1Engine.Password.Length == 0)
            {
                if (!frmDb.ShowForm(_dbSetupForm_InfoFromN1Engine, false))
                {
                    BeginInvoke(new MethodInvoker(Close));
                }
            }

            if (_dbSetupForm_InfoFromN1Engine.Username.Length == 0 || _dbSetupForm_InfoFromN1Engine.Password.Length == 0)
            {
                MessageBox.Show("Credentials were not entered, so the program is being closed. Please try again later.");
                BeginInvoke(new MethodInvoker(Close));
            }


            // Shows the connection name and username, but not the password.
            lblInfo.Text = "Connection = '" + _dbSetupForm_InfoFromN1Engine.ConnName + "' Username = '" + _dbSetupForm_InfoFromN1Engine.Username + "'"; 
        }

        /// <summary>
        /// Reopens the credentials dialog with the flag true, on the same C_DbSetup instance that
        /// GetConn and the command builders read in the next run.
        /// </summary>
        private void btnSetup_Click(object sender, EventArgs e)
        {
            F_GetDatabaseAndUser frmDb = new F_GetDatabaseAndUser();
            frmDb.ShowForm(_dbSetupForm_InfoFromN1Engine, true);
        }

    }
}
