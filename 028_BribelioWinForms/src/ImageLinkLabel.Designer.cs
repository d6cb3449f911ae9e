namespace Bribelio.WinForms {
    partial class ImageLinkLabel {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.m_imagePictureBox = new System.Windows.Forms.PictureBox();
            this.m_linkLabel = new System.Windows.Forms.LinkLabel();
            ((System.ComponentModel.ISupportInitialize)(this.m_imagePictureBox)).BeginInit();
            this.SuspendLayout();
            // 
            // m_imagePictureBox
            // 
            this.m_imagePictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.m_imagePictureBox.Cursor = System.Windows.Forms.Cursors.Hand;
            this.m_imagePictureBox.Dock = System.Windows.Forms.DockStyle.Left;
            this.m_imagePictureBox.Location = new System.Drawing.Point(0, 0);
            this.m_imagePictureBox.Name = "m_imagePictureBox";
            this.m_imagePictureBox.Size = new System.Drawing.Size(32, 16);
            this.m_imagePictureBox.TabIndex = 0;
            this.m_imagePictureBox.TabStop = false;
            this.m_imagePictureBox.Visible = false;
            this.m_imagePictureBox.Click += new System.EventHandler(this.m_imagePictureBox_Click);
            this.m_imagePictureBox.Paint += new System.Windows.Forms.PaintEventHandler(this.m_imagePictureBox_Paint);
            this.m_imagePictureBox.MouseEnter += new System.EventHandler(this.m_imagePictureBox_MouseEnter);
            this.m_imagePictureBox.MouseLeave += new System.EventHandler(this.m_imagePictureBox_MouseLeave);
            // 
            // m_linkLabel
            // 
            this.m_linkLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_linkLabel.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline;
            this.m_linkLabel.Location = new System.Drawing.Point(32, 0);
            this.m_linkLabel.Name = "m_linkLabel";
            this.m_linkLabel.Size = new System.Drawing.Size(88, 16);
            this.m_linkLabel.TabIndex = 1;
            this.m_linkLabel.TabStop = true;
            this.m_linkLabel.Text = "linkLabel1";
            this.m_linkLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.m_linkLabel.Click += new System.EventHandler(this.m_linkLabel_Click);
            this.m_linkLabel.MouseEnter += new System.EventHandler(this.m_linkLabel_MouseEnter);
            this.m_linkLabel.MouseLeave += new System.EventHandler(this.m_linkLabel_MouseLeave);
            // 
            // ImageLinkLabel
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.Controls.Add(this.m_linkLabel);
            this.Controls.Add(this.m_imagePictureBox);
            this.Cursor = System.Windows.Forms.Cursors.Hand;
            this.Name = "ImageLinkLabel";
            this.Size = new System.Drawing.Size(120, 16);
            this.Click += new System.EventHandler(this.ImageLinkLabel_Click);
            this.RightToLeftChanged += new System.EventHandler(this.ImageLinkLabel_RightToLeftChanged);
            ((System.ComponentModel.ISupportInitialize)(this.m_imagePictureBox)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.PictureBox m_imagePictureBox;
        private System.Windows.Forms.LinkLabel m_linkLabel;
    }
}
