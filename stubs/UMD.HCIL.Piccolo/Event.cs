// Stands in for the input events of Piccolo.NET (UMD.HCIL.Piccolo.Event): the mouse event
// arguments given to node handlers, and the canvas's pan (left drag) and zoom (right drag) handlers.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace UMD.HCIL.Piccolo.Event
{
    public delegate void PInputEventHandler(object sender, PInputEventArgs e);

    public class PInputEventArgs : EventArgs
    {
        internal PInputEventArgs(MouseButtons button, PNode pickedNode, PointF canvasPosition)
        {
            Button = button;
            PickedNode = pickedNode;
            CanvasPosition = canvasPosition;
        }

        public MouseButtons Button { get; }
        // The node under the mouse; for drags and releases, the node under the mouse when pressed.
        public PNode PickedNode { get; }
        // The mouse position in the canvas control's pixels.
        public PointF CanvasPosition { get; }
        // Set by a handler to stop the event reaching parent nodes and the pan and zoom handlers.
        public bool Handled { get; set; }
    }

    // Moves the view with the mouse while the left button drags.
    public class PPanEventHandler
    {
        internal void Drag(Matrix view, MouseButtons button, PointF pressed, PointF from, PointF to)
        {
            if (button == MouseButtons.Left)
                view.Translate(to.X - from.X, to.Y - from.Y, MatrixOrder.Append);
        }
    }

    // Zooms the view about the pressed point while the right button drags (right zooms in).
    public class PZoomEventHandler
    {
        internal void Drag(Matrix view, MouseButtons button, PointF pressed, PointF from, PointF to)
        {
            if (button != MouseButtons.Right)
                return;
            float scale = Math.Max(0.5f, 1 + (to.X - from.X) / 100f);
            float current = view.Elements[0] * view.Elements[0] + view.Elements[1] * view.Elements[1];
            if ((scale < 1 && current < 0.0025f) || (scale > 1 && current > 2500f))
                return;
            view.Translate(-pressed.X, -pressed.Y, MatrixOrder.Append);
            view.Scale(scale, scale, MatrixOrder.Append);
            view.Translate(pressed.X, pressed.Y, MatrixOrder.Append);
        }
    }
}
