// Stand-in for VS2005Theme of the DockPanelSuite VS2005 theme package, which no registry serves.
// DockPanelSuite 3.1.1 shows docked content only with a theme whose factories draw the pane strips,
// captions and auto-hide tabs. Written from the client (018 FormMain): the theme takes the
// designer's DockPanelSkin and draws plain tabs, captions (with an auto-hide pin) and auto-hide tabs
// in its colours and fonts, and lays out the window auto-hidden panes slide out in; the factories
// that need nothing of a theme (panes, splitters, dock and float windows, drag indicators and
// outline) are the library's defaults.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace WeifenLuo.WinFormsUI.Docking
{
    public class VS2005Theme : ThemeBase
    {
        public VS2005Theme() : this(new DockPanelSkin())
        {
        }

        public VS2005Theme(DockPanelSkin skin)
        {
            Skin = skin;

            // The defaults are those a DockPanel starts with.
            DockPanelExtender defaults;
            using (var panel = new DockPanel())
                defaults = panel.Theme.Extender;
            Extender.DockPaneFactory = defaults.DockPaneFactory;
            Extender.FloatWindowFactory = defaults.FloatWindowFactory;
            Extender.DockWindowFactory = defaults.DockWindowFactory;
            Extender.DockPaneSplitterControlFactory = defaults.DockPaneSplitterControlFactory;
            Extender.WindowSplitterControlFactory = defaults.WindowSplitterControlFactory;
            Extender.DockIndicatorFactory = defaults.DockIndicatorFactory;
            Extender.DockOutlineFactory = defaults.DockOutlineFactory;
            Extender.PaneIndicatorFactory = defaults.PaneIndicatorFactory;
            Extender.PanelIndicatorFactory = defaults.PanelIndicatorFactory;

            // The pane strips, captions and auto-hide tabs made here are plain rectangles in the
            // skin's colours; the library's VS2005 theme draws them in Visual Studio 2005 style
            // and adds close, options and window-list buttons.
            Extender.DockPaneStripFactory = new Factory(this);
            Extender.DockPaneCaptionFactory = new Factory(this);
            Extender.AutoHideStripFactory = new Factory(this);
            Extender.AutoHideWindowFactory = new Factory(this);
        }

        private sealed class Factory : DockPanelExtender.IDockPaneStripFactory, DockPanelExtender.IDockPaneCaptionFactory, DockPanelExtender.IAutoHideStripFactory, DockPanelExtender.IAutoHideWindowFactory
        {
            private readonly VS2005Theme m_theme;

            public Factory(VS2005Theme theme)
            {
                m_theme = theme;
            }

            public DockPaneStripBase CreateDockPaneStrip(DockPane pane) => new PaneStrip(pane, m_theme.Skin);

            public DockPaneCaptionBase CreateDockPaneCaption(DockPane pane) => new PaneCaption(pane, m_theme.Skin);

            public AutoHideStripBase CreateAutoHideStrip(DockPanel panel) => new AutoHideStrip(panel, m_theme.Skin);

            public DockPanel.AutoHideWindowControl CreateAutoHideWindow(DockPanel panel) => new AutoHideWindow(panel);
        }

        /// <summary>The window an auto-hidden pane slides out in: the active pane fills it beside a splitter on the inner edge.</summary>
        private sealed class AutoHideWindow : DockPanel.AutoHideWindowControl
        {
            public AutoHideWindow(DockPanel panel) : base(panel)
            {
            }

            protected override void OnLayout(LayoutEventArgs levent)
            {
                DockPadding.All = 0;
                if (DockState == DockState.DockLeftAutoHide)
                    m_splitter.Dock = DockStyle.Right;
                else if (DockState == DockState.DockRightAutoHide)
                    m_splitter.Dock = DockStyle.Left;
                else if (DockState == DockState.DockTopAutoHide)
                    m_splitter.Dock = DockStyle.Bottom;
                else if (DockState == DockState.DockBottomAutoHide)
                    m_splitter.Dock = DockStyle.Top;

                Rectangle displaying = DisplayingRectangle;
                var hidden = new Rectangle(-displaying.Width, displaying.Y, displaying.Width, displaying.Height);
                foreach (Control control in Controls)
                {
                    var pane = control as DockPane;
                    if (pane != null)
                        pane.Bounds = pane == ActivePane ? displaying : hidden;
                }
                base.OnLayout(levent);
            }
        }

        internal static void Fill(Graphics g, Rectangle rect, DockPanelGradient gradient)
        {
            if (rect.Width <= 0 || rect.Height <= 0)
                return;
            using (var brush = new LinearGradientBrush(rect, gradient.StartColor, gradient.EndColor, gradient.LinearGradientMode))
                g.FillRectangle(brush, rect);
        }

        /// <summary>The tab row of a pane: document tabs always, tool-window tabs when the pane holds more than one.</summary>
        private sealed class PaneStrip : DockPaneStripBase
        {
            private const int TabPadding = 8;
            private readonly DockPanelSkin m_skin;

            public PaneStrip(DockPane pane, DockPanelSkin skin) : base(pane)
            {
                m_skin = skin;
                SetStyle(ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            }

            private Font TextFont => m_skin.DockPaneStripSkin.TextFont ?? SystemFonts.DefaultFont;

            private DockPaneStripGradient Gradient => Appearance == DockPane.AppearanceStyle.Document
                ? m_skin.DockPaneStripSkin.DocumentGradient
                : m_skin.DockPaneStripSkin.ToolWindowGradient;

            protected override int MeasureHeight()
            {
                if (Appearance == DockPane.AppearanceStyle.ToolWindow && Tabs.Count <= 1)
                    return 0;
                return TextFont.Height + TabPadding;
            }

            /// <summary>
            /// Only repaints: document tabs are never scrolled to bring this content into view,
            /// unlike the library's VS2005 strip.
            /// </summary>
            protected override void EnsureTabVisible(IDockContent content)
            {
                Invalidate();
            }

            protected override Rectangle GetTabBounds(Tab tab)
            {
                int x = 2;
                // Tabs sit side by side at their full text width with nothing for overflow, so
                // tabs past the right edge are cut off, whereas the library's strip shrinks
                // tool-window tabs and scrolls document tabs.
                for (int i = 0; i < Tabs.Count; i++)
                {
                    int width = TextRenderer.MeasureText(Tabs[i].Content.DockHandler.TabText ?? string.Empty, TextFont).Width + 2 * TabPadding;
                    if (Tabs[i] == tab)
                        return new Rectangle(x, Appearance == DockPane.AppearanceStyle.Document ? 2 : 0, width, Height - 2);
                    x += width;
                }
                return Rectangle.Empty;
            }

            protected override int HitTest(Point point)
            {
                for (int i = 0; i < Tabs.Count; i++)
                    if (GetTabBounds(Tabs[i]).Contains(point))
                        return i;
                return -1;
            }

            public override GraphicsPath GetOutline(int index)
            {
                var path = new GraphicsPath();
                path.AddRectangle(RectangleToScreen(GetTabBounds(Tabs[index])));
                return path;
            }

            protected override void OnRefreshChanges()
            {
                Invalidate();
            }

            protected override void OnPaint(PaintEventArgs e)
            {
                DockPaneStripGradient gradient = Gradient;
                Fill(e.Graphics, ClientRectangle, gradient.DockStripGradient);
                for (int i = 0; i < Tabs.Count; i++)
                {
                    Rectangle rect = GetTabBounds(Tabs[i]);
                    TabGradient tabGradient = Tabs[i].Content == DockPane.ActiveContent ? gradient.ActiveTabGradient : gradient.InactiveTabGradient;
                    Fill(e.Graphics, rect, tabGradient);
                    e.Graphics.DrawRectangle(SystemPens.ControlDark, rect.X, rect.Y, rect.Width - 1, rect.Height - 1);
                    TextRenderer.DrawText(e.Graphics, Tabs[i].Content.DockHandler.TabText, TextFont, rect, tabGradient.TextColor,
                        TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis);
                }
            }
        }

        /// <summary>The caption of a tool-window pane: its text and a pin that switches auto-hide on and off.</summary>
        private sealed class PaneCaption : DockPaneCaptionBase
        {
            private readonly DockPanelSkin m_skin;

            public PaneCaption(DockPane pane, DockPanelSkin skin) : base(pane)
            {
                m_skin = skin;
                SetStyle(ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            }

            private Font TextFont => m_skin.DockPaneStripSkin.TextFont ?? SystemFonts.DefaultFont;

            private Rectangle PinBounds => new Rectangle(Width - Height, 0, Height, Height);

            protected override int MeasureHeight()
            {
                return TextFont.Height + 6;
            }

            protected override void OnRefreshChanges()
            {
                Invalidate();
            }

            /// <summary>
            /// Only the pin is drawn and only the pin reacts to clicks (see OnMouseUp); this
            /// caption has no close or options button, unlike the library's VS2005 caption.
            /// </summary>
            protected override void OnPaint(PaintEventArgs e)
            {
                DockPaneStripToolWindowGradient gradient = m_skin.DockPaneStripSkin.ToolWindowGradient;
                TabGradient caption = DockPane.IsActivated ? gradient.ActiveCaptionGradient : gradient.InactiveCaptionGradient;
                Fill(e.Graphics, ClientRectangle, caption);
                var textBounds = new Rectangle(4, 0, Width - Height - 4, Height);
                TextRenderer.DrawText(e.Graphics, DockPane.CaptionText, TextFont, textBounds, caption.TextColor,
                    TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis);

                // The pin: upright when docked, lying when auto-hidden.
                Rectangle pin = PinBounds;
                pin.Inflate(-Height / 4, -Height / 4);
                using (var pen = new Pen(caption.TextColor))
                {
                    if (DockHelperIsAutoHide(DockPane.DockState))
                    {
                        e.Graphics.DrawRectangle(pen, pin.X + pin.Width / 3, pin.Y + pin.Height / 4, pin.Width * 2 / 3, pin.Height / 2);
                        e.Graphics.DrawLine(pen, pin.X, pin.Y + pin.Height / 2, pin.X + pin.Width / 3, pin.Y + pin.Height / 2);
                    }
                    else
                    {
                        e.Graphics.DrawRectangle(pen, pin.X + pin.Width / 4, pin.Y, pin.Width / 2, pin.Height * 2 / 3);
                        e.Graphics.DrawLine(pen, pin.X + pin.Width / 2, pin.Y + pin.Height * 2 / 3, pin.X + pin.Width / 2, pin.Bottom);
                    }
                }
            }

            protected override void OnMouseUp(MouseEventArgs e)
            {
                if (e.Button == MouseButtons.Left && PinBounds.Contains(e.Location))
                {
                    DockState state = ToggleAutoHide(DockPane.DockState);
                    if (state != DockPane.DockState && DockPane.IsDockStateValid(state))
                    {
                        if (DockHelperIsAutoHide(DockPane.DockState))
                            DockPane.DockPanel.ActiveAutoHideContent = null;
                        DockPane.DockState = state;
                    }
                    return;
                }
                base.OnMouseUp(e);
            }

            private static DockState ToggleAutoHide(DockState state)
            {
                switch (state)
                {
                    case DockState.DockLeft: return DockState.DockLeftAutoHide;
                    case DockState.DockRight: return DockState.DockRightAutoHide;
                    case DockState.DockTop: return DockState.DockTopAutoHide;
                    case DockState.DockBottom: return DockState.DockBottomAutoHide;
                    case DockState.DockLeftAutoHide: return DockState.DockLeft;
                    case DockState.DockRightAutoHide: return DockState.DockRight;
                    case DockState.DockTopAutoHide: return DockState.DockTop;
                    case DockState.DockBottomAutoHide: return DockState.DockBottom;
                    default: return state;
                }
            }
        }

        internal static bool DockHelperIsAutoHide(DockState state) =>
            state == DockState.DockLeftAutoHide || state == DockState.DockRightAutoHide ||
            state == DockState.DockTopAutoHide || state == DockState.DockBottomAutoHide;

        /// <summary>The tabs of auto-hidden panes along the edges of the dock panel; left and right ones run vertically.</summary>
        private sealed class AutoHideStrip : AutoHideStripBase
        {
            private const int TabPadding = 8;
            private readonly DockPanelSkin m_skin;

            public AutoHideStrip(DockPanel panel, DockPanelSkin skin) : base(panel)
            {
                m_skin = skin;
                SetStyle(ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            }

            private Font TextFont => m_skin.AutoHideStripSkin.TextFont ?? SystemFonts.DefaultFont;

            protected override int MeasureHeight()
            {
                return TextFont.Height + TabPadding;
            }

            /// <summary>Every tab with its bounds and whether it lies along a vertical (left or right) strip.</summary>
            private IEnumerable<KeyValuePair<Tab, Rectangle>> Layout(out bool[] vertical)
            {
                var tabs = new List<KeyValuePair<Tab, Rectangle>>();
                var flags = new List<bool>();
                foreach (DockState state in new[] { DockState.DockLeftAutoHide, DockState.DockRightAutoHide, DockState.DockTopAutoHide, DockState.DockBottomAutoHide })
                {
                    Rectangle strip = GetTabStripRectangle(state);
                    bool isVertical = state == DockState.DockLeftAutoHide || state == DockState.DockRightAutoHide;
                    int offset = 0;
                    PaneCollection panes = GetPanes(state);
                    for (int p = 0; p < panes.Count; p++)
                    {
                        for (int t = 0; t < panes[p].AutoHideTabs.Count; t++)
                        {
                            Tab tab = panes[p].AutoHideTabs[t];
                            int length = TextRenderer.MeasureText(tab.Content.DockHandler.TabText ?? string.Empty, TextFont).Width + 2 * TabPadding;
                            Rectangle rect = isVertical
                                ? new Rectangle(strip.X, strip.Y + offset, strip.Width, length)
                                : new Rectangle(strip.X + offset, strip.Y, length, strip.Height);
                            tabs.Add(new KeyValuePair<Tab, Rectangle>(tab, rect));
                            flags.Add(isVertical);
                            offset += length + 2;
                        }
                        offset += TabPadding;
                    }
                }
                vertical = flags.ToArray();
                return tabs;
            }

            protected override Rectangle GetTabBounds(Tab tab)
            {
                foreach (var item in Layout(out _))
                    if (item.Key == tab)
                        return item.Value;
                return Rectangle.Empty;
            }

            protected override IDockContent HitTest(Point point)
            {
                foreach (var item in Layout(out _))
                    if (item.Value.Contains(point))
                        return item.Key.Content;
                return null;
            }

            protected override void OnRefreshChanges()
            {
                Invalidate();
            }

            // The strip spans the whole dock panel and is cut to its edges by a window region,
            // which Mono's X11 windows ignore: kept behind the dock windows, it covers only the
            // edges they leave free.
            protected override void OnLayout(LayoutEventArgs levent)
            {
                base.OnLayout(levent);
                if (Parent != null && Parent.Controls.GetChildIndex(this) != Parent.Controls.Count - 1)
                    SendToBack();
            }

            protected override void OnPaint(PaintEventArgs e)
            {
                AutoHideStripSkin skin = m_skin.AutoHideStripSkin;
                Fill(e.Graphics, ClientRectangle, skin.DockStripGradient);
                bool[] vertical;
                var tabs = new List<KeyValuePair<Tab, Rectangle>>(Layout(out vertical));
                for (int i = 0; i < tabs.Count; i++)
                {
                    Rectangle rect = tabs[i].Value;
                    Fill(e.Graphics, rect, skin.TabGradient);
                    e.Graphics.DrawRectangle(SystemPens.ControlDark, rect.X, rect.Y, rect.Width - 1, rect.Height - 1);
                    string text = tabs[i].Key.Content.DockHandler.TabText;
                    if (!vertical[i])
                    {
                        TextRenderer.DrawText(e.Graphics, text, TextFont, rect, skin.TabGradient.TextColor,
                            TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine);
                        continue;
                    }
                    // Vertical tabs read top to bottom.
                    GraphicsState saved = e.Graphics.Save();
                    e.Graphics.TranslateTransform(rect.Right, rect.Y);
                    e.Graphics.RotateTransform(90);
                    using (var brush = new SolidBrush(skin.TabGradient.TextColor))
                    using (var format = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
                        e.Graphics.DrawString(text, TextFont, brush, new RectangleF(0, 0, rect.Height, rect.Width), format);
                    e.Graphics.Restore(saved);
                }
            }
        }
    }
}
