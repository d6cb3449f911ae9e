using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Bribelio.WinForms
{
    /// <summary>A TextBox the client declares for its header fields; it adds nothing the client
    /// uses beyond the TextBox itself.</summary>
    [ToolboxItem(true)]
    public class TextBoxExt : TextBox
    {
        public TextBoxExt()
            : base()
        {
        }
    }
}
