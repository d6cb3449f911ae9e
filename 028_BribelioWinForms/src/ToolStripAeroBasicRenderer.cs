/*
 * Replaces the system look of tool strips with fixed-colour gradients and etched lines whenever
 * the user has visual styles turned on, and hands drawing back to ToolStripSystemRenderer when
 * they are off. Most overrides branch on the concrete type of e.ToolStrip: MenuStrip, StatusStrip,
 * drop-down and context menus, and a plain ToolStrip matched by exact type, so its subclasses fall
 * through to the base renderer. Several overrides choose a lighter or darker system pen according
 * to whether the visual style's display name contains "AERO". The drop-down highlight outlines its
 * gradient with the private DrawRoundedRectangle helper, and status label backgrounds are painted
 * without the visual-style check.
 */
using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;

namespace Bribelio.WinForms
{
   /// <summary>A ToolStripRenderer that renders Professional mode with an Aero Basic flavor.</summary>
   [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Renderer")]
   public class ToolStripAeroBasicRenderer : ToolStripSystemRenderer
   {
      #region ToolStripRenderer

      /// <summary>Renders the background of a ToolStrip.</summary>
      /// <param name="e">A ToolStripRenderEventArgs that contains the event data.</param>
      protected override void OnRenderToolStripBackground(ToolStripRenderEventArgs e)
      {
         // With visual styles off, the system renderer draws everything; the same guard opens most
         // overrides below.
         if (!VisualStyleInformation.IsEnabledByUser)
         {
            base.OnRenderToolStripBackground(e);
            return;
         }

         if ((e.ToolStrip is MenuStrip) || (e.ToolStrip is StatusStrip))
         {
            Color Color1 = Color.White;
            Color Color2 = Color.FromArgb(255, 229, 234, 245);
            Color Color3 = Color.FromArgb(255, 212, 219, 238);
            Color Color4 = Color.FromArgb(255, 225, 230, 246);
            Rectangle Rect = e.AffectedBounds;
            // Y is set to 8 absolutely rather than offset from AffectedBounds.Y; for a
            // 24-pixel-high strip the lower band covers rows 8 to 23 with a Color3-to-Color4
            // gradient.
            Rect.Y = 8;
            Rect.Height = e.AffectedBounds.Height - Rect.Y;
            using (LinearGradientBrush Brush = new(Rect, Color3, Color4, LinearGradientMode.Vertical))
            {
               e.Graphics.FillRectangle(Brush, Rect);
            }

            // The top band is the first 8 rows, shaded White to Color2, ending where the lower
            // band begins.
            Rect = e.AffectedBounds;
            Rect.Height = 8;
            using (LinearGradientBrush Brush = new(Rect, Color1, Color2, LinearGradientMode.Vertical))
            {
               e.Graphics.FillRectangle(Brush, Rect);
            }
         }
         else if ((e.ToolStrip is ToolStripDropDownMenu) || (e.ToolStrip is ContextMenuStrip))
         {
            // Drop-down and context menus get a flat system menu fill; SystemBrushes objects are
            // shared, so no using block is needed.
            e.Graphics.FillRectangle(SystemBrushes.Menu, e.AffectedBounds);
         }
         else if (e.ToolStrip.GetType() == typeof(ToolStrip))
         {
            // Paint a focus-less ToolStrip
            Color BorderColor = Color.FromArgb(211, 218, 237);
            Color Gradient2Color = Color.FromArgb(225, 230, 246);
            // Integer division sizes the gradient band; for a 25-pixel-high strip Y = 12 - 1 = 11
            // and Height = 12, so it covers rows 11 to 22.
            Rectangle Rect = new(0, (e.ToolStrip.Height / 2) - 1, e.ToolStrip.Width, e.ToolStrip.Height / 2);
            using (LinearGradientBrush Brush = new(Rect, BorderColor, Gradient2Color, LinearGradientMode.Vertical))
            {
               e.Graphics.FillRectangle(Brush, Rect);
            }

            // The same-sized rectangle moved to the top is filled solid, because both gradient
            // ends are BorderColor; for a 25-pixel strip that is rows 0 to 11, painting over row
            // 11 of the gradient.
            Rect.Y = 0;
            using (LinearGradientBrush Brush = new(Rect, BorderColor, BorderColor, LinearGradientMode.Vertical))
            {
               e.Graphics.FillRectangle(Brush, Rect);
            }
         }
         else
         {
            // Anything else, including classes derived from ToolStrip, keeps the system look.
            base.OnRenderToolStripBackground(e);
         }
      }

      /// <summary>Renders the border of a ToolStrip.</summary>
      /// <param name="e">A ToolStripRenderEventArgs that contains the event data.</param>
      protected override void OnRenderToolStripBorder(ToolStripRenderEventArgs e)
      {
         // The light colour draws three edges and the dark colour the one remaining edge, which
         // differs between menu strips and status strips.
         Color LightColor = SystemColors.ControlLightLight;
         Color DarkColor = Color.FromArgb(182, 188, 204);

         if (!VisualStyleInformation.IsEnabledByUser)
         {
            base.OnRenderToolStripBorder(e);
            return;
         }

         // Exact type match again, so only a plain ToolStrip or a MenuStrip gets this border.
         if ((e.ToolStrip is MenuStrip) || (e.ToolStrip.GetType() == typeof(ToolStrip)))
         {
            using (Pen Pen = new(LightColor))
            {
               e.Graphics.DrawLine(Pen, 0, 0, e.ToolStrip.Width - 1, 0);
               e.Graphics.DrawLine(Pen, 0, 0, 0, e.ToolStrip.Height - 1);
               e.Graphics.DrawLine(Pen, e.ToolStrip.Width - 1, 0, e.ToolStrip.Width - 1, e.ToolStrip.Height - 1);
            }

            using (Pen Pen = new(DarkColor))
            {
               // A single dark line along the bottom edge sets the strip apart from what lies
               // below it.
               e.Graphics.DrawLine(Pen, 0, e.ToolStrip.Height - 1, e.ToolStrip.Width - 1, e.ToolStrip.Height - 1);
            }
         }
         else if (e.ToolStrip is StatusStrip)
         {
            // Status strips mirror the menu border: light left, right and bottom edges, with the
            // dark line along the top.
            using (Pen Pen = new(LightColor))
            {
               e.Graphics.DrawLine(Pen, 0, 0, 0, e.ToolStrip.Height - 1);
               e.Graphics.DrawLine(Pen, e.ToolStrip.Width - 1, 0, e.ToolStrip.Width - 1, e.ToolStrip.Height - 1);
               e.Graphics.DrawLine(Pen, 0, e.ToolStrip.Height - 1, e.ToolStrip.Width - 1, e.ToolStrip.Height - 1);
            }

            using (Pen Pen = new(DarkColor))
            {
               e.Graphics.DrawLine(Pen, 0, 0, e.ToolStrip.Width - 1, 0);
            }
         }
         else
         {
            base.OnRenderToolStripBorder(e);
         }
      }

      /// <summary>Renders the background for an item image margin. The image margin is the portion of an item that contains the check, indeterminate, or image areas.</summary>
      /// <param name="e">A ToolStripRenderEventArgs that contains the event data.</param>
      protected override void OnRenderImageMargin(ToolStripRenderEventArgs e)
      {
         if (!VisualStyleInformation.IsEnabledByUser)
         {
            base.OnRenderImageMargin(e);
            return;
         }

         Pen Pen;
         string StyleName = VisualStyleInformation.DisplayName;
         // Upper-casing with the invariant culture makes the "AERO" match case-insensitive.
         if (StyleName.ToUpperInvariant().Contains("AERO"))
         {
            Pen = SystemPens.ControlLight;
         }
         else
         {
            Pen = SystemPens.ControlDark;
         }

         // Two adjacent vertical lines at the right edge of the margin, a darker one at Right - 1
         // and a highlight at Right, give an etched divider.
         e.Graphics.DrawLine(Pen, e.AffectedBounds.Right - 1, e.AffectedBounds.Top, e.AffectedBounds.Right - 1, e.AffectedBounds.Bottom);
         e.Graphics.DrawLine(SystemPens.ControlLightLight, e.AffectedBounds.Right, e.AffectedBounds.Top, e.AffectedBounds.Right, e.AffectedBounds.Bottom);
      }

      /// <summary>Renders an etched line that represents a horizontal or vertical ToolStripSeparator.</summary>
      /// <param name="e">A ToolStripSeparatorRenderEventArgs that contains the event data.</param>
      protected override void OnRenderSeparator(ToolStripSeparatorRenderEventArgs e)
      {
         if (!VisualStyleInformation.IsEnabledByUser)
         {
            base.OnRenderSeparator(e);
            return;
         }

         if ((e.ToolStrip is ToolStripDropDownMenu) || (e.ToolStrip is ContextMenuStrip))
         {
            Pen Pen;
            string StyleName = VisualStyleInformation.DisplayName;
            if (StyleName.ToUpperInvariant().Contains("AERO"))
            {
               Pen = SystemPens.ControlLight;
            }
            else
            {
               Pen = SystemPens.ControlDark;
            }

            // The line starts a fixed 23 pixels in from the item's left edge; for an item 9 pixels
            // high LineY = 3, so the two lines fall on rows 3 and 4.
            int LineX = 23;
            int LineY = (e.Item.Height / 2) - 1;

            e.Graphics.DrawLine(Pen, LineX, LineY, e.Item.Width, LineY);
            e.Graphics.DrawLine(SystemPens.ControlLightLight, LineX, LineY + 1, e.Item.Width, LineY + 1);
         }
         else
         {
            base.OnRenderSeparator(e);
         }
      }

      /// <summary>Renders the background of a ToolStripItem.</summary>
      /// <param name="e">A ToolStripItemRenderEventArgs that contains the event data.</param>
      protected override void OnRenderMenuItemBackground(ToolStripItemRenderEventArgs e)
      {
         if (!VisualStyleInformation.IsEnabledByUser)
         {
            base.OnRenderMenuItemBackground(e);
            return;
         }

         // Top-level items use the visual style toolbar button parts; a disabled item, or one
         // neither pressed nor selected, draws nothing, leaving the strip background visible.
         if (!e.Item.IsOnDropDown)
         {
            if (!e.Item.Enabled)
            {
               return;
            }

            VisualStyleElement element;
            // Pressed is tested before Selected, so an item that is both shows the pressed look.
            if (e.Item.Pressed)
            {
               element = VisualStyleElement.ToolBar.Button.Pressed;
            }
            else if (e.Item.Selected)
            {
               element = VisualStyleElement.ToolBar.Button.Hot;
            }
            else
            {
               return;
            }

            Rectangle bounds = new(0, 0, e.Item.Width, e.Item.Height);
            VisualStyleRenderer renderer = new(element);
            renderer.DrawBackground(e.Graphics, bounds);
            return;
         }
         else if (e.Item.IsOnDropDown && e.Item.Selected)
         {
            // For a 200 by 22 item the highlight is X = 4, Y = 1, Width = 194, Height = 21; the
            // colours use alpha 128, so the menu background shows through.
            Rectangle Rect = new(4, 1, e.Item.Width - 6, e.Item.Height - 1);
            Color BorderColor, Color1, Color2;
            if (e.Item.Enabled)
            {
               Color1 = Color.FromArgb(128, 241, 248, 251);
               Color2 = Color.FromArgb(128, 186, 228, 246);
               BorderColor = Color.FromArgb(150, 217, 249);
            }
            else
            {
               Color1 = Color.FromArgb(128, SystemColors.Menu);
               Color2 = Color.FromArgb(128, Color.FromArgb(202, 208, 224));
               BorderColor = Color.LightGray;
            }

            using (LinearGradientBrush LinearGradientBrush = new(Rect, Color1, Color2, LinearGradientMode.Vertical))
            {
               e.Graphics.FillRectangle(LinearGradientBrush, Rect);
            }

            // The outline is shifted one pixel up and left, so with the example above it starts at
            // (3, 0) with the same size, drawn with 6-pixel corners.
            Rect.X -= 1;
            Rect.Y -= 1;
            DrawRoundedRectangle(e.Graphics, Rect, 6, BorderColor);
         }
      }

      /// <summary>Draw's the control's text using the text color and alignment.</summary>
      /// <param name="e">A ToolStripItemTextRenderEventArgs that contains the event data.</param>
      protected override void OnRenderItemText(ToolStripItemTextRenderEventArgs e)
      {
         if (VisualStyleInformation.IsEnabledByUser)
         {
            if ((e.ToolStrip is MenuStrip) || (e.ToolStrip is ToolStripDropDownMenu) || (e.ToolStrip is ContextMenuStrip))
            {
               // Menu-type strips always use the system menu text colour while visual styles are
               // on.
               e.TextColor = SystemColors.MenuText;
            }

            if ((e.ToolStrip is MenuStrip) && (e.Item.Pressed))
            {
               // A pressed top-level menu item has its text nudged one pixel right and down, a
               // sunken effect.
               Rectangle Bounds = e.TextRectangle;
               Bounds.Offset(1, 1);
               e.TextRectangle = Bounds;
            }
         }

         // The base renderer draws the text with whatever colour or rectangle was changed above.
         base.OnRenderItemText(e);
      }
      #endregion

      #region Panels
      /// <summary>Renders the background of a StatusStrip label</summary>
      /// <param name="e">The rendering event's arguments</param>
      protected override void OnRenderToolStripStatusLabelBackground(ToolStripItemRenderEventArgs e)
      {
         Rectangle Bounds = e.Item.ContentRectangle;
         // Narrowing by one pixel keeps the right border line inside the item's content area.
         Bounds.Width -= 1;

         // Only a custom back colour is filled; transparent or Control back colours leave the
         // strip background.
         if ((e.Item.BackColor != Color.Transparent) && (e.Item.BackColor != SystemColors.Control))
         {
            Rectangle NewBounds = Bounds;
            // The fill starts one pixel in from the top and left; a 50 by 20 Bounds at (0, 0)
            // becomes a 49 by 19 fill at (1, 1), leaving the top and left border rows free.
            NewBounds.X += 1;
            NewBounds.Y += 1;
            NewBounds.Width -= 1;
            NewBounds.Height -= 1;

            using (SolidBrush Brush = new(e.Item.BackColor))
            {
               e.Graphics.FillRectangle(Brush, NewBounds);
            }
         }

         // Borders are drawn only for ToolStripStatusLabel items.
         if (e.Item is ToolStripStatusLabel Label)
         {
            if (Label.BorderStyle == Border3DStyle.Flat)
            {
               Color BorderColor;
               string StyleName = VisualStyleInformation.DisplayName;
               if (StyleName.ToUpperInvariant().Contains("AERO"))
               {
                  BorderColor = SystemColors.ControlLight;
               }
               else
               {
                  BorderColor = SystemColors.ControlDark;
               }
               BorderColor = SystemColors.ControlDark;

               // Top
               ButtonBorderStyle TopBorder = ButtonBorderStyle.Solid;
               // Each side is drawn solid only if its flag is set in BorderSides; otherwise that
               // side is skipped.
               if ((Label.BorderSides & ToolStripStatusLabelBorderSides.Top) == 0)
               {
                  TopBorder = ButtonBorderStyle.None;
               }

               // Bottom
               ButtonBorderStyle BottomBorder = ButtonBorderStyle.Solid;
               if ((Label.BorderSides & ToolStripStatusLabelBorderSides.Bottom) == 0)
               {
                  BottomBorder = ButtonBorderStyle.None;
               }

               // Left
               ButtonBorderStyle LeftBorder = ButtonBorderStyle.Solid;
               if ((Label.BorderSides & ToolStripStatusLabelBorderSides.Left) == 0)
               {
                  LeftBorder = ButtonBorderStyle.None;
               }

               // Right
               ButtonBorderStyle RightBorder = ButtonBorderStyle.Solid;
               if ((Label.BorderSides & ToolStripStatusLabelBorderSides.Right) == 0)
               {
                  RightBorder = ButtonBorderStyle.None;
               }

               ControlPaint.DrawBorder(e.Graphics,
                                       Bounds,
                                       // Force this to a thin border to avoid the StatusStrip border
                                       BorderColor,
                                       1,
                                       LeftBorder,
                                       BorderColor,
                                       1,
                                       TopBorder,
                                       BorderColor,
                                       1,
                                       RightBorder,
                                       BorderColor,
                                       1,
                                       BottomBorder);
            }
            else
            {
               // The cast keeps the numeric flag value; Left, Top, Right and Bottom share the same
               // values in both enums, so the chosen sides carry over to the 3D border.
               Border3DSide Border = (Border3DSide)Label.BorderSides;
               ControlPaint.DrawBorder3D(e.Graphics, Bounds, Label.BorderStyle, Border);
            }
         }
      }
      #endregion

      #region Private methods
      [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic")]
      private void DrawRoundedRectangle(Graphics graphics, Rectangle rectangle, int diameter, Color color)
      {
         // One corner-sized square is reused and moved around the rectangle clockwise from the
         // top-left, so the order of the X and Y changes below matters.
         Rectangle Rectangle;
         using (Pen Pen = new(color))
         {
            Rectangle = new Rectangle(rectangle.Location, new Size(diameter, diameter));
            graphics.DrawArc(Pen, Rectangle, 180, 90);
            // Each straight edge runs between the ends of its two corner arcs; for rectangle (3,
            // 0, 194, 21) and diameter 6 the top line goes from x = 6 to x = 194 at y = 0.
            graphics.DrawLine(Pen, rectangle.X + (diameter / 2), rectangle.Y, rectangle.X + rectangle.Width - (diameter / 2), rectangle.Y);
            // The top-right square sits at Right - diameter; in the example that is x = 191, and
            // the right edge line is then drawn at x = 197 from y = 3 to y = 18.
            Rectangle.X = rectangle.Right - diameter;
            graphics.DrawArc(Pen, Rectangle, 270, 90);
            graphics.DrawLine(Pen, rectangle.X + rectangle.Width, rectangle.Y + (diameter / 2), rectangle.X + rectangle.Width, rectangle.Y + rectangle.Height - (diameter / 2));
            Rectangle.Y = rectangle.Bottom - diameter;
            graphics.DrawArc(Pen, Rectangle, 0, 90);
            graphics.DrawLine(Pen, rectangle.X + (diameter / 2), rectangle.Y + rectangle.Height, rectangle.X + rectangle.Width - (diameter / 2), rectangle.Y + rectangle.Height);
            Rectangle.X = rectangle.Left;
            graphics.DrawArc(Pen, Rectangle, 90, 90);
            graphics.DrawLine(Pen, rectangle.X, rectangle.Y + (diameter / 2), rectangle.X, rectangle.Y + rectangle.Height - (diameter / 2));
         }
      }
      #endregion
   }
}
