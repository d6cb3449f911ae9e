namespace DortaTra.WpfForms.ExtendedForms
{
    using System;
    using System.Windows.Forms;

    public static class MessageBoxExtended
    {
        /// <summary>
        /// Shows a WinForms message box owned by the given form, on the form's own thread when
        /// called from another one, so it stays in front of and modal to that form. With no form,
        /// or one already closed, the box has no owner.
        /// </summary>
        public static DialogResult Show(Form owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            if (owner == null || owner.IsDisposed)
            {
                return MessageBox.Show(text, caption, buttons, icon);
            }

            if (owner.InvokeRequired)
            {
                return (DialogResult)owner.Invoke(new Func<DialogResult>(() => MessageBox.Show(owner, text, caption, buttons, icon)));
            }

            return MessageBox.Show(owner, text, caption, buttons, icon);
        }
    }
}
