// Stands in for the nodes of Piccolo.NET (UMD.HCIL.Piccolo.Nodes): an image, a text and a path
// (ellipse), each drawn inside its bounds.
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using UMD.HCIL.Piccolo.Util;

namespace UMD.HCIL.Piccolo.Nodes
{
    // An image stretched over the bounds; setting an image sizes the bounds to it.
    public class PImage : PNode
    {
        private Image m_image;

        public PImage() { }
        public PImage(Image image) { Image = image; }

        public Image Image
        {
            get { return m_image; }
            set
            {
                m_image = value;
                if (value != null)
                    SetBounds(X, Y, value.Width, value.Height);
                InvalidatePaint();
            }
        }

        protected override void Paint(PPaintContext paintContext)
        {
            base.Paint(paintContext);
            if (m_image != null && Width > 0 && Height > 0)
                paintContext.Graphics.DrawImage(m_image, Bounds);
        }
    }

    // Text on an optional Brush background; the bounds follow the text's measured size.
    public class PText : PNode
    {
        private static readonly Graphics s_measure = Graphics.FromImage(new Bitmap(1, 1));
        private string m_text;
        private Font m_font = Control.DefaultFont;
        private Brush m_textBrush = Brushes.Black;
        private StringAlignment m_alignment = StringAlignment.Near;

        public PText() : this(string.Empty) { }
        public PText(string text) { Text = text; }

        public string Text
        {
            get { return m_text; }
            set { m_text = value ?? string.Empty; UpdateBounds(); }
        }

        public Font Font
        {
            get { return m_font; }
            set { m_font = value ?? Control.DefaultFont; UpdateBounds(); }
        }

        public Brush TextBrush
        {
            get { return m_textBrush; }
            set { m_textBrush = value; InvalidatePaint(); }
        }

        public StringAlignment TextAlignment
        {
            get { return m_alignment; }
            set { m_alignment = value; InvalidatePaint(); }
        }

        private StringFormat Format => new StringFormat { Alignment = m_alignment, FormatFlags = StringFormatFlags.NoWrap };

        private void UpdateBounds()
        {
            SizeF size;
            lock (s_measure)
                using (StringFormat format = Format)
                    size = s_measure.MeasureString(m_text.Length > 0 ? m_text : " ", m_font, PointF.Empty, format);
            SetBounds(X, Y, size.Width + 1, size.Height);
        }

        protected override void Paint(PPaintContext paintContext)
        {
            base.Paint(paintContext);
            if (m_textBrush != null && m_text.Length > 0)
                using (StringFormat format = Format)
                    paintContext.Graphics.DrawString(m_text, m_font, m_textBrush, Bounds, format);
        }
    }

    // A shape filled with Brush and outlined with Pen, scaled to fit the bounds.
    public class PPath : PNode
    {
        private readonly GraphicsPath m_path = new GraphicsPath();
        private Pen m_pen = Pens.Black;

        public Pen Pen
        {
            get { return m_pen; }
            set { m_pen = value; InvalidatePaint(); }
        }

        public static PPath CreateEllipse(float x, float y, float width, float height)
        {
            var path = new PPath();
            path.m_path.AddEllipse(x, y, width, height);
            path.SetBounds(x, y, width, height);
            return path;
        }

        protected override void Paint(PPaintContext paintContext)
        {
            RectangleF shape = m_path.GetBounds();
            if (shape.Width <= 0 || shape.Height <= 0 || Width <= 0 || Height <= 0)
                return;
            using (var path = (GraphicsPath)m_path.Clone())
            using (var fit = new Matrix())
            {
                fit.Translate(X, Y);
                fit.Scale(Width / shape.Width, Height / shape.Height);
                fit.Translate(-shape.X, -shape.Y);
                path.Transform(fit);
                if (Brush != null)
                    paintContext.Graphics.FillPath(Brush, path);
                if (m_pen != null)
                    paintContext.Graphics.DrawPath(m_pen, path);
            }
        }
    }
}
