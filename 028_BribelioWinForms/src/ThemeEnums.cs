using System;

namespace Bribelio.WinForms
{
    /// <summary>How a <see cref="FillFormat"/> fills its area.</summary>
    public enum FillStyle
    {
        /// <summary>Nothing is painted.</summary>
        None,
        /// <summary>One colour.</summary>
        Solid,
        /// <summary>A linear gradient from the start to the end colour.</summary>
        LinearGradient
    }

    /// <summary>Border drawn around a panel by <see cref="DrawingServices.DrawPanel"/>.</summary>
    public enum PanelBorderStyle
    {
        None,
        Solid,
        Etched,
        /// <summary>All four corners rounded.</summary>
        Rounded,
        /// <summary>Top corners rounded, bottom corners square.</summary>
        RoundedTab
    }

    /// <summary>Preset fill and border of a <see cref="PanelTheme"/>.</summary>
    public enum PanelThemeStyle
    {
        /// <summary>Fill and border set one by one.</summary>
        Custom,
        ClassicLight,
        ClassicEtched,
        Tooltip,
        ExpressSidePanel,
        ExpressHeaderBar,
        WindowsXPSidePanel
    }

    /// <summary>Preset look of a <see cref="TaskPanelTheme"/>.</summary>
    public enum TaskPanelThemeStyle
    {
        /// <summary>Look set property by property.</summary>
        Custom,
        ExpressStandard,
        ExpressSpecial,
        ExpressNote,
        TransparentSpecial,
        WindowsXPStandard,
        WindowsXPSpecial,
        ClassicLight,
        ClassicDark,
        ClassicEtched,
        HeaderOnlyLight,
        HeaderOnlyDark
    }

    /// <summary>A colour that follows the current Windows theme, resolved by
    /// <see cref="ThemeComponentColors.FromType"/>.</summary>
    public enum ThemeComponentColorType
    {
        /// <summary>No theme colour: the explicit colour is used.</summary>
        Undefined,
        /// <summary>A caller-supplied colour; it cannot be fetched.</summary>
        Custom,
        ExpressTaskPanelSpecialHeaderGradientBegin,
        ExpressTaskPanelSpecialHeaderGradientEnd,
        ExpressTaskPanelStandardHeaderGradientBegin,
        ExpressTaskPanelStandardHeaderGradientEnd,
        ExpressTaskPanelGradientBegin,
        ExpressTaskPanelGradientEnd,
        ExpressSidePanelGradientBegin,
        ExpressSidePanelGradientEnd,
        ExpressSidePanelHeaderGradientBegin,
        ExpressSidePanelHeaderGradientEnd,
        ExpressAutoHideHeaderGradientBegin,
        ExpressAutoHideHeaderGradientEnd,
        ExpressPanelContainer,
        ExpressPageContainer,
        Office2003MenuBorder,
        Office2003MenuItemBorder,
        Office2003MenuStripGradientBegin,
        Office2003MenuStripGradientEnd,
        Office2003ToolStripBorder,
        Office2003ToolStripGradientBegin,
        Office2003ToolStripGradientMiddle,
        Office2003ToolStripGradientEnd,
        Office2003OverflowButtonGradientBegin,
        Office2003OverflowButtonGradientMiddle,
        Office2003OverflowButtonGradientEnd,
        Office2003ButtonSelectedBorder,
        Office2003ButtonSelectedGradientBegin,
        Office2003ButtonSelectedGradientMiddle,
        Office2003ButtonSelectedGradientEnd,
        Office2003ButtonPressedBorder,
        Office2003ButtonPressedGradientBegin,
        Office2003ButtonPressedGradientMiddle,
        Office2003ButtonPressedGradientEnd
    }

    /// <summary>Renderer a <see cref="ToolStripExtender"/> puts on its ToolStrip.</summary>
    public enum ToolStripOverrideRenderMode
    {
        /// <summary>The ToolStrip keeps the manager's renderer.</summary>
        None,
        Express2006
    }

    /// <summary>Where a <see cref="FontController"/> takes its font from.</summary>
    public enum FontSource
    {
        /// <summary>The system's message box font (the Windows UI font).</summary>
        MessageBoxFont,
        /// <summary>The Windows Forms default font (Control.DefaultFont).</summary>
        WinFormsDefault
    }

    /// <summary>How a <see cref="ListViewExtender"/> groups the ListView's items by its
    /// AutoGroupColumn.</summary>
    public enum ListViewAutoGroupStyle
    {
        None,
        /// <summary>One group per distinct text in the column.</summary>
        ColumnText,
        /// <summary>One group per first letter of the column's text.</summary>
        Alphabetical,
        // Names the client uses for grouping by the column's text
        ColumnValues = ColumnText,
        FromColumnIndex = ColumnText,
        SortColumnOnly = ColumnText
    }
}
