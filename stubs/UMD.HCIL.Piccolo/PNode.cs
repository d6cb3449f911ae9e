// Stands in for PNode and PLayer of Piccolo.NET (UMD.HCIL.Piccolo): a node of the scene graph with
// local bounds, a transform to its parent, children, painting, picking and mouse events.
using System.Drawing;
using System.Drawing.Drawing2D;
using UMD.HCIL.Piccolo.Activities;
using UMD.HCIL.Piccolo.Event;
using UMD.HCIL.Piccolo.Util;

namespace UMD.HCIL.Piccolo
{
    public class PNode
    {
        private RectangleF m_bounds;
        private readonly Matrix m_matrix = new Matrix();
        private readonly PNodeList m_children = new PNodeList();
        private Brush m_brush;
        private PActivity m_activity;

        public event PInputEventHandler MouseDown, MouseUp, MouseMove, MouseDrag, DoubleClick;

        public object Tag { get; set; }
        public bool Pickable { get; set; } = true;
        public PNode Parent { get; private set; }

        public Brush Brush
        {
            get { return m_brush; }
            set { m_brush = value; InvalidatePaint(); }
        }

        // Bounds are in the node's own coordinates; the transform places them in the parent.
        public RectangleF Bounds => m_bounds;
        public float X => m_bounds.X;
        public float Y => m_bounds.Y;
        public float Width => m_bounds.Width;
        public float Height => m_bounds.Height;

        public virtual void SetBounds(float x, float y, float width, float height)
        {
            InvalidatePaint();
            m_bounds = new RectangleF(x, y, width, height);
            InvalidatePaint();
        }

        public void CenterBoundsOnPoint(float x, float y)
        {
            SetBounds(x - Width / 2, y - Height / 2, Width, Height);
        }

        // Moves the node by (dx, dy) in its parent's coordinates.
        public void TranslateBy(float dx, float dy)
        {
            InvalidatePaint();
            m_matrix.Translate(dx, dy, MatrixOrder.Append);
            InvalidatePaint();
        }

        // Turns the node by theta degrees about (x, y) in its own coordinates.
        public void RotateBy(float theta, float x, float y)
        {
            InvalidatePaint();
            m_matrix.RotateAt(theta, new PointF(x, y), MatrixOrder.Prepend);
            InvalidatePaint();
        }

        public PointF LocalToParent(PointF point)
        {
            PointF[] pts = { point };
            m_matrix.TransformPoints(pts);
            return pts[0];
        }

        // Moves the bounds to the target over duration milliseconds on a UI timer.
        public PActivity AnimateToBounds(float x, float y, float width, float height, long duration)
        {
            m_activity?.Terminate();
            RectangleF from = m_bounds;
            m_activity = new PActivity(duration, Canvas != null, t =>
                SetBounds(from.X + (x - from.X) * t, from.Y + (y - from.Y) * t,
                          from.Width + (width - from.Width) * t, from.Height + (height - from.Height) * t));
            return m_activity;
        }

        #region Children

        // The live child list: sorting it changes the painting and picking order.
        public PNodeList ChildrenReference => m_children;
        public int ChildrenCount => m_children.Count;
        public PNode GetChild(int index) => m_children[index];

        public void AddChild(PNode child)
        {
            child.Parent?.RemoveChild(child);
            m_children.Add(child);
            child.Parent = this;
            child.InvalidatePaint();
        }

        public void RemoveChild(PNode child)
        {
            child.InvalidatePaint();
            if (m_children.Remove(child))
                child.Parent = null;
        }

        public void RemoveAllChildren()
        {
            InvalidatePaint();
            foreach (PNode child in m_children)
                child.Parent = null;
            m_children.Clear();
        }

        // This node and all its descendants, parents before children.
        public PNodeList AllNodes
        {
            get
            {
                var list = new PNodeList();
                AddAllNodes(list);
                return list;
            }
        }

        private void AddAllNodes(PNodeList list)
        {
            list.Add(this);
            foreach (PNode child in m_children)
                child.AddAllNodes(list);
        }

        #endregion

        #region Painting

        internal virtual PCanvas Canvas => Parent?.Canvas;

        // Paints the node itself in its own coordinates; the default fills the bounds with Brush.
        protected virtual void Paint(PPaintContext paintContext)
        {
            if (m_brush != null && m_bounds.Width > 0 && m_bounds.Height > 0)
                paintContext.Graphics.FillRectangle(m_brush, m_bounds);
        }

        internal void FullPaint(PPaintContext paintContext)
        {
            Graphics g = paintContext.Graphics;
            GraphicsState state = g.Save();
            g.MultiplyTransform(m_matrix);
            Paint(paintContext);
            foreach (PNode child in m_children.ToArray())
                child.FullPaint(paintContext);
            g.Restore(state);
        }

        // The bounds of this node and its descendants, in this node's coordinates.
        internal RectangleF FullBounds
        {
            get
            {
                RectangleF r = m_bounds;
                foreach (PNode child in m_children)
                    r = Union(r, Map(child.m_matrix, child.FullBounds));
                return r;
            }
        }

        // Asks the canvas to repaint the area this node covers (all of it without RegionManagement).
        public void InvalidatePaint()
        {
            PCanvas canvas = Canvas;
            if (canvas == null || canvas.IsDisposed)
                return;
            if (!canvas.RegionManagement)
            {
                canvas.Invalidate();
                return;
            }
            RectangleF local = FullBounds;
            if (local.Width <= 0 && local.Height <= 0)
                return;
            local.Inflate(3, 3);
            using (var m = new Matrix())
            {
                for (PNode n = this; n != null; n = n.Parent)
                    m.Multiply(n.m_matrix, MatrixOrder.Append);
                m.Multiply(canvas.ViewMatrix, MatrixOrder.Append);
                Rectangle r = Rectangle.Ceiling(Map(m, local));
                r.Inflate(2, 2);
                canvas.Invalidate(r);
            }
        }

        // Paints what InvalidatePaint marked now rather than at the next paint message.
        public void ValidateFullPaint()
        {
            PCanvas canvas = Canvas;
            if (canvas != null && !canvas.IsDisposed)
                canvas.Update();
        }

        public Image ToImage(int width, int height, Brush backgroundBrush)
        {
            var bmp = new Bitmap(width, height);
            using (Graphics g = Graphics.FromImage(bmp))
            {
                if (backgroundBrush != null)
                    g.FillRectangle(backgroundBrush, 0, 0, width, height);
                g.SmoothingMode = SmoothingMode.AntiAlias;
                FullPaint(new PPaintContext(g));
            }
            return bmp;
        }

        internal static RectangleF Map(Matrix m, RectangleF r)
        {
            PointF[] pts = { r.Location, new PointF(r.Right, r.Top), new PointF(r.Right, r.Bottom), new PointF(r.Left, r.Bottom) };
            m.TransformPoints(pts);
            float x0 = pts[0].X, y0 = pts[0].Y, x1 = x0, y1 = y0;
            foreach (PointF p in pts)
            {
                x0 = System.Math.Min(x0, p.X); y0 = System.Math.Min(y0, p.Y);
                x1 = System.Math.Max(x1, p.X); y1 = System.Math.Max(y1, p.Y);
            }
            return RectangleF.FromLTRB(x0, y0, x1, y1);
        }

        private static RectangleF Union(RectangleF a, RectangleF b)
        {
            if (b.Width <= 0 && b.Height <= 0) return a;
            if (a.Width <= 0 && a.Height <= 0) return b;
            return RectangleF.Union(a, b);
        }

        #endregion

        #region Picking and input

        // The topmost pickable node under point (in the parent's coordinates): children first,
        // the last added on top.
        internal PNode Pick(PointF point)
        {
            PointF[] pts = { point };
            using (Matrix inverse = m_matrix.Clone())
            {
                if (!inverse.IsInvertible) return null;
                inverse.Invert();
                inverse.TransformPoints(pts);
            }
            for (int i = m_children.Count - 1; i >= 0; i--)
            {
                PNode picked = m_children[i].Pick(pts[0]);
                if (picked != null) return picked;
            }
            return Pickable && m_bounds.Contains(pts[0]) ? this : null;
        }

        internal enum InputKind { MouseDown, MouseUp, MouseMove, MouseDrag, DoubleClick }

        // Raises the event on this node, then on each parent, until a handler marks it handled.
        internal void Dispatch(InputKind kind, PInputEventArgs e)
        {
            for (PNode n = this; n != null && !e.Handled; n = n.Parent)
            {
                PInputEventHandler handler = kind switch
                {
                    InputKind.MouseDown => n.MouseDown,
                    InputKind.MouseUp => n.MouseUp,
                    InputKind.MouseMove => n.MouseMove,
                    InputKind.MouseDrag => n.MouseDrag,
                    _ => n.DoubleClick,
                };
                handler?.Invoke(n, e);
            }
        }

        #endregion
    }

    // The node a canvas shows; its children are the scene.
    public class PLayer : PNode
    {
        private readonly PCanvas m_canvas;

        internal PLayer(PCanvas canvas) { m_canvas = canvas; }

        internal override PCanvas Canvas => m_canvas;
    }
}
