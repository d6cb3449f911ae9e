using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Bribelio.WinForms
{
    /// <summary>Arguments naming a control, for an event whose handler may cancel what is about to
    /// happen to that control.</summary>
    public class CancelControlEventArgs : CancelEventArgs
    {
        private Control m_control;

        public CancelControlEventArgs(Control control)
            : base(false)
        {
            m_control = control;
        }

        public Control Control
        {
            get { return m_control; }
        }
    }
}
