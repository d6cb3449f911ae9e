/*
 * Picks a Color for each ThemeComponentColorType according to the current Windows visual style,
 * reachable either through FromType or through one static property per color type. The style is
 * detected by FetchWindowsTheme, which sorts VisualStyleInformation into Classic, three XP color
 * schemes or Aero, and the result is kept in s_windowsTheme. A second static field initializer
 * subscribes to SystemEvents.UserPreferenceChanged, so a later change of visual style or colors
 * re-runs the detection. No color is cached. Each property read re-evaluates FromType against the
 * stored theme and the current SystemColors and ProfessionalColors values.
 */
#pragma warning disable 1591
using System;
using System.Drawing;
using Microsoft.Win32;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;

namespace Bribelio.WinForms {
    public static class ThemeComponentColors {
        /// <summary>
        /// Classic is the fallback both when the user has visual styles turned off and when the
        /// style or color scheme is not one of the recognised ones.
        /// </summary>
        private enum WindowsTheme { Classic, XpBlue, XpOlive, XpSilver, Aero }
        /// <summary>
        /// Static field initializers run in textual order, so the theme is detected before the
        /// event subscription below exists. After that, only SystemEvents_UserPreferenceChanged
        /// writes this field.
        /// </summary>
        private static WindowsTheme s_windowsTheme = FetchWindowsTheme();
        /// <summary>
        /// The stored value is never read. The initializer exists only so that
        /// SubscribeToSystemEvents runs once, when the type is initialized, and the attribute
        /// silences the unused-field warning that results.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        private static bool s_hasSubscribedToEvents = SubscribeToSystemEvents();

        /// <summary>
        /// Only the VisualStyle and Color categories trigger re-detection. Other preference changes
        /// leave s_windowsTheme as it was, so colors already returned stay consistent with it.
        /// </summary>
        private static void SystemEvents_UserPreferenceChanged(object sender, UserPreferenceChangedEventArgs e) {
            // Category is a single value per event, so a change of either kind alone is enough to
            // refresh the theme.
            if (e.Category == UserPreferenceCategory.VisualStyle || e.Category == UserPreferenceCategory.Color) {
                s_windowsTheme = FetchWindowsTheme();
            }
        }

        /// <summary>
        /// Every property is a one-line forward to FromType with the matching enum member. A caller
        /// that reads one after a theme change gets the new color with no extra refresh step.
        /// </summary>
        public static Color ExpressTaskPanelSpecialHeaderGradientBegin { get { return ThemeComponentColors.FromType(ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientBegin); } }
        public static Color ExpressTaskPanelSpecialHeaderGradientEnd { get { return ThemeComponentColors.FromType(ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientEnd); } }
        public static Color ExpressTaskPanelStandardHeaderGradientBegin { get { return ThemeComponentColors.FromType(ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin); } }
        public static Color ExpressTaskPanelStandardHeaderGradientEnd { get { return ThemeComponentColors.FromType(ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd); } }
        public static Color ExpressTaskPanelGradientBegin { get { return ThemeComponentColors.FromType(ThemeComponentColorType.ExpressTaskPanelGradientBegin); } }
        public static Color ExpressTaskPanelGradientEnd { get { return ThemeComponentColors.FromType(ThemeComponentColorType.ExpressTaskPanelGradientEnd); } }
        public static Color ExpressSidePanelGradientBegin { get { return ThemeComponentColors.FromType(ThemeComponentColorType.ExpressSidePanelGradientBegin); } }
        public static Color ExpressSidePanelGradientEnd { get { return ThemeComponentColors.FromType(ThemeComponentColorType.ExpressSidePanelGradientEnd); } }
        public static Color ExpressSidePanelHeaderGradientBegin { get { return ThemeComponentColors.FromType(ThemeComponentColorType.ExpressSidePanelHeaderGradientBegin); } }
        public static Color ExpressSidePanelHeaderGradientEnd { get { return ThemeComponentColors.FromType(ThemeComponentColorType.ExpressSidePanelHeaderGradientEnd); } }
        public static Color ExpressAutoHideHeaderGradientBegin { get { return ThemeComponentColors.FromType(ThemeComponentColorType.ExpressAutoHideHeaderGradientBegin); } }
        public static Color ExpressAutoHideHeaderGradientEnd { get { return ThemeComponentColors.FromType(ThemeComponentColorType.ExpressAutoHideHeaderGradientEnd); } }
        public static Color ExpressPanelContainer { get { return ThemeComponentColors.FromType(ThemeComponentColorType.ExpressPanelContainer); } }
        public static Color ExpressPageContainer { get { return ThemeComponentColors.FromType(ThemeComponentColorType.ExpressPageContainer); } }
        /// <summary>
        /// The Office2003 group forwards to entries of FromType that ignore the detected theme and
        /// return the ProfessionalColors value of the same name.
        /// </summary>
        public static Color Office2003MenuBorder { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003MenuBorder); } }
        public static Color Office2003MenuItemBorder { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003MenuItemBorder); } }
        public static Color Office2003MenuStripGradientBegin { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003MenuStripGradientBegin); } }
        public static Color Office2003MenuStripGradientEnd { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003MenuStripGradientEnd); } }
        public static Color Office2003ToolStripBorder { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003ToolStripBorder); } }
        public static Color Office2003ToolStripGradientBegin { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003ToolStripGradientBegin); } }
        public static Color Office2003ToolStripGradientMiddle { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003ToolStripGradientMiddle); } }
        public static Color Office2003ToolStripGradientEnd { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003ToolStripGradientEnd); } }
        public static Color Office2003OverflowButtonGradientBegin { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003OverflowButtonGradientBegin); } }
        public static Color Office2003OverflowButtonGradientMiddle { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003OverflowButtonGradientMiddle); } }
        public static Color Office2003OverflowButtonGradientEnd { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003OverflowButtonGradientEnd); } }
        public static Color Office2003ButtonSelectedBorder { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003ButtonSelectedBorder); } }
        public static Color Office2003ButtonSelectedGradientBegin { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003ButtonSelectedGradientBegin); } }
        public static Color Office2003ButtonSelectedGradientMiddle { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003ButtonSelectedGradientMiddle); } }
        public static Color Office2003ButtonSelectedGradientEnd { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003ButtonSelectedGradientEnd); } }
        public static Color Office2003ButtonPressedBorder { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003ButtonPressedBorder); } }
        public static Color Office2003ButtonPressedGradientBegin { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003ButtonPressedGradientBegin); } }
        public static Color Office2003ButtonPressedGradientMiddle { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003ButtonPressedGradientMiddle); } }
        public static Color Office2003ButtonPressedGradientEnd { get { return ThemeComponentColors.FromType(ThemeComponentColorType.Office2003ButtonPressedGradientEnd); } }

        /// <summary>
        /// A switch maps each enum member to a color; most Express cases then branch on
        /// s_windowsTheme. Custom throws ArgumentException and any member without a case throws
        /// NotImplementedException, so adding an enum member without a case here fails at the first
        /// call.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1505:AvoidUnmaintainableCode")]
        public static Color FromType(ThemeComponentColorType componentColorType) {
            switch (componentColorType) {
                // The checks are ordered Aero, XpSilver, then any other non-Classic theme, which
                // leaves XpBlue and XpOlive, and finally Classic. For example, XpOlive is not
                // Aero, not XpSilver and not Classic, so it returns
                // ProfessionalColors.OverflowButtonGradientMiddle.
                case ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientBegin:
                    if (s_windowsTheme == WindowsTheme.Aero) { return SystemColors.GradientActiveCaption; }
                    else if (s_windowsTheme == WindowsTheme.XpSilver) { return ProfessionalColors.ToolStripGradientMiddle; }
                    else if (s_windowsTheme != WindowsTheme.Classic) { return ProfessionalColors.OverflowButtonGradientMiddle; }
                    else { return SystemColors.ControlDark; }
                case ThemeComponentColorType.ExpressTaskPanelSpecialHeaderGradientEnd:
                    // Uses the same theme ordering as the Begin case above, so each theme's begin
                    // and end colors come from the same family (caption, tool strip, overflow
                    // button or control shades).
                    if (s_windowsTheme == WindowsTheme.Aero) { return SystemColors.ActiveCaption; }
                    else if (s_windowsTheme == WindowsTheme.XpSilver) { return ProfessionalColors.ToolStripGradientEnd; }
                    else if (s_windowsTheme != WindowsTheme.Classic) { return ProfessionalColors.OverflowButtonGradientEnd; }
                    else { return SystemColors.ControlDarkDark; }
                case ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientBegin:
                    // For Aero, FromArgb with three arguments builds a fully opaque fixed color
                    // instead of a system color, so it does not follow the user's color settings.
                    if (s_windowsTheme == WindowsTheme.Aero) { return Color.FromArgb(227, 244, 252); }
                    else if (s_windowsTheme == WindowsTheme.XpSilver) { return ProfessionalColors.ToolStripGradientBegin; }
                    else if (s_windowsTheme != WindowsTheme.Classic) { return SystemColors.GradientActiveCaption; }
                    else { return SystemColors.Control; }
                case ThemeComponentColorType.ExpressTaskPanelStandardHeaderGradientEnd:
                    if (s_windowsTheme == WindowsTheme.Aero) { return Color.FromArgb(139, 223, 254); }
                    else if (s_windowsTheme == WindowsTheme.XpSilver) { return ProfessionalColors.ToolStripGradientMiddle; }
                    else if (s_windowsTheme != WindowsTheme.Classic) { return SystemColors.ActiveCaption; }
                    else { return SystemColors.ControlDark; }
                // This is the one Express case that ignores the theme, so every task panel
                // gradient starts at white.
                case ThemeComponentColorType.ExpressTaskPanelGradientBegin:
                    return Color.White;
                case ThemeComponentColorType.ExpressTaskPanelGradientEnd:
                    // Aero and XpBlue return the same RGB value. XpOlive and XpSilver share
                    // Control, and Classic reaches the final else and gets ControlLight.
                    if (s_windowsTheme == WindowsTheme.Aero) { return Color.FromArgb(220, 231, 245); }
                    else if (s_windowsTheme == WindowsTheme.XpBlue) { return Color.FromArgb(220, 231, 245); }
                    else if (s_windowsTheme == WindowsTheme.XpOlive || s_windowsTheme == WindowsTheme.XpSilver) { return SystemColors.Control; }
                    else { return SystemColors.ControlLight; }
                // Only Aero and XpSilver are singled out, so Classic, XpBlue and XpOlive all share
                // ControlLightLight.
                case ThemeComponentColorType.ExpressSidePanelGradientBegin:
                    if (s_windowsTheme == WindowsTheme.Aero) { return Color.FromArgb(247, 251, 255); }
                    else if (s_windowsTheme == WindowsTheme.XpSilver) { return SystemColors.Control; }
                    else { return SystemColors.ControlLightLight; }
                case ThemeComponentColorType.ExpressSidePanelGradientEnd:
                    // Unlike most entries here, Classic does not get a SystemColors value. It
                    // falls into the last branch together with XpBlue and XpOlive and gets
                    // ProfessionalColors.MenuStripGradientBegin.
                    if (s_windowsTheme == WindowsTheme.Aero) { return Color.FromArgb(227, 244, 252); }
                    else if (s_windowsTheme == WindowsTheme.XpSilver) { return SystemColors.ControlDark; }
                    else { return ProfessionalColors.MenuStripGradientBegin; }
                // The branches and results are identical to
                // ExpressTaskPanelSpecialHeaderGradientBegin, and the End case below likewise
                // matches the special header End case. Editing one pair without the other makes
                // the two headers diverge.
                case ThemeComponentColorType.ExpressSidePanelHeaderGradientBegin:
                    if (s_windowsTheme == WindowsTheme.Aero) { return SystemColors.GradientActiveCaption; }
                    else if (s_windowsTheme == WindowsTheme.XpSilver) { return ProfessionalColors.ToolStripGradientMiddle; }
                    else if (s_windowsTheme != WindowsTheme.Classic) { return ProfessionalColors.OverflowButtonGradientMiddle; }
                    else { return SystemColors.ControlDark; }
                case ThemeComponentColorType.ExpressSidePanelHeaderGradientEnd:
                    if (s_windowsTheme == WindowsTheme.Aero) { return SystemColors.ActiveCaption; }
                    else if (s_windowsTheme == WindowsTheme.XpSilver) { return ProfessionalColors.ToolStripGradientEnd; }
                    else if (s_windowsTheme != WindowsTheme.Classic) { return ProfessionalColors.OverflowButtonGradientEnd; }
                    else { return SystemColors.ControlDarkDark; }
                // Only Aero is distinguished. Every other theme, Classic included, takes the
                // pressed-button gradient from ProfessionalColors.
                case ThemeComponentColorType.ExpressAutoHideHeaderGradientBegin:
                    if (s_windowsTheme == WindowsTheme.Aero) { return Color.FromArgb(243, 233, 141); }
                    else { return ProfessionalColors.ButtonPressedGradientBegin; }
                case ThemeComponentColorType.ExpressAutoHideHeaderGradientEnd:
                    // Pairs with the Begin case above: Aero gets a fixed opaque color, and the
                    // rest get the end of the same pressed-button gradient.
                    if (s_windowsTheme == WindowsTheme.Aero) { return Color.FromArgb(245, 187, 86); }
                    else { return ProfessionalColors.ButtonPressedGradientEnd; }
                // Theme-independent; the panel container always matches the middle of the tool
                // strip gradient.
                case ThemeComponentColorType.ExpressPanelContainer:
                    return ProfessionalColors.ToolStripGradientMiddle;
                case ThemeComponentColorType.ExpressPageContainer:
                    // Here Classic is reached only by the final else, because XpBlue and XpOlive
                    // are tested explicitly. Classic gets AppWorkspace.
                    if (s_windowsTheme == WindowsTheme.Aero) { return Color.FromArgb(227, 244, 252); }
                    else if (s_windowsTheme == WindowsTheme.XpSilver) { return SystemColors.ControlDark; }
                    else if (s_windowsTheme == WindowsTheme.XpBlue || s_windowsTheme == WindowsTheme.XpOlive) { return ProfessionalColors.MenuStripGradientBegin; }
                    else { return SystemColors.AppWorkspace; }
                // From here down, each Office2003 member returns the ProfessionalColors property
                // of the same name, with no theme check.
                case ThemeComponentColorType.Office2003MenuBorder:
                    return ProfessionalColors.MenuBorder;
                case ThemeComponentColorType.Office2003MenuItemBorder:
                    return ProfessionalColors.MenuItemBorder;
                case ThemeComponentColorType.Office2003MenuStripGradientBegin:
                    return ProfessionalColors.MenuStripGradientBegin;
                case ThemeComponentColorType.Office2003MenuStripGradientEnd:
                    return ProfessionalColors.MenuStripGradientEnd;
                case ThemeComponentColorType.Office2003ToolStripBorder:
                    return ProfessionalColors.ToolStripBorder;
                case ThemeComponentColorType.Office2003ToolStripGradientBegin:
                    return ProfessionalColors.ToolStripGradientBegin;
                case ThemeComponentColorType.Office2003ToolStripGradientMiddle:
                    return ProfessionalColors.ToolStripGradientMiddle;
                case ThemeComponentColorType.Office2003ToolStripGradientEnd:
                    return ProfessionalColors.ToolStripGradientEnd;
                case ThemeComponentColorType.Office2003OverflowButtonGradientBegin:
                    return ProfessionalColors.OverflowButtonGradientBegin;
                case ThemeComponentColorType.Office2003OverflowButtonGradientMiddle:
                    return ProfessionalColors.OverflowButtonGradientMiddle;
                case ThemeComponentColorType.Office2003OverflowButtonGradientEnd:
                    return ProfessionalColors.OverflowButtonGradientEnd;
                case ThemeComponentColorType.Office2003ButtonSelectedBorder:
                    return ProfessionalColors.ButtonSelectedBorder;
                case ThemeComponentColorType.Office2003ButtonSelectedGradientBegin:
                    return ProfessionalColors.ButtonSelectedGradientBegin;
                case ThemeComponentColorType.Office2003ButtonSelectedGradientMiddle:
                    return ProfessionalColors.ButtonSelectedGradientMiddle;
                case ThemeComponentColorType.Office2003ButtonSelectedGradientEnd:
                    return ProfessionalColors.ButtonSelectedGradientEnd;
                case ThemeComponentColorType.Office2003ButtonPressedBorder:
                    return ProfessionalColors.ButtonPressedBorder;
                case ThemeComponentColorType.Office2003ButtonPressedGradientBegin:
                    return ProfessionalColors.ButtonPressedGradientBegin;
                case ThemeComponentColorType.Office2003ButtonPressedGradientMiddle:
                    return ProfessionalColors.ButtonPressedGradientMiddle;
                case ThemeComponentColorType.Office2003ButtonPressedGradientEnd:
                    return ProfessionalColors.ButtonPressedGradientEnd;
                // Custom has no color of its own to return, so asking for it is rejected as a bad
                // argument naming the componentColorType parameter.
                case ThemeComponentColorType.Custom:
                    throw new ArgumentException("You cannot fetch a color ThemeComponentColorType.Custom.", "componentColorType");
                // This also catches integers cast to the enum that match no member. Enum.GetName
                // returns null for those, so the message becomes the value's ToString followed by
                // a dot, for example "999.".
                default:
                    throw new NotImplementedException(componentColorType.ToString() + "." + Enum.GetName(componentColorType.GetType(), componentColorType));
            }
        }


        /// <summary>
        /// Called only from the s_hasSubscribedToEvents initializer. It returns a bool solely so
        /// that it can initialize that field. The handler is not removed anywhere in this class.
        /// </summary>
        private static bool SubscribeToSystemEvents() {
            SystemEvents.UserPreferenceChanged += new UserPreferenceChangedEventHandler(SystemEvents_UserPreferenceChanged);
            return true;
        }

        /// <summary>
        /// Theme detection works on three VisualStyleInformation values. Styles that are enabled
        /// but match neither "Aero" nor "Windows XP" with a known scheme are reported as Classic.
        /// </summary>
        private static WindowsTheme FetchWindowsTheme() {
            WindowsTheme theme = WindowsTheme.Classic;
            // All three values are read up front, before any branching, even though the name and
            // color scheme matter only when visual styles are enabled.
            bool isEnabledByUser = VisualStyleInformation.IsEnabledByUser;
            string displayName = VisualStyleInformation.DisplayName;
            string colorScheme = VisualStyleInformation.ColorScheme;

            theme = WindowsTheme.Classic;
            if (isEnabledByUser) {
                // string.Contains is an ordinal, case-sensitive substring test. Aero is tested
                // before XP, so a display name containing "Aero" yields Aero whatever the color
                // scheme says.
                if (displayName.Contains("Aero")) {
                    theme = WindowsTheme.Aero;
                }
                else if (displayName.Contains("Windows XP")) {
                    // An XP display name combined with any scheme string other than these three
                    // leaves theme at Classic. The scheme must match exactly, including case,
                    // because the comparison uses ==.
                    if (colorScheme == "NormalColor") { theme = WindowsTheme.XpBlue; }
                    else if (colorScheme == "HomeStead") { theme = WindowsTheme.XpOlive; }
                    else if (colorScheme == "Metallic") { theme = WindowsTheme.XpSilver; }
                }
            }
            // The caller stores this in s_windowsTheme; FetchWindowsTheme itself keeps no state.
            return theme;
        }
    }


}
