namespace CheckConnectivity
{
    partial class MainWindow
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        
        
        private System.Windows.Forms.TextBox UrlText;
        private System.Windows.Forms.TextBox UserText;
        private System.Windows.Forms.Label PasswordLabel;
        private System.Windows.Forms.TextBox PasswordText;
        private System.Windows.Forms.Button TestButton;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
			System.Windows.Forms.Label UrlLabel;
			System.Windows.Forms.Label UserLabel;
			this.UrlText = new System.Windows.Forms.TextBox();
			this.UserText = new System.Windows.Forms.TextBox();
			this.PasswordLabel = new System.Windows.Forms.Label();
			this.PasswordText = new System.Windows.Forms.TextBox();
			this.TestButton = new System.Windows.Forms.Button();
			UrlLabel = new System.Windows.Forms.Label();
			UserLabel = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// UrlLabel
			// 
			UrlLabel.AutoSize = true;
			UrlLabel.Location = new System.Drawing.Point(12, 15);
			UrlLabel.Name = "UrlLabel";
			UrlLabel.Size = new System.Drawing.Size(32, 13);
			UrlLabel.TabIndex = 0;
			UrlLabel.Text = "&URL:";
			// 
			// UserLabel
			// 
			UserLabel.AutoSize = true;
			UserLabel.Location = new System.Drawing.Point(12, 41);
			UserLabel.Name = "UserLabel";
			UserLabel.Size = new System.Drawing.Size(32, 13);
			UserLabel.TabIndex = 2;
			UserLabel.Text = "&User:";
			// 
			// UrlText
			// 
			this.UrlText.Location = new System.Drawing.Point(98, 12);
			this.UrlText.Name = "UrlText";
			this.UrlText.Size = new System.Drawing.Size(244, 20);
			this.UrlText.TabIndex = 1;
			this.UrlText.Text = "http://tmserver.example/TEAMserver/";
			// 
			// UserText
			// 
			this.UserText.Location = new System.Drawing.Point(98, 38);
			this.UserText.Name = "UserText";
			this.UserText.Size = new System.Drawing.Size(244, 20);
			this.UserText.TabIndex = 3;
			this.UserText.Text = "Admin";
			// 
			// PasswordLabel
			// 
			this.PasswordLabel.AutoSize = true;
			this.PasswordLabel.Location = new System.Drawing.Point(12, 69);
			this.PasswordLabel.Name = "PasswordLabel";
			this.PasswordLabel.Size = new System.Drawing.Size(56, 13);
			this.PasswordLabel.TabIndex = 4;
			this.PasswordLabel.Text = "&Password:";
			// 
			// PasswordText
			// 
			this.PasswordText.Location = new System.Drawing.Point(98, 66);
			this.PasswordText.Name = "PasswordText";
			this.PasswordText.Size = new System.Drawing.Size(244, 20);
			this.PasswordText.TabIndex = 5;
			this.PasswordText.Text = "admin";
			this.PasswordText.UseSystemPasswordChar = true;
			// 
			// TestButton
			// 
			this.TestButton.Location = new System.Drawing.Point(267, 92);
			this.TestButton.Name = "TestButton";
			this.TestButton.Size = new System.Drawing.Size(75, 23);
			this.TestButton.TabIndex = 6;
			this.TestButton.Text = "&Test";
			this.TestButton.UseVisualStyleBackColor = true;
			this.TestButton.Click += new System.EventHandler(this.TestButton_Click);
			// 
			// MainWindow
			// 
			this.AcceptButton = this.TestButton;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(354, 127);
			this.Controls.Add(this.TestButton);
			this.Controls.Add(this.PasswordText);
			this.Controls.Add(this.PasswordLabel);
			this.Controls.Add(this.UserText);
			this.Controls.Add(UserLabel);
			this.Controls.Add(this.UrlText);
			this.Controls.Add(UrlLabel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.Name = "MainWindow";
			this.Text = "Test TEAMserver connectivity";
			this.Load += new System.EventHandler(this.MainWindow_Load);
			this.ResumeLayout(false);
			this.PerformLayout();

        }

        #endregion
    }
}
