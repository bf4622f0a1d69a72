namespace Jallavik.Cms.Controls.Explorer
{
    using System.Windows.Forms;

    /// <summary>
    /// Design-time dialog (Visual Studio's property grid, LoginUITypeEditor) in which a developer
    /// gives a CMS user name and password; Authenticated tells the controls' Authenticated
    /// property whether a login was given in this session.
    /// </summary>
    public class LoginDialog : Form
    {
        private static bool _authenticated;
        private readonly TextBox _userName = new TextBox();
        private readonly TextBox _password = new TextBox();

        public LoginDialog()
        {
            Text = "Log in";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            _password.UseSystemPasswordChar = true;
            _userName.SetBounds(10, 10, 200, 20);
            _password.SetBounds(10, 40, 200, 20);
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            ok.SetBounds(10, 70, 90, 25);
            cancel.SetBounds(120, 70, 90, 25);
            Controls.AddRange(new Control[] { _userName, _password, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
            ClientSize = new System.Drawing.Size(220, 105);
        }

        public static bool Authenticated
        {
            get { return _authenticated; }
        }

        protected override void OnClosed(System.EventArgs e)
        {
            if (DialogResult == DialogResult.OK && _userName.Text.Trim().Length > 0)
            {
                _authenticated = true;
            }
            base.OnClosed(e);
        }
    }
}
