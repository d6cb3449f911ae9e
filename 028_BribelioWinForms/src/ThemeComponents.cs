/*
 * Describes how a panel looks, draws panels from that description, and tells listeners when the
 * look changes. PanelTheme holds a fill, a border style and a border color under a named style.
 * Choosing a named style overwrites all three values. Setting any of the three values directly
 * switches the style to Custom. Both kinds of change raise ThemeChanged. Equality and hashing look
 * only at the named style. DrawingServices.DrawPanel turns a FillFormat into a brush, and a theme
 * color type replaces the explicit color when one is set. It fills the rectangle or a rounded
 * path, draws the border, and disposes its GDI objects.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Bribelio.WinForms
{
    [Serializable]
    public class PanelTheme
    {
        /// <summary>
        /// The named preset. Any later direct change to fill, border style or border color resets
        /// it to Custom.
        /// </summary>
        private PanelThemeStyle m_themeStyle;
        private FillFormat m_fillFormat;
        private PanelBorderStyle m_borderStyle;
        private Color m_borderColor;

        // Events
        public event EventHandler<EventArgs> ThemeChanged;

        // Constructor
        public PanelTheme()
            : this(PanelThemeStyle.Custom)
        {
        }
        /// <summary>
        /// The defaults are assigned first, so they survive when themeStyle has no preset branch,
        /// such as Custom. A preset then overwrites all three.
        /// </summary>
        public PanelTheme(PanelThemeStyle themeStyle)
        {
            // Note that the order is important.
            m_fillFormat = new FillFormat(SystemColors.Window);
            m_borderStyle = PanelBorderStyle.Solid;
            m_borderColor = SystemColors.ActiveCaption;
            // For Custom the setter's switch takes the default branch and returns, so the defaults
            // above stay in place and no event is raised.
            this.ThemeStyle = themeStyle; // Must be last
        }

        // Properties
        public PanelThemeStyle ThemeStyle
        {
            get { return m_themeStyle; }
            set
            {
                // The style is stored before the switch, so a value with no preset is still kept
                // even though the fields stay as they are.
                m_themeStyle = value;

                // Each preset replaces all three values together, so fields set earlier by hand
                // are lost when a preset is chosen.
                switch (m_themeStyle)
                {
                    case PanelThemeStyle.ClassicLight:
                        // Fill
                        m_fillFormat = new FillFormat(SystemColors.ControlLight);

                        // Border
                        m_borderStyle = PanelBorderStyle.Solid;
                        m_borderColor = SystemColors.ButtonShadow;
                        break;
                    case PanelThemeStyle.ClassicEtched:
                        // Fill
                        m_fillFormat = new FillFormat(SystemColors.ControlLight);

                        // Border
                        m_borderStyle = PanelBorderStyle.Etched;
                        m_borderColor = SystemColors.ButtonShadow;
                        break;
                    case PanelThemeStyle.Tooltip:
                        // Fill
                        m_fillFormat = new FillFormat(Color.LightYellow);

                        // Border
                        m_borderStyle = PanelBorderStyle.Solid;
                        m_borderColor = Color.DarkKhaki;
                        break;
                    // The gradient colors are passed as theme color types. DrawPanel looks up the
                    // actual colors at draw time.
                    case PanelThemeStyle.ExpressSidePanel:
                        // Fill
                        m_fillFormat = new FillFormat(LinearGradientMode.Vertical,
                            ThemeComponentColorType.ExpressSidePanelGradientBegin,
                            ThemeComponentColorType.ExpressSidePanelGradientEnd);

                        // Border
                        m_borderStyle = PanelBorderStyle.Solid;
                        m_borderColor = SystemColors.InactiveCaption;
                        break;
                    case PanelThemeStyle.ExpressHeaderBar:
                        // Fill
                        m_fillFormat = new FillFormat(LinearGradientMode.Vertical,
                            ThemeComponentColorType.ExpressSidePanelHeaderGradientBegin,
                            ThemeComponentColorType.ExpressSidePanelHeaderGradientEnd);

                        // Border
                        m_borderStyle = PanelBorderStyle.None;
                        m_borderColor = SystemColors.ButtonShadow;
                        break;
                    // A solid fill that uses a theme color type instead of a fixed color.
                    // DrawPanel resolves it when painting.
                    case PanelThemeStyle.WindowsXPSidePanel:
                        // Fill
                        m_fillFormat = new FillFormat(ThemeComponentColorType.ExpressSidePanelHeaderGradientBegin);

                        // Border
                        m_borderStyle = PanelBorderStyle.None;
                        m_borderColor = SystemColors.GradientInactiveCaption;
                        break;
                    default:
                        // Returns before OnThemeChanged, so choosing Custom, or any style without
                        // a preset, changes no fields and raises no event.
                        return;
                } // switch (m_themeStyle)

                // Raise event
                OnThemeChanged();
            }
        }
        public FillFormat FillFormat
        {
            get { return m_fillFormat; }
            set
            {
                // The fill can never be null through this setter, so a theme always has a fill to
                // draw.
                if (value == null)
                    throw new ArgumentException("PanelFill property cannot be set null.");

                // If FillFormat.Equals reports the value as equal, nothing happens: the style
                // stays as it is and no event is raised.
                if (value.Equals(m_fillFormat)) return;

                m_fillFormat = value;
                // A fill set by hand no longer matches any preset, so the style becomes Custom.
                m_themeStyle = PanelThemeStyle.Custom;

                // Raise event
                OnThemeChanged();
            }
        }
        public PanelBorderStyle BorderStyle
        {
            get { return m_borderStyle; }
            set
            {
                // Setting the same border style again returns early, which keeps the current named
                // style and raises no event.
                if (value.Equals(m_borderStyle)) return;

                m_borderStyle = value;
                m_themeStyle = PanelThemeStyle.Custom;

                // Raise event
                OnThemeChanged();
            }
        }
        public Color BorderColor
        {
            get { return m_borderColor; }
            set
            {
                // Color equality also compares how a color was created, so a named color and the
                // same ARGB value count as different here. That case goes on to set Custom and
                // raise the event.
                if (value.Equals(m_borderColor)) return;

                m_borderColor = value;
                m_themeStyle = PanelThemeStyle.Custom;

                // Raise event
                OnThemeChanged();
            }
        }

        // Methods
        public bool Equals(PanelTheme theme)
        {
            if ((object)theme == null) return false;

            // Only the named style is compared, so two Custom themes with different colors count
            // as equal.
            return this.m_themeStyle == theme.m_themeStyle;
        }
        public override bool Equals(object obj)
        {
            PanelTheme theme = obj as PanelTheme;
            return ((object)theme != null) && this.Equals(theme);
        }
        public static bool Equals(PanelTheme theme1, PanelTheme theme2)
        {
            // Two null references are equal. A null and a non-null reference are not.
            if ((object)theme1 == null) return (object)theme2 == null;
            return theme1.Equals(theme2);
        }
        public static bool operator ==(PanelTheme theme1, PanelTheme theme2)
        {
            if ((object)theme1 == null) return (object)theme2 == null;
            return theme1.Equals(theme2);
        }
        public static bool operator !=(PanelTheme theme1, PanelTheme theme2)
        {
            // The mirror of ==: true when exactly one side is null, otherwise the negated Equals
            // result.
            if ((object)theme1 == null) return (object)theme2 != null;
            return !theme1.Equals(theme2);
        }
        public override int GetHashCode()
        {
            // The style's enum value is used as the hash, in line with Equals, which also compares
            // only the style.
            return (int)m_themeStyle;
        }

        // Internal stuff
        private void OnThemeChanged()
        {
            // Raise the event
            if (ThemeChanged != null) ThemeChanged(this, EventArgs.Empty);
        }
    }

    public static class DrawingServices
    {
        /// <summary>
        /// The order is: build a brush from fillFormat (none if fillFormat is null), fill the area,
        /// then draw the border. Solid and Etched fill the full rectangle, while Rounded and
        /// RoundedTab fill only inside their path.
        /// </summary>
        public static void DrawPanel(Graphics graphics, Rectangle rectangle,
            FillFormat fillFormat, PanelBorderStyle borderStyle, Color borderColor)
        {
            Brush fillBrush = null;
            GraphicsPath path = null;
            Pen borderPen = null;

            if (graphics == null)
                throw new ArgumentNullException("graphics");

            // A zero-sized or negative area returns before any GDI object is created.
            if (rectangle.Width <= 0 || rectangle.Height <= 0) return;

            try
            {
                if (fillFormat != null)
                {
                    Color gradientStartColor, gradientEndColor, solidFillColor;
                    switch (fillFormat.FillStyle)
                    {
                        case FillStyle.Solid:
                            solidFillColor = fillFormat.SolidFillColor;
                            // A theme color type other than Undefined replaces the explicit solid
                            // color.
                            if (fillFormat.SolidFillColorTheme != ThemeComponentColorType.Undefined)
                                solidFillColor = ThemeComponentColors.FromType(
                                    fillFormat.SolidFillColorTheme);
                            fillBrush = new SolidBrush(solidFillColor);
                            break;
                        case FillStyle.LinearGradient:
                            gradientStartColor = fillFormat.GradientStartColor;
                            gradientEndColor = fillFormat.GradientEndColor;
                            if (fillFormat.GradientStartColorTheme != ThemeComponentColorType.Undefined)
                                gradientStartColor = ThemeComponentColors.FromType(
                                    fillFormat.GradientStartColorTheme);
                            if (fillFormat.GradientEndColorTheme != ThemeComponentColorType.Undefined)
                                gradientEndColor = ThemeComponentColors.FromType(
                                    fillFormat.GradientEndColorTheme);
                            // The gradient is stretched across the whole rectangle in fillFormat's
                            // direction. Each end color can be replaced by a theme color in the
                            // same way as the solid fill.
                            fillBrush = new LinearGradientBrush(rectangle,
                                gradientStartColor, gradientEndColor,
                                fillFormat.GradientDirection);
                            break;
                        // With no known fill style there is no brush, so only the border is drawn.
                        default: break; // No fill style specified: do nothing
                    }
                }


                switch (borderStyle)
                {
                    case PanelBorderStyle.None:
                        // Fill the background
                        if (fillBrush != null) graphics.FillRectangle(fillBrush, rectangle);
                        break;
                    case PanelBorderStyle.Etched:
                        // Fill the background
                        if (fillBrush != null) graphics.FillRectangle(fillBrush, rectangle);

                        // Draw border
                        ControlPaint.DrawBorder3D(graphics, rectangle, Border3DStyle.Etched);
                        break;
                    case PanelBorderStyle.Solid:
                        // Fill the background
                        if (fillBrush != null) graphics.FillRectangle(fillBrush, rectangle);

                        // Draw border
                        rectangle.Width -= 1;
                        rectangle.Height -= 1;
                        borderPen = new Pen(borderColor, 1);
                        graphics.DrawRectangle(borderPen, rectangle);
                        break;
                    case PanelBorderStyle.Rounded:
                    case PanelBorderStyle.RoundedTab:
                        // Draw border
                        rectangle.Width -= 1;
                        rectangle.Height -= 1;
                        borderPen = new Pen(borderColor, 1);

                        path = new GraphicsPath();
                        path.StartFigure();
                        // The 14-pixel arcs give a 7-pixel corner radius. The top-left arc sweeps
                        // from 180 to 270 degrees and the top-right arc from 270 to 360.
                        path.AddArc(rectangle.X, rectangle.Y, 14, 14, 180, 90);
                        path.AddArc(rectangle.X + rectangle.Width - 14,
                            rectangle.Y, 14, 14, 270, 90);

                        if (borderStyle == PanelBorderStyle.Rounded)
                        {
                            // The bottom-right arc (0 to 90 degrees) and the bottom-left arc (90
                            // to 180 degrees) continue the same clockwise path.
                            path.AddArc(rectangle.X + rectangle.Width - 14,
                                rectangle.Y + rectangle.Height - 14, 14, 14, 360, 90);
                            path.AddArc(rectangle.X,
                                rectangle.Y + rectangle.Height - 14, 14, 14, 90, 90);
                        }
                        else if (borderStyle == PanelBorderStyle.RoundedTab)
                        {
                            // RoundedTab keeps square bottom corners. The right edge starts at
                            // Y+7, where the 7-pixel top-right arc ends, and runs down to the
                            // bottom-right corner and then along the bottom.
                            path.AddLine(rectangle.X + rectangle.Width, rectangle.Y + 7,
                                rectangle.X + rectangle.Width, rectangle.Y + rectangle.Height);
                            path.AddLine(rectangle.X + rectangle.Width, rectangle.Y + rectangle.Height,
                                rectangle.X, rectangle.Y + rectangle.Height);
                        }
                        else throw new System.InvalidOperationException("Rounded border style not supported.");

                        // Closing the figure adds the left edge back to the start of the first
                        // arc.
                        path.CloseFigure();

                        // Fill the background
                        if (fillBrush != null) graphics.FillPath(fillBrush, path);

                        // Anti-aliasing smooths the curved outline. The passed Graphics keeps this
                        // setting after the method returns.
                        graphics.SmoothingMode = SmoothingMode.AntiAlias;
                        graphics.DrawPath(borderPen, path);
                        break;
                    default:
                        // An unknown border style throws, and the finally block still disposes the
                        // brush.
                        throw new System.InvalidOperationException("Border style not set.");
                }
            }
            catch
            {
                throw;
            }
            finally
            {
                // The finally block disposes whichever of the three objects were created, both on
                // a normal return and when an exception is thrown.
                if (fillBrush != null) fillBrush.Dispose();
                if (borderPen != null) borderPen.Dispose();
                if (path != null) path.Dispose();
            }
        }
    }
}
