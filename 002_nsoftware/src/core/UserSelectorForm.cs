/*
 * Fixed-size dialog that asks for a user name and a password masked with '*'. Enter acts as OK and
 * Escape as Cancel, and the caller reads UserName and Password once it closes.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace nsoftware.core {

    internal class UserSelectorForm : Form {
        private Label usernameLabel;
        private TextBox usernameTextBox;
        private TextBox passwordTextBox;
        private Button okButton;
        private Button cancelButton;
        private Label passwordLabel;

        public String UserName {
            get { return usernameTextBox.Text; }
        }

        public String Password {
            get { return passwordTextBox.Text; }
        }

        public UserSelectorForm() {
            InitializeComponent();
        }


        private void InitializeComponent() {
            usernameLabel = new Label();
            passwordLabel = new Label();
            usernameTextBox = new TextBox();
            passwordTextBox = new TextBox();
            okButton = new Button();
            cancelButton = new Button();
            this.SuspendLayout();
            //
            // lblUsername
            //
            usernameLabel.AutoSize = true;
            usernameLabel.Location = new Point(12, 15);
            usernameLabel.Name = "lblUsername";
            usernameLabel.Size = new Size(58, 13);
            usernameLabel.TabIndex = 0;
            usernameLabel.Text = "Username:";
            //
            // lblPassword
            //
            passwordLabel.AutoSize = true;
            passwordLabel.Location = new Point(12, 41);
            passwordLabel.Name = "lblPassword";
            passwordLabel.Size = new Size(56, 13);
            passwordLabel.TabIndex = 1;
            passwordLabel.Text = "Password:";
            //
            // tbUsername
            //
            usernameTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            usernameTextBox.Location = new Point(76, 12);
            usernameTextBox.Name = "tbUsername";
            usernameTextBox.Size = new Size(226, 20);
            usernameTextBox.TabIndex = 0;
            //
            // tbPassword
            //
            passwordTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            passwordTextBox.Location = new Point(76, 38);
            passwordTextBox.Name = "tbPassword";
            passwordTextBox.PasswordChar = '*';
            passwordTextBox.Size = new Size(226, 20);
            passwordTextBox.TabIndex = 1;
            //
            // bOK
            //
            okButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            okButton.DialogResult = DialogResult.OK;
            okButton.Location = new Point(146, 64);
            okButton.Name = "bOK";
            okButton.Size = new Size(75, 23);
            okButton.TabIndex = 3;
            okButton.Text = "OK";
            //
            // bCancel
            //
            cancelButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            cancelButton.DialogResult = DialogResult.Cancel;
            cancelButton.Location = new Point(227, 64);
            cancelButton.Name = "bCancel";
            cancelButton.Size = new Size(75, 23);
            cancelButton.TabIndex = 4;
            cancelButton.Text = "Cancel";
            //
            // UserSelectorForm
            //
            AcceptButton = okButton;
            CancelButton = cancelButton;
            ClientSize = new Size(314, 99);
            this.Controls.Add(cancelButton);
            this.Controls.Add(okButton);
            this.Controls.Add(passwordTextBox);
            this.Controls.Add(usernameTextBox);
            this.Controls.Add(passwordLabel);
            this.Controls.Add(usernameLabel);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Name = "UserSelectorForm";
            StartPosition = FormStartPosition.CenterParent;
            this.Text = "Enter a Username and Password";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
