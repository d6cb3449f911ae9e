/*
 * A UserControl docked to the top of its parent that shows a bold title label, a description label
 * and a right-aligned picture box, and paints an etched separator along its bottom edge. Title and
 * Description forward to the labels' Text and turn null into an empty string. Image forwards to
 * the picture box. The line is placed from the client size, so each resize invalidates the control
 * and the line is repainted at the new bottom.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Bribelio.WinForms
{
    /// <summary>Header band shown at the top of a wizard page: a bold title, a description under
    /// it, an image on the right and an etched line along the bottom.</summary>
    [Designer(typeof(WizardHeaderDesigner))]
    public class WizardHeader : UserControl
    {
        #region Private Variables

        private System.ComponentModel.Container components = null;
        private System.Windows.Forms.PictureBox m_image;
        private System.Windows.Forms.Label m_titleLabel;
        private System.Windows.Forms.Label m_descriptionLabel;

        #endregion

        /// <summary>Create a new instance of this object.</summary>
        public WizardHeader()
        {
            InitializeComponent();
        }

        #region Public Properties

        [Category("Appearance"), Description("The page's title text shown in bold."), DefaultValue(typeof(string), ""), Localizable(true), Browsable(true)]
        public string Title
        {
            get { return m_titleLabel.Text; }
            // Null becomes an empty string, so the getter never returns null and matches the
            // DefaultValue of "".
            set { m_titleLabel.Text = (value == null) ? string.Empty : value; }
        }

        [Category("Appearance"), Description("The text shown under the title."), DefaultValue(typeof(string), ""), Localizable(true), Browsable(true), Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string Description
        {
            get { return m_descriptionLabel.Text; }
            set { m_descriptionLabel.Text = (value == null) ? string.Empty : value; }
        }

        [Category("Appearance"), Description("The image shown on the header's right side. Set to Nothing to not show an image."), Localizable(true), Browsable(true)]
        public Image Image
        {
            get { return m_image.Image; }
            set { m_image.Image = value; }
        }

        #endregion

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            // Etched line along the bottom edge separates the header from the page.
            Rectangle line = new Rectangle(0, this.ClientSize.Height - 2, this.ClientSize.Width, 2);
            // The rectangle is two pixels high at the bottom. At the default 480x64 size it covers
            // rows 62 and 63.
            ControlPaint.DrawBorder3D(e.Graphics, line, Border3DStyle.Etched, Border3DSide.Top);
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            // Without a full invalidate, resizing repaints only newly exposed areas, and the line
            // drawn at the old height would stay visible.
            this.Invalidate();
        }

        /// <summary>Clean up any resources being used.</summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Controls docked last are laid out first. The image therefore takes the right edge, the
        /// title takes the top of what remains, and the description fills the rest.
        /// </summary>
        private void InitializeComponent()
        {
            this.m_image = new System.Windows.Forms.PictureBox();
            this.m_descriptionLabel = new System.Windows.Forms.Label();
            this.m_titleLabel = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.m_image)).BeginInit();
            this.SuspendLayout();
            // 
            // m_image
            // 
            this.m_image.BackColor = System.Drawing.Color.Transparent;
            this.m_image.Dock = System.Windows.Forms.DockStyle.Right;
            this.m_image.Location = new System.Drawing.Point(420, 0);
            this.m_image.Name = "m_image";
            this.m_image.Padding = new System.Windows.Forms.Padding(0, 0, 8, 0);
            this.m_image.Size = new System.Drawing.Size(60, 62);
            this.m_image.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.m_image.TabIndex = 0;
            this.m_image.TabStop = false;
            // 
            // m_descriptionLabel
            // 
            this.m_descriptionLabel.AutoEllipsis = true;
            this.m_descriptionLabel.BackColor = System.Drawing.Color.Transparent;
            this.m_descriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_descriptionLabel.Location = new System.Drawing.Point(0, 24);
            this.m_descriptionLabel.Name = "m_descriptionLabel";
            this.m_descriptionLabel.Padding = new System.Windows.Forms.Padding(24, 2, 3, 3);
            this.m_descriptionLabel.Size = new System.Drawing.Size(420, 38);
            this.m_descriptionLabel.TabIndex = 2;
            // 
            // m_titleLabel
            // 
            this.m_titleLabel.AutoEllipsis = true;
            this.m_titleLabel.BackColor = System.Drawing.Color.Transparent;
            this.m_titleLabel.Dock = System.Windows.Forms.DockStyle.Top;
            this.m_titleLabel.Font = new System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Bold);
            this.m_titleLabel.Location = new System.Drawing.Point(0, 0);
            this.m_titleLabel.Name = "m_titleLabel";
            this.m_titleLabel.Padding = new System.Windows.Forms.Padding(8, 6, 3, 0);
            this.m_titleLabel.Size = new System.Drawing.Size(420, 24);
            this.m_titleLabel.TabIndex = 1;
            // 
            // WizardHeader
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Controls.Add(this.m_descriptionLabel);
            this.Controls.Add(this.m_titleLabel);
            this.Controls.Add(this.m_image);
            this.Dock = System.Windows.Forms.DockStyle.Top;
            this.Name = "WizardHeader";
            this.Size = new System.Drawing.Size(480, 64);
            ((System.ComponentModel.ISupportInitialize)(this.m_image)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
