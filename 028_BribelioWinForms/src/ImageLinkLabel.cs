/*
 * A UserControl that puts a picture box docked to one side next to a link label filling the rest,
 * so the two act as one link. Clicks on the control, the picture or the label all go to
 * OnLinkClicked, which raises LinkClicked outside design mode. Hovering either child turns the
 * label's underline on and off. Setting Image shows or hides the picture box and sizes it to the
 * image, and the picture box's Paint handler draws that image centred. Text, TextAlign and
 * AutoEllipsis are passed through to the label.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Windows.Forms;

namespace Bribelio.WinForms {
    [DefaultEvent("LinkClicked")]
    [DefaultProperty("Text")]
    public partial class ImageLinkLabel : UserControl {
        #region Fields (4) 

        /// <summary>
        /// Backing delegate for LinkClicked; it stays null until a handler is added, which is why
        /// OnLinkClicked checks it first.
        /// </summary>
        private EventHandler<EventArgs> m_linkClicked;
        /// <summary>
        /// Image drawn by the picture box's Paint handler; null keeps the picture box hidden.
        /// </summary>
        private Image m_image;
        /// <summary>
        /// Cached Font.Height that SetBoundsCore uses as the minimum non-zero height; it is
        /// refreshed in the constructor and in OnFontChanged.
        /// </summary>
        private int m_lineHeight;

        #endregion Fields 

        #region Events (1) 

        /// <summary>
        /// Event called when the link is clicked.
        /// </summary>
        public event EventHandler<EventArgs> LinkClicked {
            add {
                // Adding and removing handlers lock on the control instance, while raising the
                // event in OnLinkClicked takes no lock.
                lock (this) {
                    m_linkClicked += value;
                }
            }

            remove {
                lock (this) {
                    m_linkClicked -= value;
                }
            }
        }

        #endregion Events 

        #region Constructors (1) 

        /// <summary>
        /// Default constructor.
        /// </summary>
        public ImageLinkLabel()
            : base() {
            m_image = null;
            InitializeComponent();
            // Until this line m_lineHeight is 0, so the designer's Size of 120 by 16 passes
            // through SetBoundsCore unchanged, because Max(16, 0) is 16.
            m_lineHeight = Font.Height;
            SetStyle(ControlStyles.ResizeRedraw |
                ControlStyles.SupportsTransparentBackColor |
                ControlStyles.AllPaintingInWmPaint |
                ControlStyles.OptimizedDoubleBuffer, true);
        }

        #endregion Constructors 

        #region Methods (13) 

        // Private Methods (13) 

        // The link label draws no text when it is shorter than one line of its font, so it is kept at
        // least one line tall; height 0 still hides it, as the task panels do. The line height is kept
        // from the UI thread: bounds may also be set while a finalizer disposes.
        protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified) {
            // Example with m_lineHeight 15: a requested height of 10 becomes 15, 20 stays 20, and
            // 0 stays 0.
            base.SetBoundsCore(x, y, width, height == 0 ? 0 : System.Math.Max(height, m_lineHeight), specified);
        }

        protected override void OnFontChanged(EventArgs e) {
            // The cache is updated before the base call, so FontChanged handlers that resize the
            // control already get the new minimum.
            m_lineHeight = Font.Height;
            base.OnFontChanged(e);
        }

        /// <summary>
        /// The picture's hover underlines the label too, so image and text highlight together; in
        /// design mode the label stays NeverUnderline.
        /// </summary>
        private void m_imagePictureBox_MouseEnter(object sender, EventArgs e) {
            if (!DesignMode) {
                m_linkLabel.LinkBehavior = LinkBehavior.AlwaysUnderline;
            }
        }

        private void m_imagePictureBox_MouseLeave(object sender, EventArgs e) {
            if (!DesignMode) {
                m_linkLabel.LinkBehavior = LinkBehavior.NeverUnderline;
            }
        }

        private void m_linkLabel_MouseEnter(object sender, EventArgs e) {
            if (!DesignMode) {
                m_linkLabel.LinkBehavior = LinkBehavior.AlwaysUnderline;
            }
        }

        private void m_linkLabel_MouseLeave(object sender, EventArgs e) {
            if (!DesignMode) {
                m_linkLabel.LinkBehavior = LinkBehavior.NeverUnderline;
            }
        }

        /// <summary>
        /// This handler covers clicks on control area not covered by the two children, which have
        /// their own handlers below.
        /// </summary>
        private void ImageLinkLabel_Click(object sender, EventArgs e) {
            if (!DesignMode) {
                OnLinkClicked();
            }
        }

        private void m_imagePictureBox_Click(object sender, EventArgs e) {
            if (!DesignMode) {
                OnLinkClicked();
            }
        }

        private void m_linkLabel_Click(object sender, EventArgs e) {
            if (!DesignMode) {
                OnLinkClicked();
            }
        }

        private void ImageLinkLabel_RightToLeftChanged(object sender, EventArgs e) {
            // Only RightToLeft.No docks the picture left; Yes and Inherit both dock it right.
            if (RightToLeft == RightToLeft.No) {
                m_imagePictureBox.Dock = DockStyle.Left;
            }
            else {
                m_imagePictureBox.Dock = DockStyle.Right;
            }
        }

        private void m_imagePictureBox_Paint(object sender, PaintEventArgs e) {
            if (e == null) { return; }
            if (e.Graphics == null) { return; }
            if (m_image != null) {
                // Integer centring: with a box 16 high and an image 9 high, the top is 8 - 4 = 4;
                // an image taller than the box gets a negative top and is clipped.
                var imageTop = m_imagePictureBox.Height / 2 - m_image.Height / 2;
                if (Enabled) {
                    e.Graphics.DrawImage(m_image, 0, imageTop, m_image.Width, m_image.Height);
                }
                else {
                    // Color.Empty is passed as the background colour for the greyed drawing.
                    ControlPaint.DrawImageDisabled(e.Graphics, m_image, 0, imageTop, Color.Empty);
                }
            }
        }

        [Browsable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Localizable(true)]
        public override string Text {
            get {
                return base.Text;
            }

            set { 
                base.Text = value;
                // The label is given base.Text rather than value, so the label and the control
                // show the same stored text.
                m_linkLabel.Text = base.Text;
                Invalidate();
            }
        }

        [Category("Appearance")]
        [Localizable(true)]
        [DefaultValue(typeof(ContentAlignment), "ContentAlignment.MiddleLeft")]
        public ContentAlignment TextAlign {
            get {
                // The alignment has no field of its own; the label holds it, and the designer sets
                // it to MiddleLeft, matching DefaultValue.
                return m_linkLabel.TextAlign;
            }
            set {
                m_linkLabel.TextAlign = value;
                Invalidate();
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        [DefaultValue(typeof(Image), "Nothing")]
        [Description("Image to be shown next to link.")]
        [Localizable(true)]
        public Image Image {
            get {
                return m_image;
            }
            set {
                m_image = value;
                if (m_image != null) {
                    m_imagePictureBox.Visible = true;
                    // The extra 2 pixels leave a gap after the image, which is drawn at x = 0.
                    m_imagePictureBox.Width = m_image.Width + 2;
                    // The control only ever grows here and never shrinks; the new Height still
                    // passes through SetBoundsCore.
                    if (m_image.Height > Height) {
                        // Make bigger just incase it was overlooked during design
                        Height = m_image.Height;
                    }
                }
                else {
                    // The label is docked Fill, so it takes over the space freed by the hidden
                    // picture box.
                    m_imagePictureBox.Visible = false;
                }
                // Invalidate(true) also repaints the child controls, so the picture box runs its
                // Paint handler again with the new image.
                Invalidate(true);
            }
        }

        [DefaultValue(typeof(bool), "False")]
        [Description("Displays ellipsis characters (...) at the edge of the control if there is not enough room to display its text.")]
        public bool AutoEllipsis {
            get {
                return m_linkLabel.AutoEllipsis;
            }
            set {
                m_linkLabel.AutoEllipsis = value;
                Invalidate();
            }
        }

        private void OnLinkClicked() {
            if (m_linkClicked != null) {
                // The sender is always this control, even when a child was clicked, and the
                // arguments are always EventArgs.Empty.
                m_linkClicked(this, EventArgs.Empty);
            }
        }

        #endregion Methods 
    }
}
