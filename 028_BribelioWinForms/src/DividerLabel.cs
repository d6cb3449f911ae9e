using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Bribelio.WinForms
{
    /// <summary>A label used as a section heading: after its text an etched line runs to the
    /// label's right edge, dividing the form into sections.</summary>
    [ToolboxItem(true)]
    public class DividerLabel : Label
    {
        /// <summary>Space between the text and the line.</summary>
        private const int TextGap = 4;

        public DividerLabel()
            : base()
        {
            this.AutoSize = false;
            this.TextAlign = ContentAlignment.MiddleLeft;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            Rectangle bounds = this.ClientRectangle;
            int lineStart = bounds.Left + this.Padding.Left;

            // The line starts after the text, or at the left edge when there is none.
            if (this.Text.Length > 0)
            {
                Size textSize = TextRenderer.MeasureText(e.Graphics, this.Text, this.Font,
                    bounds.Size, TextFormatFlags.SingleLine | TextFormatFlags.NoPadding);
                lineStart += textSize.Width + TextGap;
            }

            int lineEnd = bounds.Right - this.Padding.Right;
            if (lineEnd - lineStart <= 0)
            {
                return;
            }

            // Etched: a dark line with a light one under it, at the middle of the text line.
            int y = bounds.Top + (bounds.Height / 2);
            Rectangle line = new Rectangle(lineStart, y, lineEnd - lineStart, 2);
            ControlPaint.DrawBorder3D(e.Graphics, line, Border3DStyle.Etched, Border3DSide.Top);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            this.Invalidate();
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            this.Invalidate();
        }
    }
}
