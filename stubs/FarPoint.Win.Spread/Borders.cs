// Stands in for the cell borders of FarPoint Spread for Windows Forms (FarPoint.Win).
using System.Drawing;
using System.Windows.Forms;

namespace FarPoint.Win
{
    public abstract class Border
    {
        internal abstract void Paint(Graphics g, Rectangle r);
    }

    public enum BevelBorderType { Raised }

    public class BevelBorder : Border
    {
        private readonly BevelBorderType m_type;

        public BevelBorder(BevelBorderType type) { m_type = type; }

        /// <summary>
        /// The stored type is ignored and every bevel is drawn as the system's raised inner 3D
        /// edge, unlike Spread's BevelBorder, which draws the bevel type it is given.
        /// </summary>
        internal override void Paint(Graphics g, Rectangle r)
        {
            ControlPaint.DrawBorder3D(g, r, Border3DStyle.RaisedInner);
        }
    }

    public class LineBorder : Border
    {
        private readonly Color m_color;
        private readonly int m_thickness;
        private readonly bool m_left, m_top, m_right, m_bottom;

        public LineBorder(Color color, int thickness, bool left, bool top, bool right, bool bottom)
        {
            m_color = color; m_thickness = thickness;
            m_left = left; m_top = top; m_right = right; m_bottom = bottom;
        }

        internal override void Paint(Graphics g, Rectangle r)
        {
            using (var brush = new SolidBrush(m_color))
            {
                int t = m_thickness;
                if (m_left) g.FillRectangle(brush, r.Left, r.Top, t, r.Height);
                if (m_top) g.FillRectangle(brush, r.Left, r.Top, r.Width, t);
                if (m_right) g.FillRectangle(brush, r.Right - t, r.Top, t, r.Height);
                if (m_bottom) g.FillRectangle(brush, r.Left, r.Bottom - t, r.Width, t);
            }
        }
    }
}
