// Stands in for the utility types of Piccolo.NET (UMD.HCIL.Piccolo.Util): the node list and the
// paint context handed to PNode.Paint.
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace UMD.HCIL.Piccolo.Util
{
    public class PNodeList : List<PNode>
    {
        public void Sort(IComparer comparer)
        {
            Sort((a, b) => comparer.Compare(a, b));
        }
    }

    public class PPaintContext
    {
        private readonly Stack<GraphicsState> m_states = new Stack<GraphicsState>();

        public PPaintContext(Graphics graphics) { Graphics = graphics; }

        public Graphics Graphics { get; }

        // Narrows the clip to the region (in the current coordinates) until PopClip, which also
        // puts back the transform in force at PushClip.
        public void PushClip(Region clip)
        {
            m_states.Push(Graphics.Save());
            Graphics.SetClip(clip, CombineMode.Intersect);
        }

        public void PopClip()
        {
            Graphics.Restore(m_states.Pop());
        }
    }
}
