using System;
using System.Drawing;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;

namespace nsoftware.core {

    // Design-time dialog that picks a certificate from the current user's personal store.
    internal class ibp41f3 : Form {
        private ListBox certificateList;
        private Button okButton;
        private Button cancelButton;
        private ibp41km certificate;
        private X509Certificate2Collection certificates = new X509Certificate2Collection();

        public ibp41f3() {
            InitializeComponent();
            X509Store store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
            store.Open(OpenFlags.ReadOnly);
            certificates.AddRange(store.Certificates);
            store.Close();
            foreach (X509Certificate2 item in certificates)
                certificateList.Items.Add(item.Subject);
        }

        private void InitializeComponent() {
            certificateList = new ListBox();
            okButton = new Button();
            cancelButton = new Button();
            this.SuspendLayout();
            certificateList.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            certificateList.Location = new Point(12, 12);
            certificateList.Size = new Size(518, 286);
            certificateList.TabIndex = 0;
            okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            okButton.DialogResult = DialogResult.OK;
            okButton.Location = new Point(374, 304);
            okButton.Size = new Size(75, 23);
            okButton.TabIndex = 1;
            okButton.Text = "Ok";
            cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            cancelButton.DialogResult = DialogResult.Cancel;
            cancelButton.Location = new Point(455, 304);
            cancelButton.Size = new Size(75, 23);
            cancelButton.TabIndex = 2;
            cancelButton.Text = "Cancel";
            AcceptButton = okButton;
            CancelButton = cancelButton;
            ClientSize = new Size(542, 339);
            this.Controls.Add(cancelButton);
            this.Controls.Add(okButton);
            this.Controls.Add(certificateList);
            this.Text = "Select Certificate";
            this.ResumeLayout(false);
        }

        // The selected certificate (user store "MY"), or the one the dialog was opened with.
        public ibp41km c() {
            int index = certificateList.SelectedIndex;
            if (index >= 0)
                certificate = new ibp41km(0, "MY", "", certificates[index].RawData);
            return certificate;
        }

        public void d(ibp41km value) {
            certificate = value;
        }
    }
}
