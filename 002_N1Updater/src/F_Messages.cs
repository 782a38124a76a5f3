/*
 * Shows a modal dialog whose title, text and buttons depend on which problem is being reported,
 * and tells the caller which button ended it. ShowForm fills the controls for the chosen message,
 * clears the OK flag and blocks in ShowDialog. Afterwards it reads the flag, which only the OK
 * button's handler sets.
 */
using System;
using System.Windows.Forms;

namespace N1_Updater
{
    public partial class F_Messages : Form
    {

        /// <summary>
        /// Set only by btnOK_Click; ShowForm resets it before each display so that a previous click
        /// on the same instance cannot carry over.
        /// </summary>
        private bool _bOkClicked = false;


        public F_Messages()
        {
            InitializeComponent();
        }


        /// <summary>
        /// Returns OK only when the OK button closed the form; the other button, the title-bar
        /// close box and any other way of closing all yield Cancel. An eeMessage value without a
        /// case here throws before anything is shown.
        /// </summary>
        public DialogResult ShowForm(eeMessage eMessage)
        {
            string sCrLf = Environment.NewLine;

            switch (eMessage)
            {
                case eeMessage.OfficeBusy:
                    this.Text = "Is Office Busy?";
                    lblTitle.Text = "Is Office Busy?";
                    lblMessage.Text =
                        "Updater is unable to update the Lorlanex features that work with MS Office." + sCrLf + sCrLf +
                        "Are you sure that no MS Word or MS Excel documents are currently open? " + sCrLf + sCrLf +
                        "If MS Word or MS Excel is running at all - even showing only non-Lorlanex documents or " +
                        "showing no documents at all, the system cannot perform the update. Please close all MS Office " +
                        "documents and try again." + sCrLf + sCrLf +
                        "If this does not work, please shut down and restart your computer. Then do the update immediately after the restart.";
                    btnOK.Text = "Try Again";
                    btnCancel.Text = "Skip this file for now";

                    btnOK.Visible = true;
                    btnCancel.Visible = true;

                    btnOK.Focus();
                    break;


                case eeMessage.PermissionProblem:
                    this.Text = "Permission Problem?";
                    lblTitle.Text = "Permission?";
                    lblMessage.Text =
                        "It appears that permissions on your computer are not set up to allow updating." + sCrLf + sCrLf +
                        "Don't worry. This is easy to fix. As soon as you click 'OK' below, we are going to pop up a web page " +
                        "that tells you how to do fix this. " + sCrLf + sCrLf +
                        "Once you have followed the instructions on that web page, please restart your update by clicking the " +
                        "'Go' button again. ";
                    btnOK.Text = "OK";
                    btnCancel.Text = "";

                    btnOK.Visible = true;
                    // This message offers a single choice, so the second button is hidden and the
                    // dialog can end only through OK or the close box.
                    btnCancel.Visible = false;

                    btnOK.Focus();
                    break;


                default:
                    throw new Exception("Unexpected eMessage = " + eMessage);
            }


            _bOkClicked = false;

            ShowDialog();

            if (_bOkClicked) { return DialogResult.OK; }
            else { return DialogResult.Cancel;  }

        }


        /// <summary>
        /// Closes without setting the flag, which ShowForm reports as Cancel.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }


        private void btnOK_Click(object sender, EventArgs e)
        {
            _bOkClicked = true;
            this.Close();
        }

        public enum eeMessage
        {
            OfficeBusy,
            PermissionProblem
        }



    }

}
