/*
 * Holds the look of a TaskPanel: the item panel fill and border, the header fill and text style,
 * and the normal and hover images for the collapse and expand buttons. Setting ThemeStyle to a
 * preset overwrites every visual field with that preset's values and raises ThemeChanged once.
 * Setting any single visual property to a new value switches the style to Custom and raises the
 * event. Setting a property to its current value does nothing. Equality and the hash code depend
 * only on the style, not on the individual colours or images. The constructor first loads
 * system-colour defaults and then applies the requested style. For Custom, those defaults are kept
 * and no event is raised.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Bribelio.WinForms
{
    /// <summary>
    /// A class representing the theme style of a <see cref="TaskPanel"/>.
    /// </summary>
    /// <remarks>
    /// This theme class can be re-used or shared between <see cref="TaskPanel"/> objects.
    /// </remarks>
    [Serializable]
    public class TaskPanelTheme
    {
        /// <summary>
        /// Triggered when any property on the <see cref="TaskPanelTheme"/> has changed.
        /// </summary>
        public event EventHandler<EventArgs> ThemeChanged;

        /// <summary>
        /// This is the preset last applied, or Custom once any single property has been changed.
        /// Equals and GetHashCode use this field alone.
        /// </summary>
        private TaskPanelThemeStyle m_themeStyle;

        /// <summary>
        /// Construction always sets a fill, and the PanelFill setter refuses null, so this field is
        /// never null.
        /// </summary>
        private FillFormat m_panelFill;
        private PanelBorderStyle m_borderStyle;
        private Color m_borderColor;

        private FillFormat m_headerFill;
        private FontStyle m_headerTextFontStyle;
        private Color m_headerTextColor;

        /// <summary>
        /// Images come from the Images class. The setters compare them by reference.
        /// </summary>
        private Image m_collapseButtonImage;
        private Image m_expandButtonImage;

        /// <summary>
        /// This colour replaces m_headerTextColor while the mouse is over an item header.
        /// </summary>
        private Color m_hoverHeaderTextColor;

        private Image m_hoverCollapseButtonImage;
        private Image m_hoverExpandButtonImage;


        /// <summary>
        /// Initializes a new instance of the <see cref="TaskPanelTheme"/> class.
        /// </summary>
        public TaskPanelTheme() : this (TaskPanelThemeStyle.Custom)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TaskPanelTheme"/> class.
        /// </summary>
        /// <param name="themeStyle">The <see cref="TaskPanelThemeStyle"/>.</param>
        public TaskPanelTheme(TaskPanelThemeStyle themeStyle)
        {
            // These defaults stay in effect for Custom, and for any style the switch below does
            // not list, because that branch leaves the fields untouched.
            m_panelFill = new FillFormat(SystemColors.Window);
            m_borderStyle = PanelBorderStyle.Solid;
            m_borderColor = SystemColors.ActiveCaption;

            m_headerFill = new FillFormat(SystemColors.ActiveCaption);
            m_headerTextFontStyle = FontStyle.Bold;
            m_headerTextColor = SystemColors.ActiveCaptionText;

            m_hoverHeaderTextColor = SystemColors.InactiveCaptionText;

            m_collapseButtonImage = Images.NormalCollapseButton;
            m_expandButtonImage = Images.NormalExpandButton;
            m_hoverCollapseButtonImage = Images.NormalCollapseButtonHovered;
            m_hoverExpandButtonImage = Images.NormalExpandButtonHovered;

            // This must run after the defaults above. For Custom the setter changes no field, so
            // without the defaults the fills would be null and the images unset.
            this.ThemeStyle = themeStyle;
        }

        /// <summary>
        /// Gets or sets the theme style.
        /// </summary>
        /// <value>The theme style.</value>
        public TaskPanelThemeStyle ThemeStyle
        {
            get { return m_themeStyle; }
            set
            {
                // The value is stored before the switch. An unlisted value therefore still becomes
                // the style, even though no field changes and no event fires.
                m_themeStyle = value;
                // Every case replaces all eleven visual fields, so no value from an earlier preset
                // or a custom edit survives. Reassigning the current preset rebuilds it and raises
                // the event again, because there is no equality check here.
                switch (m_themeStyle)
                {
                    case TaskPanelThemeStyle.TransparentSpecial:

                        // Panel and header both get a fill with FillStyle.None, and the border is
                        // transparent. The HeaderOnly presets reuse this panel fill and border but
                        // give the header a gradient.
                        m_panelFill = new FillFormat(FillStyle.None, Color.White, LinearGradientMode.Vertical, Color.White, Color.White);
                        m_borderStyle = PanelBorderStyle.Solid;
                        m_borderColor = Color.Transparent;

                        m_headerFill = new FillFormat(FillStyle.None, Color.White, LinearGradientMode.Vertical, Color.White, Color.White);
                        m_headerTextFontStyle = FontStyle.Bold;
                        m_headerTextColor = SystemColors.ControlText;

                        m_collapseButtonImage = Images.NormalCollapseButton;
                        m_expandButtonImage = Images.NormalExpandButton;

                        m_hoverHeaderTextColor = SystemColors.ControlText;

                        m_hoverCollapseButtonImage = Images.NormalCollapseButtonHovered;
                        m_hoverExpandButtonImage = Images.NormalExpandButtonHovered;
                        break;

                    case TaskPanelThemeStyle.ExpressSpecial:
                        // This uses the FillFormat overload that takes ThemeComponentColorType
                        // values instead of Color values. ExpressSpecial and ExpressStandard
                        // differ only in their header colour types and in using the Special rather
                        // than the Normal button images.
                        m_panelFill = new FillFormat(LinearGradientMode.Vertical, ThemeComponentColorType.ExpressTaskPanelGradientBegin, ThemeComponentColorType.ExpressTaskPanelGradientEnd);
                        m_borderStyle = PanelBorderStyle.Rounded;
                        m_borderColor = SystemColors.InactiveCaption;

                        m_headerFill = new FillFormat(LinearGradientMode.Vertical, ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientBegin, ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientEnd);
                        m_headerTextFontStyle = FontStyle.Bold;
                        m_headerTextColor = SystemColors.ActiveCaptionText;

                        m_collapseButtonImage = Images.SpecialCollapseButton;
                        m_expandButtonImage = Images.SpecialExpandButton;

                        m_hoverHeaderTextColor = SystemColors.InactiveCaptionText;

                        m_hoverCollapseButtonImage = Images.SpecialCollapseButtonHovered;
                        m_hoverExpandButtonImage = Images.SpecialExpandButtonHovered;
                        break;

                    case TaskPanelThemeStyle.ExpressStandard:
                        m_panelFill = new FillFormat(LinearGradientMode.Vertical, ThemeComponentColorType.ExpressTaskPanelGradientBegin, ThemeComponentColorType.ExpressTaskPanelGradientEnd);
                        m_borderStyle = PanelBorderStyle.Rounded;
                        m_borderColor = SystemColors.InactiveCaption;

                        m_headerFill = new FillFormat(LinearGradientMode.Vertical, ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin, ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd);
                        m_headerTextFontStyle = FontStyle.Bold;
                        m_headerTextColor = SystemColors.ActiveCaptionText;

                        m_collapseButtonImage = Images.NormalCollapseButton;
                        m_expandButtonImage = Images.NormalExpandButton;

                        m_hoverHeaderTextColor = SystemColors.InactiveCaptionText;
                        m_hoverCollapseButtonImage = Images.NormalCollapseButtonHovered;
                        m_hoverExpandButtonImage = Images.NormalExpandButtonHovered;
                        break;

                    case TaskPanelThemeStyle.ExpressNote:
                        // ExpressNote is the only preset whose panel is filled with the tooltip
                        // Info colour. Its header uses a system-caption gradient rather than
                        // component colour types.
                        m_panelFill = new FillFormat(SystemColors.Info);
                        m_borderStyle = PanelBorderStyle.Solid;
                        m_borderColor = SystemColors.ButtonShadow;

                        m_headerFill = new FillFormat(LinearGradientMode.Vertical, SystemColors.GradientActiveCaption, SystemColors.ActiveCaption);
                        m_headerTextFontStyle = FontStyle.Bold;
                        m_headerTextColor = SystemColors.ActiveCaptionText;

                        m_collapseButtonImage = Images.SpecialCollapseButton;
                        m_expandButtonImage = Images.SpecialExpandButton;

                        m_hoverHeaderTextColor = SystemColors.ActiveCaptionText;

                        m_hoverCollapseButtonImage = Images.SpecialCollapseButtonHovered;
                        m_hoverExpandButtonImage = Images.SpecialExpandButtonHovered;
                        break;

                    // Both Windows XP presets use the RoundedTab border in white over an
                    // InactiveCaptionText panel. They differ in header fill, text colours and
                    // button images.
                    case TaskPanelThemeStyle.WindowsXPSpecial:
                        m_panelFill = new FillFormat(SystemColors.InactiveCaptionText);
                        m_borderStyle = PanelBorderStyle.RoundedTab;
                        m_borderColor = Color.White;

                        m_headerFill = new FillFormat(LinearGradientMode.Vertical, ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientBegin, ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientEnd);
                        m_headerTextFontStyle = FontStyle.Bold;
                        m_headerTextColor = SystemColors.ActiveCaptionText;

                        m_collapseButtonImage = Images.SpecialCollapseButton;
                        m_expandButtonImage = Images.SpecialExpandButton;

                        m_hoverHeaderTextColor = SystemColors.InactiveCaptionText;

                        m_hoverCollapseButtonImage = Images.SpecialCollapseButtonHovered;
                        m_hoverExpandButtonImage = Images.SpecialExpandButtonHovered;
                        break;

                    case TaskPanelThemeStyle.WindowsXPStandard:
                        m_panelFill = new FillFormat(SystemColors.InactiveCaptionText);
                        m_borderStyle = PanelBorderStyle.RoundedTab;
                        m_borderColor = Color.White;

                        // This is the only horizontal gradient among the presets, running from
                        // white to the inactive caption gradient colour.
                        m_headerFill = new FillFormat(LinearGradientMode.Horizontal, Color.White, SystemColors.GradientInactiveCaption);
                        m_headerTextFontStyle = FontStyle.Bold;
                        m_headerTextColor = SystemColors.ActiveCaption;

                        m_collapseButtonImage = Images.NormalCollapseButton;
                        m_expandButtonImage = Images.NormalExpandButton;

                        m_hoverHeaderTextColor = SystemColors.InactiveCaption;

                        m_hoverCollapseButtonImage = Images.NormalCollapseButtonHovered;
                        m_hoverExpandButtonImage = Images.NormalExpandButtonHovered;
                        break;

                    // The Classic and HeaderOnly presets use Regular header text instead of Bold.
                    // Their header text colour and hover colour are the same, so hovering changes
                    // only the button images.
                    case TaskPanelThemeStyle.ClassicDark:
                        m_panelFill = new FillFormat(SystemColors.ControlLight);
                        m_borderStyle = PanelBorderStyle.Solid;
                        m_borderColor = SystemColors.ButtonShadow;

                        m_headerFill = new FillFormat(LinearGradientMode.Vertical, SystemColors.ControlDark, SystemColors.ControlDarkDark);
                        m_headerTextFontStyle = FontStyle.Regular;
                        m_headerTextColor = SystemColors.ControlLight;

                        m_collapseButtonImage = Images.NormalCollapseButton;
                        m_expandButtonImage = Images.NormalExpandButton;

                        m_hoverHeaderTextColor = SystemColors.ControlLight;

                        m_hoverCollapseButtonImage = Images.NormalCollapseButtonHovered;
                        m_hoverExpandButtonImage = Images.NormalExpandButtonHovered;
                        break;

                    case TaskPanelThemeStyle.ClassicLight:
                        m_panelFill = new FillFormat(SystemColors.ControlLight);
                        m_borderStyle = PanelBorderStyle.Solid;
                        m_borderColor = SystemColors.ButtonShadow;

                        m_headerFill = new FillFormat(LinearGradientMode.Vertical, SystemColors.ControlLight, SystemColors.ControlDark);
                        m_headerTextFontStyle = FontStyle.Regular;
                        m_headerTextColor = SystemColors.ControlText;

                        m_collapseButtonImage = Images.NormalCollapseButton;
                        m_expandButtonImage = Images.NormalExpandButton;

                        m_hoverHeaderTextColor = SystemColors.ControlText;

                        m_hoverCollapseButtonImage = Images.NormalCollapseButtonHovered;
                        m_hoverExpandButtonImage = Images.NormalExpandButtonHovered;
                        break;

                    // ClassicEtched is the only preset with an Etched border, and its header uses
                    // a solid ScrollBar colour instead of a gradient.
                    case TaskPanelThemeStyle.ClassicEtched:
                        m_panelFill = new FillFormat(SystemColors.ControlLight);
                        m_borderStyle = PanelBorderStyle.Etched;
                        m_borderColor = SystemColors.ButtonShadow;

                        m_headerFill = new FillFormat(SystemColors.ScrollBar);
                        m_headerTextFontStyle = FontStyle.Regular;
                        m_headerTextColor = SystemColors.ControlText;

                        m_collapseButtonImage = Images.NormalCollapseButton;
                        m_expandButtonImage = Images.NormalExpandButton;

                        m_hoverHeaderTextColor = SystemColors.ControlText;

                        m_hoverCollapseButtonImage = Images.NormalCollapseButtonHovered;
                        m_hoverExpandButtonImage = Images.NormalExpandButtonHovered;
                        break;

                    // HeaderOnlyDark and HeaderOnlyLight pair the unfilled panel of
                    // TransparentSpecial with the header fill and text colours of ClassicDark and
                    // ClassicLight.
                    case TaskPanelThemeStyle.HeaderOnlyDark:
                        m_panelFill = new FillFormat(FillStyle.None, Color.White, LinearGradientMode.Vertical, Color.White, Color.White);
                        m_borderStyle = PanelBorderStyle.Solid;
                        m_borderColor = Color.Transparent;

                        m_headerFill = new FillFormat(LinearGradientMode.Vertical, SystemColors.ControlDark, SystemColors.ControlDarkDark);
                        m_headerTextFontStyle = FontStyle.Regular;
                        m_headerTextColor = SystemColors.ControlLight;

                        m_collapseButtonImage = Images.NormalCollapseButton;
                        m_expandButtonImage = Images.NormalExpandButton;

                        m_hoverHeaderTextColor = SystemColors.ControlLight;

                        m_hoverCollapseButtonImage = Images.NormalCollapseButtonHovered;
                        m_hoverExpandButtonImage = Images.NormalExpandButtonHovered;
                        break;

                    case TaskPanelThemeStyle.HeaderOnlyLight:
                        m_panelFill = new FillFormat(FillStyle.None, Color.White, LinearGradientMode.Vertical, Color.White, Color.White);
                        m_borderStyle = PanelBorderStyle.Solid;
                        m_borderColor = Color.Transparent;

                        m_headerFill = new FillFormat(LinearGradientMode.Vertical, SystemColors.ControlLight, SystemColors.ControlDark);
                        m_headerTextFontStyle = FontStyle.Regular;
                        m_headerTextColor = SystemColors.ControlText;

                        m_collapseButtonImage = Images.NormalCollapseButton;
                        m_expandButtonImage = Images.NormalExpandButton;

                        m_hoverHeaderTextColor = SystemColors.ControlText;

                        m_hoverCollapseButtonImage = Images.NormalCollapseButtonHovered;
                        m_hoverExpandButtonImage = Images.NormalExpandButtonHovered;
                        break;

                    // Custom and any unlisted value return here. The current fields are kept and
                    // no event fires.
                    default:
                        return;
                }

                // The event is raised once, after all fields are replaced, so handlers never see a
                // partly applied preset.
                OnThemeChanged();
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="FillFormat"/> used to fill the <see cref="TaskPanel"/>'s item panel.
        /// </summary>
        public FillFormat PanelFill
        {
            get { return m_panelFill; }
            set
            {
                // Null is refused, so the fill stays non-null from construction on. An
                // ArgumentException, not an ArgumentNullException, is thrown.
                if (value == null)
                {
                    throw new ArgumentException("PanelFill property cannot be set null.");
                }
                // A fill that FillFormat.Equals judges equal to the current one is ignored. The
                // style then stays as it is and no event fires.
                if (value.Equals(m_panelFill))
                {
                    return;
                }

                m_panelFill = value;
                // Any real change drops the preset name. For example, on an ExpressNote theme,
                // setting BorderColor to red makes the style Custom and raises ThemeChanged; the
                // other ExpressNote values stay.
                m_themeStyle = TaskPanelThemeStyle.Custom;
                OnThemeChanged();
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="PanelBorderStyle"/> for the <see cref="TaskPanel"/>'s item panel.
        /// </summary>
        public PanelBorderStyle BorderStyle
        {
            get { return m_borderStyle; }
            set
            {
                // PanelBorderStyle is compared by value, so setting the current style again is a
                // no-op.
                if (value.Equals(m_borderStyle))
                {
                    return;
                }

                m_borderStyle = value;
                m_themeStyle = TaskPanelThemeStyle.Custom;
                OnThemeChanged();
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="Color"/> used to draw the <see cref="TaskPanel"/>'s item panel <see cref="BorderStyle"/>.
        /// </summary>
        public Color BorderColor
        {
            get { return m_borderColor; }
            set
            {
                // Color.Equals also compares name state, not just ARGB. For example, Color.Red and
                // Color.FromArgb(255, 0, 0) are not equal, so switching between them counts as a
                // change.
                if (value.Equals(m_borderColor))
                {
                    return;
                }

                m_borderColor = value;
                m_themeStyle = TaskPanelThemeStyle.Custom;
                OnThemeChanged();
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="FillFormat"/> used to fill the <see cref="TaskPanel"/>'s item header.
        /// </summary>
        public FillFormat HeaderFill
        {
            get { return m_headerFill; }
            set
            {
                // The same null rule as PanelFill applies, so the header fill is never null
                // either.
                if (value == null)
                {
                    throw new ArgumentException("HeaderFill property cannot be set null.");
                }
                if (value.Equals(m_headerFill))
                {
                    return;
                }

                m_headerFill = value;
                m_themeStyle = TaskPanelThemeStyle.Custom;
                OnThemeChanged();
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="FontStyle"/> of the <see cref="TaskPanel"/>'s item header text.
        /// </summary>
        public FontStyle HeaderTextFontStyle
        {
            get { return m_headerTextFontStyle; }
            set
            {
                // Font style flags are compared by value. Bold | Italic equals Italic | Bold, so
                // reordering flags changes nothing.
                if (value.Equals(m_headerTextFontStyle))
                {
                    return;
                }

                m_headerTextFontStyle = value;
                m_themeStyle = TaskPanelThemeStyle.Custom;
                OnThemeChanged();
            }
        }
        
        /// <summary>
        /// Gets or sets the <see cref="Color"/> of the <see cref="TaskPanel"/>'s item header text.
        /// </summary>
        public Color HeaderTextColor
        {
            get { return m_headerTextColor; }
            set
            {
                if (value.Equals(m_headerTextColor))
                {
                    return;
                }

                m_headerTextColor = value;
                m_themeStyle = TaskPanelThemeStyle.Custom;
                OnThemeChanged();
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="Image"/> used as the button to collapse an item.
        /// </summary>
        /// <value>The collapse button image.</value>
        public Image CollapseButtonImage
        {
            get { return m_collapseButtonImage; }
            set
            {
                // Images are compared by reference. A different Image object with identical pixels
                // counts as a change; a null image is accepted.
                if (value == m_collapseButtonImage)
                {
                    return;
                }

                m_collapseButtonImage = value;
                m_themeStyle = TaskPanelThemeStyle.Custom;
                OnThemeChanged();
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="Image"/> used as the button to expand an item.
        /// </summary>
        /// <value>The expand button image.</value>
        public Image ExpandButtonImage
        {
            get { return m_expandButtonImage; }
            set
            {
                if (value == m_expandButtonImage)
                {
                    return;
                }

                m_expandButtonImage = value;
                m_themeStyle = TaskPanelThemeStyle.Custom;
                OnThemeChanged();
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="Color"/> of a <see cref="TaskPanel"/> item header text when the <see cref="TaskPanel"/> item header is being hovered over by the mouse.
        /// </summary>
        public Color HoverHeaderTextColor
        {
            get { return m_hoverHeaderTextColor; }
            set
            {
                // The hover colour follows the same rules as HeaderTextColor: no change on an
                // equal value, and Custom plus an event otherwise.
                if (value.Equals(m_hoverHeaderTextColor))
                {
                    return;
                }

                m_hoverHeaderTextColor = value;
                m_themeStyle = TaskPanelThemeStyle.Custom;
                OnThemeChanged();
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="Image"/> used as the button to collapse an item when that item is being hovered over by the mouse.
        /// </summary>
        /// <value>The hover collapse button image.</value>
        public Image HoverCollapseButtonImage
        {
            get { return m_hoverCollapseButtonImage; }
            set
            {
                // The same reference rule as CollapseButtonImage applies to the hover images.
                if (value == m_hoverCollapseButtonImage)
                {
                    return;
                }

                m_hoverCollapseButtonImage = value;
                m_themeStyle = TaskPanelThemeStyle.Custom;
                OnThemeChanged();
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="Image"/> used as the button to expand an item when that item is being hovered over by the mouse.
        /// </summary>
        /// <value>The hover expand button image.</value>
        public Image HoverExpandButtonImage
        {
            get { return m_hoverExpandButtonImage; }
            set
            {
                if (value == m_hoverExpandButtonImage)
                {
                    return;
                }

                m_hoverExpandButtonImage = value;
                m_themeStyle = TaskPanelThemeStyle.Custom;
                OnThemeChanged();
            }
        }

        #region Equality Comparers, Operator Overloads

        /// <summary>
        /// Returns whether the <see cref="TaskPanelTheme"/> is equal to another instance.
        /// </summary>
        /// <param name="theme">A <see cref="TaskPanelTheme"/> to compare.</param>
        /// <returns>True if equal, false otherwise.</returns>
        public bool Equals(TaskPanelTheme theme)
        {
            // The cast to object compares references directly rather than going through the
            // overloaded ==, which itself calls Equals.
            if ((object)theme == null)
            {
                return false;
            }

            // Only the style is compared. Two Custom themes with different colours are equal, and
            // two ClassicDark themes are equal even if one was built later.
            return (this.m_themeStyle == theme.m_themeStyle);
        }

        public override bool Equals(object obj)
        {
            TaskPanelTheme theme = obj as TaskPanelTheme;
            // An object that is not a TaskPanelTheme, or is null, gives false.
            return (((object)theme != null) && this.Equals(theme));
        }

        /// <summary>
        /// Returns whether two <see cref="TaskPanelTheme"/> instances are equal.
        /// </summary>
        /// <param name="theme1">A <see cref="TaskPanelTheme"/> to compare.</param>
        /// <param name="theme2">A <see cref="TaskPanelTheme"/> to compare.</param>
        /// <returns>True if equal, false otherwise.</returns>
        public static bool Equals(TaskPanelTheme theme1, TaskPanelTheme theme2)
        {
            // Two nulls are equal and a null against a non-null is not. The instance Equals
            // handles the non-null case.
            if ((object)theme1 == null)
            {
                return (object)theme2 == null;
            }
            return theme1.Equals(theme2);
        }

        public static bool operator ==(TaskPanelTheme theme1, TaskPanelTheme theme2)
        {
            // This is the same null handling as the static Equals, so theme == null works without
            // a NullReferenceException.
            if ((object)theme1 == null)
            {
                return (object)theme2 == null;
            }
            return theme1.Equals(theme2);
        }

        public static bool operator !=(TaskPanelTheme theme1, TaskPanelTheme theme2)
        {
            // != is defined through == so the two operators cannot disagree.
            return !(theme1 == theme2);
        }

        public override int GetHashCode()
        {
            // The hash is the style's enum value, which is consistent with Equals because equal
            // themes share a style. It changes whenever the style changes, for example when any
            // property setter switches it to Custom.
            return (int)this.m_themeStyle;
        }

        #endregion

        private void OnThemeChanged()
        {
            // With no subscribers nothing happens. Otherwise handlers get this theme as sender and
            // EventArgs.Empty.
            if (this.ThemeChanged != null)
            {
                this.ThemeChanged(this, EventArgs.Empty);
            }
        }
    }
}
