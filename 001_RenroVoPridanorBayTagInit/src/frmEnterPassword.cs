/*
 * Modal password prompt: Enter or OK stores the typed text and closes with OK, while Esc or Cancel
 * closes with Cancel, so callers check the dialog result before reading Password.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace RenroVo.Pridanor.BayTagInit
{
    public class frmEnterPassword : Form
    {
        private string _password;

        private System.ComponentModel.IContainer components;
        internal Label lblSeparator;
        internal Label lblPassword;
        internal TextBox txtPassword;
        internal Button btnOk;
        internal Button btnCancel;

        public frmEnterPassword()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Stays null unless OK was pressed, since only btnOk_Click assigns it.
        /// </summary>
        public string Password
        {
            get => _password;
            private set => _password = value;
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            Password = txtPassword.Text;
            DialogResult = DialogResult.OK;
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// ControlBox is off, so the title bar has no close button and the two buttons and their
        /// keys are the only way out.
        /// </summary>
        private void InitializeComponent()
        {
            lblSeparator = new Label();
            lblPassword = new Label();
            txtPassword = new TextBox();
            btnOk = new Button();
            btnCancel = new Button();
            SuspendLayout();
            // 
            // lblSeparator
            // 
            lblSeparator.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            lblSeparator.BorderStyle = BorderStyle.Fixed3D;
            lblSeparator.Location = new Point(12, 79);
            lblSeparator.Name = "lblSeparator";
            lblSeparator.Size = new Size(385, 2);
            lblSeparator.TabIndex = 9;
            // 
            // lblPassword
            // 
            lblPassword.AutoSize = true;
            lblPassword.Font = new Font(DefaultFont.FontFamily, 14.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            lblPassword.Location = new Point(12, 20);
            lblPassword.Name = "lblPassword";
            lblPassword.Size = new Size(97, 24);
            lblPassword.TabIndex = 5;
            lblPassword.Text = "Password:";
            // 
            // txtPassword
            // 
            txtPassword.Font = new Font(DefaultFont.FontFamily, 14.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            txtPassword.Location = new Point(115, 18);
            txtPassword.Name = "txtPassword";
            txtPassword.PasswordChar = '●';
            txtPassword.Size = new Size(260, 29);
            txtPassword.TabIndex = 6;
            // 
            // btnOk
            // 
            btnOk.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnOk.Font = new Font(DefaultFont.FontFamily, 14.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            btnOk.Location = new Point(167, 93);
            btnOk.Name = "btnOk";
            btnOk.Size = new Size(104, 44);
            btnOk.TabIndex = 7;
            btnOk.Text = "OK";
            btnOk.UseVisualStyleBackColor = true;
            btnOk.Click += new EventHandler(btnOk_Click);
            // 
            // btnCancel
            // 
            btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.Font = new Font(DefaultFont.FontFamily, 14.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            btnCancel.Location = new Point(293, 93);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new Size(104, 44);
            btnCancel.TabIndex = 8;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            btnCancel.Click += new EventHandler(btnCancel_Click);
            // 
            // frmEnterPassword
            // 
            AcceptButton = btnOk;
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = btnCancel;
            ClientSize = new Size(409, 155);
            ControlBox = false;
            Controls.Add(lblSeparator);
            Controls.Add(lblPassword);
            Controls.Add(txtPassword);
            Controls.Add(btnOk);
            Controls.Add(btnCancel);
            Name = "frmEnterPassword";
            StartPosition = FormStartPosition.CenterParent;
            Text = "Enter Password";
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
