/*
 * Dialog with a resizable multiline text box and OK and Cancel buttons that set the matching
 * DialogResult; Value reads and writes the box's text.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace nsoftware.core {

    public class MultilineEditorForm : Form {

        private Button okButton;
        private Button cancelButton;
        private TextBox textBox;

        public MultilineEditorForm(String text) {
            InitializeComponent();
            Value = text;
        }


        private void InitializeComponent() {
            textBox = new TextBox();
            okButton = new Button();
            cancelButton = new Button();
            this.SuspendLayout();
            //
            // textBox1
            //
            textBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            textBox.Location = new Point(12, 12);
            textBox.Multiline = true;
            textBox.Name = "textBox1";
            textBox.ScrollBars = ScrollBars.Both;
            textBox.Size = new Size(518, 286);
            textBox.TabIndex = 0;
            //
            // bOk
            //
            okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            okButton.DialogResult = DialogResult.OK;
            okButton.Location = new Point(374, 304);
            okButton.Name = "bOk";
            okButton.Size = new Size(75, 23);
            okButton.TabIndex = 1;
            okButton.Text = "Ok";
            //
            // bCancel
            //
            cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            cancelButton.DialogResult = DialogResult.Cancel;
            cancelButton.Location = new Point(455, 304);
            cancelButton.Name = "bCancel";
            cancelButton.Size = new Size(75, 23);
            cancelButton.TabIndex = 2;
            cancelButton.Text = "Cancel";
            //
            // MultilineEditorForm
            //
            ClientSize = new Size(542, 339);
            this.Controls.Add(cancelButton);
            this.Controls.Add(okButton);
            this.Controls.Add(textBox);
            this.Name = "MultilineEditorForm";
            this.Text = "Enter Data";
            this.ResumeLayout(false);
            this.PerformLayout();
        }


        public String Value {
            get { return textBox.Text; }
            set { textBox.Text = value; }
        }
    }
}
