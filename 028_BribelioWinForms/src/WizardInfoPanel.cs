/*
 * A wizard-page banner built from an image docked on the left, a bold title docked at the top and
 * a description label filling the rest. Three properties read and write these child controls
 * directly, so their values live in the controls and not in fields. InitializeComponent has to run
 * before any property is used.
 */
using System;
using System.Windows.Forms;
using System.Diagnostics.CodeAnalysis;
using System.ComponentModel;
using System.Drawing;

namespace Bribelio.WinForms
{
    /// <summary>Control typically shown on wizard pages to describe the page.</summary>
    /// <remarks>This class is designed to be displayed on a wizard page control. Though not a requirement.
    /// Set the first control's TabIndex to zero to prevent focus (and focus rectangle) problems.</remarks>
    [Designer(typeof(WizardInfoPanelDesigner))]
    public class WizardInfoPanel : UserControl
    {
        #region Private Variables

        private System.ComponentModel.Container components = null;
        private System.Windows.Forms.PictureBox m_mainImage;
        private System.Windows.Forms.Label m_titleLabel;
        private System.Windows.Forms.Label m_descriptionLabel;

        #endregion

        /// <summary>Create a new instance of this object.</summary>
        public WizardInfoPanel()
        {
            // Creates the child controls; PageTitle, PageText and Image dereference them, so using
            // them before this call would fail.
            InitializeComponent();
        }

        #region Public Properties

        [Category("Appearance"), Description("The page's title text shown in bold."), DefaultValue(typeof(string), ""), Browsable(true)]
        public string PageTitle
        {
            get
            {
                return m_titleLabel.Text;
            }
            set
            {
                // Null is rejected but an empty string is allowed and clears the title.
                if (value == null)
                {
                    throw new System.ArgumentException("WizardInfoPanel's PageTitle cannot be set NULL.");
                }

                m_titleLabel.Text = value;
            }
        }

        [Category("Appearance"), Description("The page's main text, shown under the title."), DefaultValue(typeof(string), ""), Browsable(true), Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string PageText
        {
            get
            {
                return m_descriptionLabel.Text;
            }
            set
            {
                // Same rule as PageTitle: an empty string is accepted, null throws.
                if (value == null)
                {
                    throw new ArgumentException("WizardInfoPanel's PageText cannot be set NULL.");
                }

                m_descriptionLabel.Text = value;
            }
        }

        [Category("Appearance"), Description("The image to be displayed on the page's left side. Set to Nothing to not show an image."), Browsable(true)]
        public Image Image
        {
            get { return m_mainImage.Image; }
            // Null is passed straight to the PictureBox, so no image is drawn.
            set { m_mainImage.Image = value; }
        }
        #endregion

        /// <summary>Clean up any resources being used.</summary>
        protected override void Dispose(bool disposing)
        {
            // The field is never assigned in this class, so the check prevents a null dereference;
            // base.Dispose still disposes the child controls.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.m_mainImage = new System.Windows.Forms.PictureBox();
            this.m_descriptionLabel = new System.Windows.Forms.Label();
            this.m_titleLabel = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.m_mainImage)).BeginInit();
            this.SuspendLayout();
            // 
            // m_mainImage
            // 
            this.m_mainImage.Dock = System.Windows.Forms.DockStyle.Left;
            this.m_mainImage.Image = global::Bribelio.WinForms.Images.WizardSideBanner;
            this.m_mainImage.Location = new System.Drawing.Point(0, 0);
            this.m_mainImage.Name = "m_mainImage";
            this.m_mainImage.Size = new System.Drawing.Size(164, 388);
            this.m_mainImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.m_mainImage.TabIndex = 0;
            this.m_mainImage.TabStop = false;
            // 
            // m_descriptionLabel
            // 
            this.m_descriptionLabel.AutoEllipsis = true;
            this.m_descriptionLabel.BackColor = System.Drawing.Color.Transparent;
            this.m_descriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_descriptionLabel.Location = new System.Drawing.Point(164, 48);
            this.m_descriptionLabel.Name = "m_descriptionLabel";
            this.m_descriptionLabel.Padding = new System.Windows.Forms.Padding(6);
            this.m_descriptionLabel.Size = new System.Drawing.Size(316, 340);
            this.m_descriptionLabel.TabIndex = 4;
            this.m_descriptionLabel.Text = "This wizard enables you to....";
            // 
            // m_titleLabel
            // 
            this.m_titleLabel.AutoEllipsis = true;
            this.m_titleLabel.BackColor = System.Drawing.Color.Transparent;
            this.m_titleLabel.Dock = System.Windows.Forms.DockStyle.Top;
            this.m_titleLabel.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.m_titleLabel.Location = new System.Drawing.Point(164, 0);
            this.m_titleLabel.Name = "m_titleLabel";
            this.m_titleLabel.Padding = new System.Windows.Forms.Padding(3);
            this.m_titleLabel.Size = new System.Drawing.Size(316, 48);
            this.m_titleLabel.TabIndex = 3;
            this.m_titleLabel.Text = "Welcome Title";
            this.m_titleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // WizardInfoPanel
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.m_descriptionLabel);
            this.Controls.Add(this.m_titleLabel);
            this.Controls.Add(this.m_mainImage);
            this.Name = "WizardInfoPanel";
            this.Size = new System.Drawing.Size(480, 388);
            ((System.ComponentModel.ISupportInitialize)(this.m_mainImage)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
