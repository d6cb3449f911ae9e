/*
 * Paints tool strips with the professional renderer's color table. Status strips get a vertical
 * gradient from the table's ToolStripGradientBegin to ToolStripGradientEnd, and all other strips
 * use the base rendering. Status labels get a background of their own BackColor and a border on
 * the sides selected in BorderSides. A Flat style draws a 1-pixel MenuBorder line on each selected
 * side, and other styles use a 3D border. Defining CODE_ANALYSIS keeps the SuppressMessage
 * attribute in effect.
 */
#define CODE_ANALYSIS

using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Bribelio.WinForms
{
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Renderer")]
    public class ToolStripExpress2006Renderer : ToolStripProfessionalRenderer
    {
        public ToolStripExpress2006Renderer() : base() { }
        public ToolStripExpress2006Renderer(ProfessionalColorTable professionalColorTable) : base(professionalColorTable) { }

        protected override void OnRenderToolStripBackground(ToolStripRenderEventArgs e)
        {
            // Only StatusStrip backgrounds get the gradient here; every other ToolStrip is painted
            // by the base renderer.
            if (e.ToolStrip is StatusStrip)
            {
                LinearGradientBrush linGradientBrush = new LinearGradientBrush(e.AffectedBounds,
                        ColorTable.ToolStripGradientBegin, ColorTable.ToolStripGradientEnd, LinearGradientMode.Vertical);
                // The brush spans the same bounds it fills, so the gradient runs exactly from the
                // top to the bottom of the painted area.
                e.Graphics.FillRectangle(linGradientBrush, e.AffectedBounds);
                linGradientBrush.Dispose();
            }
            else base.OnRenderToolStripBackground(e);
     }

        protected override void OnRenderToolStripStatusLabelBackground(ToolStripItemRenderEventArgs e)
        {
            Rectangle bounds = e.Item.ContentRectangle;
            // Narrowed by one pixel so the right border line is drawn inside the label's content
            // area.
            bounds.Width -= 1;

            // Fill background
            if (e.Item.BackColor != Color.Transparent && e.Item.BackColor != SystemColors.Control)
            {
                Rectangle gradRect = bounds;
                // The fill is inset so it stays clear of the border lines: bounds (0,0,99,20)
                // becomes (1,1,98,19).
                gradRect.X += 1; gradRect.Y += 1; 
                gradRect.Width -= 1; gradRect.Height -= 1;
                SolidBrush bgBrush = new SolidBrush(e.Item.BackColor);
                e.Graphics.FillRectangle(bgBrush, gradRect);
                bgBrush.Dispose();
            }

            // Draw a border
            ToolStripStatusLabel lbl = e.Item as ToolStripStatusLabel;
            if (lbl != null)
            {
                if (lbl.BorderStyle == Border3DStyle.Flat)
                {
                    ButtonBorderStyle topBorderStyle = ButtonBorderStyle.Solid;
                    // Each side is Solid when its flag is set in BorderSides and None otherwise.
                    // For example, BorderSides Left|Right draws only the vertical lines.
                    if ((lbl.BorderSides & ToolStripStatusLabelBorderSides.Top) == 0) topBorderStyle = ButtonBorderStyle.None;
                    ButtonBorderStyle bottomBorderStyle = ButtonBorderStyle.Solid;
                    if ((lbl.BorderSides & ToolStripStatusLabelBorderSides.Bottom) == 0) bottomBorderStyle = ButtonBorderStyle.None;
                    ButtonBorderStyle leftBorderStyle = ButtonBorderStyle.Solid;
                    if ((lbl.BorderSides & ToolStripStatusLabelBorderSides.Left) == 0) leftBorderStyle = ButtonBorderStyle.None;
                    ButtonBorderStyle rightBorderStyle = ButtonBorderStyle.Solid;
                    if ((lbl.BorderSides & ToolStripStatusLabelBorderSides.Right) == 0) rightBorderStyle = ButtonBorderStyle.None;
                    
                    // The flat border uses the table's MenuBorder color at 1 pixel wide on every
                    // drawn side.
                    ControlPaint.DrawBorder(e.Graphics, bounds, 
                        ColorTable.MenuBorder, 1, leftBorderStyle, 
                        ColorTable.MenuBorder, 1, topBorderStyle, 
                        ColorTable.MenuBorder, 1, rightBorderStyle, 
                        ColorTable.MenuBorder, 1, bottomBorderStyle);
                }
                else
                {
                    // This cast works because Left, Top, Right and Bottom have the same bit values
                    // in both enums, so the same sides are drawn.
                    Border3DSide side = (Border3DSide)lbl.BorderSides;
                    ControlPaint.DrawBorder3D(e.Graphics, bounds, lbl.BorderStyle, side);
                }
            }
        }
    }
}
