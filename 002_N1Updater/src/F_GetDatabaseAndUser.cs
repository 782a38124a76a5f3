using System;
using System.Windows.Forms;

namespace N1_Updater
{
    public partial class F_GetDatabaseAndUser : Form
    {

        private bool _bOkClicked = false;


        public F_GetDatabaseAndUser()
        {
            InitializeComponent();
        }


        /// <summary>
        /// With bShowAlways false, returns true at once when user name and password are already
        /// set. Otherwise asks; OK writes the entries back into dbSetup (not into the registry)
        /// and returns true, Cancel changes nothing and returns false.
        /// </summary>
        public bool ShowForm(C_DbSetup dbSetup, bool bShowAlways)
        {
            if (!bShowAlways && dbSetup.Username.Length > 0 && dbSetup.Password.Length > 0)
            {
                return true;
            }

            txtDatabase.Text = dbSetup.ConnName;
            txtUsername.Text = dbSetup.Username;
            txtPassword.Text = dbSetup.Password;

            _bOkClicked = false;

            ShowDialog();

            if (!_bOkClicked) { return false; }

            dbSetup.ConnName = txtDatabase.Text;
            dbSetup.Username = txtUsername.Text;
            dbSetup.Password = txtPassword.Text;
            return true;
        }


        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }


        private void btnOK_Click(object sender, EventArgs e)
        {
            _bOkClicked = true;
            this.Close();
        }

    }

}
