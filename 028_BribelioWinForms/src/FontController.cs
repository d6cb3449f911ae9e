using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Win32;

namespace Bribelio.WinForms
{
    /// <summary>
    /// Gives a form (its Target) and every control on it the font of its FontSource, by default the
    /// system's message box font, and applies it again when the user changes the system fonts.
    /// The target takes the source font; a child with a font of its own keeps its size and style
    /// and takes the source's family. UpdatingFont lets the form exempt a control and its children.
    /// </summary>
    [ToolboxItem(true), DesignTimeVisible(true)]
    public class FontController : Component
    {
        private System.ComponentModel.IContainer components;
        private Control m_target;
        private FontSource m_fontSource;

        /// <summary>Raised before a control's font is updated; cancel to leave the control and its
        /// children as they are.</summary>
        public event EventHandler<CancelControlEventArgs> UpdatingFont;
        /// <summary>Raised after the Target and its controls were updated.</summary>
        public event EventHandler<EventArgs> UpdatedTarget;

        public FontController()
            : this(null)
        {
        }

        public FontController(System.ComponentModel.IContainer container)
        {
            if (container != null)
            {
                container.Add(this);
            }

            this.components = new System.ComponentModel.Container();
            m_target = null;
            m_fontSource = FontSource.MessageBoxFont;

            SystemEvents.UserPreferenceChanged += SystemEvents_UserPreferenceChanged;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                SystemEvents.UserPreferenceChanged -= SystemEvents_UserPreferenceChanged;
                if (m_target != null)
                {
                    Target = null;
                }
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Public Properties

        /// <summary>Gets or sets the control, usually the form, whose font is controlled.</summary>
        [DefaultValue(typeof(Control), "Nothing"), Description("The control, usually the form, whose font and whose controls' fonts are set.")]
        public Control Target
        {
            get
            {
                return m_target;
            }
            set
            {
                if ((object)value == (object)m_target)
                {
                    return;
                }

                if (m_target != null)
                {
                    m_target.HandleCreated -= m_target_HandleCreated;
                }

                m_target = value;

                if (m_target != null)
                {
                    // The designer sets Target before it adds the form's controls, so the controls
                    // are updated again once the form's window is created.
                    m_target.HandleCreated += m_target_HandleCreated;
                    UpdateTarget();
                }
            }
        }

        [DefaultValue(typeof(FontSource), "MessageBoxFont"), Description("Where the font comes from.")]
        public FontSource FontSource
        {
            get
            {
                return m_fontSource;
            }
            set
            {
                if (m_fontSource == value)
                {
                    return;
                }

                m_fontSource = value;
                UpdateTarget();
            }
        }

        /// <summary>Gets the font the FontSource names.</summary>
        [Browsable(false)]
        public Font SourceFont
        {
            get
            {
                switch (m_fontSource)
                {
                    case FontSource.WinFormsDefault:
                        return Control.DefaultFont;
                    default:
                        return SystemFonts.MessageBoxFont;
                }
            }
        }

        #endregion

        #region Public Methods

        /// <summary>Gives a control, and the controls on it, the source font.</summary>
        public void Update(Control control)
        {
            if (control == null)
            {
                return;
            }

            UpdateControl(control, SourceFont, true);
        }

        #endregion

        #region Private Methods

        private void m_target_HandleCreated(object sender, EventArgs e)
        {
            UpdateTarget();
        }

        private void SystemEvents_UserPreferenceChanged(object sender, UserPreferenceChangedEventArgs e)
        {
            if (e.Category == UserPreferenceCategory.Window || e.Category == UserPreferenceCategory.Locale)
            {
                UpdateTarget();
            }
        }

        private void UpdateTarget()
        {
            if (m_target == null || this.DesignMode)
            {
                return;
            }

            Update(m_target);

            if (UpdatedTarget != null)
            {
                UpdatedTarget(this, EventArgs.Empty);
            }
        }

        private void UpdateControl(Control control, Font font, bool isRoot)
        {
            CancelControlEventArgs e = new CancelControlEventArgs(control);
            if (UpdatingFont != null)
            {
                UpdatingFont(this, e);
            }
            if (e.Cancel)
            {
                return;
            }

            Font current = control.Font;
            if (isRoot)
            {
                // The root takes the source font, keeping its own style.
                if (!current.FontFamily.Equals(font.FontFamily) || current.SizeInPoints != font.SizeInPoints)
                {
                    control.Font = new Font(font.FontFamily, font.SizeInPoints, current.Style, GraphicsUnit.Point);
                }
            }
            else if (!current.FontFamily.Equals(font.FontFamily))
            {
                // Children that inherit the parent's font already have the family; one with a font
                // of its own keeps its size and style.
                control.Font = new Font(font.FontFamily, current.SizeInPoints, current.Style, GraphicsUnit.Point);
            }

            foreach (Control child in control.Controls)
            {
                UpdateControl(child, font, false);
            }
        }

        #endregion
    }
}
