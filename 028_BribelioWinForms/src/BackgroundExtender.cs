/*
 * Attaches to one control's Paint and Resize events and draws a themed fill and border over that
 * control's client area. All appearance settings live in a single PanelTheme; the public fill,
 * border and theme properties pass through to it. Its ThemeChanged event, like a resize, only
 * invalidates the control, so the next Paint redraws with the current values. Changing or clearing
 * the control moves the handlers and repaints both the old and the new control.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Bribelio.WinForms
{
    /// <summary>Paints the background of a control (ControlToExtend, usually a form or panel)
    /// with a fill and a border, from a preset Theme or set one by one, as DrawingServices.DrawPanel
    /// draws a panel.</summary>
    [ToolboxItem(true), DesignTimeVisible(true)]
    public class BackgroundExtender : Component
    {
        private System.ComponentModel.IContainer components;
        private Control m_control;
        private PanelTheme m_theme;

        public BackgroundExtender()
            : this(null)
        {
        }

        public BackgroundExtender(System.ComponentModel.IContainer container)
        {
            if (container != null)
            {
                // Registering with the container lets that container dispose this component along
                // with the form.
                container.Add(this);
            }

            this.components = new System.ComponentModel.Container();
            m_control = null;
            m_theme = new PanelTheme(PanelThemeStyle.ExpressSidePanel);
            // Subscribed for the component's whole life; m_theme is only assigned here and never
            // replaced.
            m_theme.ThemeChanged += m_theme_ThemeChanged;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (m_control != null)
                {
                    // Going through the setter unhooks Paint and Resize, so the control stops
                    // calling into a disposed component.
                    ControlToExtend = null;
                }
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Public Properties

        [DefaultValue(typeof(Control), "Nothing"), Description("The control whose background is painted.")]
        public Control ControlToExtend
        {
            get
            {
                return m_control;
            }
            set
            {
                if ((object)value == (object)m_control)
                {
                    return;
                }

                if (m_control != null)
                {
                    m_control.Paint -= m_control_Paint;
                    m_control.Resize -= m_control_Resize;
                    // Repaints the old control so the background drawn here disappears from it.
                    m_control.Invalidate();
                }

                m_control = value;

                if (m_control != null)
                {
                    m_control.Paint += m_control_Paint;
                    m_control.Resize += m_control_Resize;
                    m_control.Invalidate();
                }
            }
        }

        [DefaultValue(typeof(PanelThemeStyle), "ExpressSidePanel"), Description("A preset fill and border; setting a fill or border makes it Custom.")]
        public PanelThemeStyle Theme
        {
            get { return m_theme.ThemeStyle; }
            set
            {
                // Skips assigning an unchanged style to the theme.
                if (value == m_theme.ThemeStyle)
                {
                    return;
                }
                m_theme.ThemeStyle = value;
            }
        }

        [Description("How the background is filled.")]
        public FillFormat FillFormat
        {
            get { return m_theme.FillFormat; }
            set { m_theme.FillFormat = value; }
        }

        [Description("The border drawn around the background.")]
        public PanelBorderStyle BorderStyle
        {
            get { return m_theme.BorderStyle; }
            set { m_theme.BorderStyle = value; }
        }

        [Description("The colour of a Solid or rounded border.")]
        public Color BorderColor
        {
            get { return m_theme.BorderColor; }
            set { m_theme.BorderColor = value; }
        }

        /// <summary>The fill is always serialized because FillFormat has no DefaultValue to compare
        /// against.</summary>
        public Boolean ShouldSerializeFillFormat()
        {
            return true;
        }

        public Boolean ShouldSerializeBorderStyle()
        {
            // Always true, so the designer writes the border style even when it matches the theme
            // preset; the border colour below works the same way.
            return true;
        }

        public Boolean ShouldSerializeBorderColor()
        {
            return true;
        }

        #endregion

        #region Event Handlers

        private void m_theme_ThemeChanged(object sender, EventArgs e)
        {
            if (m_control != null)
            {
                // Only invalidates; the drawing itself happens in m_control_Paint on the next
                // paint.
                m_control.Invalidate();
            }
        }

        private void m_control_Resize(object sender, EventArgs e)
        {
            // The gradient spans the whole control, so all of it is repainted.
            m_control.Invalidate();
        }

        private void m_control_Paint(object sender, PaintEventArgs e)
        {
            // Nothing to draw on once no control is set.
            if (m_control == null)
            {
                return;
            }

            // Reads the theme's values afresh on every paint and covers the whole client
            // rectangle, so no earlier appearance is cached anywhere.
            DrawingServices.DrawPanel(e.Graphics, m_control.ClientRectangle,
                m_theme.FillFormat, m_theme.BorderStyle, m_theme.BorderColor);
        }

        #endregion
    }
}
