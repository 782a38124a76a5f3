/*
 * Gathers database connection settings for the current Windows user. It reads them first from the
 * program's settings subkey under HKEY_CURRENT_USER, and falls back to a colon-separated key file
 * in the temp folder when the registry holds no database name. The constructor does all the
 * loading, so the public fields are ready as soon as an instance exists. ConnectStringCommon turns
 * the shared-server fields into a SQL Server or MySQL-style connection string, filling in built-in
 * defaults. Munge interleaves the per-user fields into one string.
 */
using System;
using System.Windows.Forms;
using System.Text;
using System.IO;
using Microsoft.Win32;

namespace N1_Updater
{
    public class C_DbSetup
    {

        /// <summary>
        /// Built-in fallbacks used by ConnectStringCommon when the settings give no host or, on the
        /// non-SQL Server path, no user.
        /// </summary>
        private const string DEFAULT_HOST = "203.0.113.10";
        private const string DEFAULT_PORT = "3306";
        private const string DEFAULT_USER = "N1CommonExcel";
        private const string DEFAULT_PWD = "<db-password>";

        public string RegName = "";
        public string ConnName = "";
        public string Username = "";
        public string Password = "";

        public string CommonHost = "";
        public string CommonUser = "";
        public string CommonPwd = "";


        /// <summary>
        /// Set only by an exact, case-sensitive match of the text True; any other value, including
        /// a missing one, leaves it false.
        /// </summary>
        public bool IsSqlServer = false;

        public bool Is64Bit = false;

        public string DefaultTemplates = "";

        public C_DbSetup()
        {
            ModifyRegistry myRegistry = new ModifyRegistry();
            myRegistry.BaseRegistryKey = Registry.CurrentUser;
            myRegistry.SubKey = "SOFTWARE\\VB and VBA Program Settings\\Lorlanex\\Narrative Software";
            // Each Read result passes through EmptyIfNull so that the Length checks later in this
            // class never meet a null value.
            ConnName = EmptyIfNull(myRegistry.Read("Database"));
            Username = EmptyIfNull(myRegistry.Read("User"));
            Password = EmptyIfNull(myRegistry.Read("Password"));

            CommonHost = EmptyIfNull(myRegistry.Read("CommonServer"));
            CommonUser = EmptyIfNull(myRegistry.Read("CommonUser"));
            CommonPwd = EmptyIfNull(myRegistry.Read("CommonPwd"));

            RegName = EmptyIfNull(myRegistry.Read("Name"));
            DefaultTemplates = EmptyIfNull(myRegistry.Read("Lorlanex Templates"));

            IsSqlServer = ("True" == myRegistry.Read("MSSQLVersion"));

            Is64Bit = false;    // this is how the database interface handles it; not necessarily true. 


            // The temp file is read only when the registry gave no database name. Its lines then
            // overwrite whichever fields they name, even ones the registry did fill, and a later
            // line for the same key wins over an earlier one.
            if (ConnName.Length == 0)
            {
                // not found in registry, so we will look for temporary file.
                StreamReader objReader = null;
                try
                {
                    // Any failure here, such as a missing file or folder, is swallowed by the
                    // catch below, and the fields keep their registry values.
                    string sFile = Path.GetTempPath() + @"Lorlanex\DbSetup.dat";
                    objReader = new StreamReader(sFile);

                    while (!(objReader.EndOfStream))
                    {
                        string sLine = objReader.ReadLine();
                        if (sLine.Length > 0)
                        {
                            // Splitting into at most two parts keeps colons inside the value, so
                            // Password:a:b yields the password a:b. A line with no colon leaves f
                            // with one element. If its text matches a case below, reading f[1]
                            // throws, the catch closes the reader, and the remaining lines are not
                            // read.
                            string[] f = sLine.Split(new char[] { ':' }, 2);
                            // Keys are matched case-sensitively and unknown keys are ignored; the
                            // file uses RegistrationName where the registry uses Name.
                            switch (f[0])
                            {
                                case "Database":
                                    ConnName = f[1];
                                    break;

                                case "User":
                                    Username = f[1];
                                    break;

                                case "Password":
                                    Password = f[1];
                                    break;

                                case "CommonServer":
                                    CommonHost = f[1];
                                    break;
                                case "CommonUser":
                                    CommonUser = f[1];
                                    break;
                                case "CommonPwd":
                                    CommonPwd = f[1];
                                    break;

                                case "Lorlanex Templates":
                                    DefaultTemplates = f[1];
                                    break;

                                case "RegistrationName":
                                    RegName = f[1];
                                    break;

                                case "MSSQLVersion":
                                    IsSqlServer = ("True" == f[1]);
                                    break;
                            }

                        }
                    }

                    objReader.Close();
                }
                catch
                {
                    if (objReader != null) objReader.Close();
                }

            }
        }



        /// <summary>
        /// Maps null to an empty string and passes any other value through unchanged.
        /// </summary>
        private string EmptyIfNull(string sInput)
        {
            if (sInput == null) { return ""; }
            else { return sInput; }
        }




        /// <summary>
        /// Builds the connection string for the shared database. It writes its defaults back into
        /// CommonHost, CommonUser and CommonPwd, so later calls and other readers of those fields
        /// see the defaulted values.
        /// </summary>
        public string ConnectStringCommon()
        {
            if (CommonHost.Length == 0) CommonHost = DEFAULT_HOST;
            // Anything from the first comma on is dropped, so host,1433 becomes host. A comma at
            // position 0 gives IndexOf 0 and is left in place.
            int nPort = CommonHost.IndexOf(",");
            if (nPort > 0)
            {
                CommonHost = CommonHost.Substring(0, nPort);
            }

            string sVersion = "3.51";
            if (this.Is64Bit) sVersion = "5.1";

            if (IsSqlServer)
            {
                // An empty user name selects Windows integrated authentication instead of a user
                // id and password.
                bool bIntegrated = (CommonUser.Length == 0);
                if (bIntegrated)
                {
                    return "Server=" + CommonHost + ";Database=N1CommonDb;Integrated Security=SSPI;";
                }
                else
                {
                    return "Server=" + CommonHost + ";Database=N1CommonDB;User Id=" + CommonUser + ";Password=" + CommonPwd + ";";
                }
            }
            else
            {
                // Unlike the SQL Server path, a blank user here is replaced by the built-in
                // account and its password.
                if (CommonUser.Length == 0)
                {
                    CommonUser = DEFAULT_USER;
                    CommonPwd = DEFAULT_PWD;
                }
                string sServer = (CommonHost.Length == 0) ? DEFAULT_HOST : CommonHost;

                return "Server=" + sServer + ";Uid=" + CommonUser + ";Pwd=" + CommonPwd + ";database=N1CommonDB; check parameters=false; Allow Zero Datetime=true;";
            }
        }


        /// <summary>
        /// Interleaves the registration name, user name, password and database name one character
        /// at a time, padding the shorter ones with spaces, so the result is four times the longest
        /// length. For example, RegName AB, Username x, an empty Password and ConnName db1 give a
        /// length of 3 and the result 'Ax dB  b   1'. An empty registration name is first replaced
        /// by fixed text, which then counts toward the length.
        /// </summary>
        public string Munge()
        {
            string sRegistration = this.RegName;
            string sUsername = this.Username;
            string sPassword = this.Password;
            string sConstring = this.ConnName;

            if (sRegistration.Length == 0)
                sRegistration = "Ignored Anyway";

            int nLength = sRegistration.Length;
            if (nLength < sUsername.Length) nLength = sUsername.Length;
            if (nLength < sPassword.Length) nLength = sPassword.Length;
            if (nLength < sConstring.Length) nLength = sConstring.Length;

            // Appending nLength blanks to each string keeps every Substring(j, 1) below in range
            // for j up to nLength - 1.
            string sBlanks = new String(' ', nLength);
            sRegistration += sBlanks;
            sUsername += sBlanks;
            sPassword += sBlanks;
            sConstring += sBlanks;


            StringBuilder sbScratch = new StringBuilder(4 * nLength);

            for (int j = 0; j < nLength; j++)
            {
                sbScratch.Append(sRegistration.Substring(j, 1));
                sbScratch.Append(sUsername.Substring(j, 1));
                sbScratch.Append(sPassword.Substring(j, 1));
                sbScratch.Append(sConstring.Substring(j, 1));
            }
            return sbScratch.ToString();

        }



    }

}
