/*
 * Builds four borderless TextBoxes with three dot Labels between them, places them in OnLayout and
 * sizes the control's height from the font in AdjustHeight. Keystrokes go through field_KeyPress,
 * which keeps only digits and turns a dot or space into a move, and field_KeyDown, which crosses
 * field edges with Backspace and the arrow keys. field_TextChanged caps values at 255, raises
 * FieldChangedEvent and the control's own TextChanged, and moves on after a third digit. Each
 * field's Tag holds its index, which every handler reads to reach a neighbour; FocusField ignores
 * indexes outside 0 to 3, so the end fields stay put.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace Bribelio.WinForms
{
    /// <summary>An IPv4 address entry: four number fields of 0 to 255 separated by dots. Typing a
    /// dot, or a third digit, moves to the next field; Backspace in an empty field moves back.</summary>
    [Designer(typeof(IPAddressControlDesigner))]
    [DefaultEvent("FieldChangedEvent")]
    public class IPAddressControl : UserControl
    {
        #region Private Variables

        private const int FieldCount = 4;
        private const int FieldMaxValue = 255;

        /// <summary>
        /// Element i is the field whose Tag is i.
        /// </summary>
        private TextBox[] m_fields;
        /// <summary>
        /// One fewer than the fields: m_dots[i] sits between field i and field i + 1.
        /// </summary>
        private Label[] m_dots;
        private bool m_allowInternalTab;
        private bool m_autoHeight;
        private bool m_readOnly;

        #endregion

        /// <summary>Raised when the text of a field changes.</summary>
        public event EventHandler<IPAddressControlEventArgs> FieldChangedEvent;

        public IPAddressControl()
        {
            // m_fields stays null until this constructor body runs, which is why Text, OnLayout
            // and AdjustHeight check it for null.
            m_fields = new TextBox[FieldCount];
            m_dots = new Label[FieldCount - 1];
            m_allowInternalTab = false;
            m_autoHeight = true;
            m_readOnly = false;

            this.SuspendLayout();
            for (int index = 0; index < FieldCount; index++)
            {
                TextBox field = new TextBox();
                field.BorderStyle = System.Windows.Forms.BorderStyle.None;
                // Three digits are enough for 255; field_TextChanged compares TextLength with
                // MaxLength to decide when to move on.
                field.MaxLength = 3;
                field.TextAlign = HorizontalAlignment.Center;
                // Off by default, so Tab leaves the control as a whole; AllowInternalTab turns it
                // on for all four fields.
                field.TabStop = m_allowInternalTab;
                field.Tag = index;
                field.KeyPress += field_KeyPress;
                field.KeyDown += field_KeyDown;
                field.TextChanged += field_TextChanged;
                m_fields[index] = field;
                this.Controls.Add(field);

                if (index < FieldCount - 1)
                {
                    Label dot = new Label();
                    dot.AutoSize = false;
                    dot.Text = ".";
                    dot.TextAlign = ContentAlignment.MiddleCenter;
                    dot.BackColor = Color.Transparent;
                    m_dots[index] = dot;
                    this.Controls.Add(dot);
                }
            }
            this.BackColor = SystemColors.Window;
            this.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.Cursor = Cursors.IBeam;
            // With AutoHeight on, the AdjustHeight call below replaces this height.
            this.Size = new Size(130, 20);
            this.ResumeLayout(false);
            // Runs after the fields exist because it reads field 0's PreferredHeight.
            AdjustHeight();
        }

        #region Public Properties

        /// <summary>When true, Tab moves between the four fields; otherwise it leaves the control.</summary>
        [Category("Behavior"), DefaultValue(false), Description("Set TRUE to let the Tab key move between the address fields.")]
        public bool AllowInternalTab
        {
            get { return m_allowInternalTab; }
            set
            {
                m_allowInternalTab = value;
                foreach (TextBox field in m_fields)
                {
                    field.TabStop = value;
                }
            }
        }

        /// <summary>When true the control's height follows its font.</summary>
        [Category("Layout"), DefaultValue(true), Description("Set TRUE to size the control's height to its font.")]
        public bool AutoHeight
        {
            get { return m_autoHeight; }
            set
            {
                m_autoHeight = value;
                AdjustHeight();
            }
        }

        [Category("Behavior"), DefaultValue(false)]
        public bool ReadOnly
        {
            get { return m_readOnly; }
            set
            {
                m_readOnly = value;
                foreach (TextBox field in m_fields)
                {
                    field.ReadOnly = value;
                }
            }
        }

        /// <summary>True when every field is empty.</summary>
        [Browsable(false)]
        public bool Blank
        {
            get
            {
                foreach (TextBox field in m_fields)
                {
                    if (field.TextLength > 0)
                    {
                        return false;
                    }
                }
                return true;
            }
        }

        /// <summary>The address as "a.b.c.d", or empty when every field is.</summary>
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public override string Text
        {
            get
            {
                if (m_fields == null || Blank)
                {
                    return string.Empty;
                }
                return m_fields[0].Text + "." + m_fields[1].Text + "." + m_fields[2].Text + "." + m_fields[3].Text;
            }
            set
            {
                if (m_fields == null)
                {
                    return;
                }

                // A null value clears every field. "10.0.1" fills three fields and empties the
                // fourth, and parts after the fourth are dropped. Each assignment goes through
                // field_TextChanged, so a part such as 300 becomes 255.
                string[] parts = (value == null) ? new string[0] : value.Split('.');
                for (int index = 0; index < FieldCount; index++)
                {
                    m_fields[index].Text = (index < parts.Length) ? parts[index].Trim() : string.Empty;
                }
            }
        }

        #endregion

        #region Public Methods

        /// <summary>Shows the four bytes of an IPv4 address.</summary>
        public void SetAddressBytes(byte[] bytes)
        {
            if (bytes == null)
            {
                throw new ArgumentNullException("bytes");
            }

            for (int index = 0; index < FieldCount; index++)
            {
                // A shorter array leaves the later fields empty, and bytes after the fourth are
                // ignored.
                m_fields[index].Text = (index < bytes.Length) ? bytes[index].ToString(CultureInfo.InvariantCulture) : string.Empty;
            }
        }

        /// <summary>Empties every field.</summary>
        public void Clear()
        {
            foreach (TextBox field in m_fields)
            {
                field.Clear();
            }
        }

        #endregion

        #region Overrides

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            // Moves focus into the first field so that typing starts there.
            m_fields[0].Focus();
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            AdjustHeight();
        }

        protected override void OnBackColorChanged(EventArgs e)
        {
            base.OnBackColorChanged(e);
            foreach (TextBox field in m_fields)
            {
                // The fields have no border of their own, so matching their colour to the control
                // makes the whole control look like one text box.
                field.BackColor = this.BackColor;
            }
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            if (m_fields == null)
            {
                return;
            }

            // Fields share the width equally; the dots take a fixed width between them.
            Size client = this.ClientSize;
            int dotWidth = TextRenderer.MeasureText(".", this.Font).Width;
            // Example: client width 126 and dot width 6 give (126 - 18) / 4 = 27 per field. The
            // pixels lost to integer division end up at the right edge, and Math.Max keeps the
            // width at least 1 when the dots alone fill the control.
            int fieldWidth = Math.Max(1, (client.Width - dotWidth * (FieldCount - 1)) / FieldCount);
            int fieldHeight = m_fields[0].PreferredHeight;
            // Centres the fields vertically; Math.Max stops a negative top when the control is
            // shorter than a field.
            int top = Math.Max(0, (client.Height - fieldHeight) / 2);
            int left = 0;

            for (int index = 0; index < FieldCount; index++)
            {
                m_fields[index].SetBounds(left, top, fieldWidth, fieldHeight);
                left += fieldWidth;
                if (index < FieldCount - 1)
                {
                    // Dots span the full client height, and their MiddleCenter alignment centres
                    // the glyph.
                    m_dots[index].SetBounds(left, 0, dotWidth, client.Height);
                    left += dotWidth;
                }
            }
        }

        #endregion

        #region Private Methods

        private void AdjustHeight()
        {
            if (!m_autoHeight || m_fields == null)
            {
                return;
            }

            // The difference is the Fixed3D border. Example: PreferredHeight 16 and a border of 4
            // give 16 + 4 + 2 = 22.
            int borderHeight = this.Height - this.ClientSize.Height;
            this.Height = m_fields[0].PreferredHeight + borderHeight + 2;
        }

        private void field_KeyPress(object sender, KeyPressEventArgs e)
        {
            TextBox field = (TextBox)sender;
            int index = (int)field.Tag;

            // Control characters such as Backspace keep the TextBox's normal handling.
            if (char.IsControl(e.KeyChar))
            {
                return;
            }

            // A dot or space ends the field.
            if (e.KeyChar == '.' || e.KeyChar == ' ')
            {
                // The dot or space never enters the text. The focus moves only when the field has
                // text and nothing is selected, so a dot in an empty field does nothing.
                e.Handled = true;
                if (field.TextLength > 0 && field.SelectionLength == 0)
                {
                    FocusField(index + 1);
                }
                return;
            }

            // Any other non-digit is swallowed, so typing adds digits only.
            if (!char.IsDigit(e.KeyChar))
            {
                e.Handled = true;
            }
        }

        private void field_KeyDown(object sender, KeyEventArgs e)
        {
            TextBox field = (TextBox)sender;
            int index = (int)field.Tag;

            // Backspace in an empty field, or Left at the start of one, goes to the previous
            // field; Right at the end goes to the next.
            if (e.KeyCode == Keys.Back && field.TextLength == 0)
            {
                FocusField(index - 1);
            }
            else if (e.KeyCode == Keys.Left && field.SelectionStart == 0 && field.SelectionLength == 0)
            {
                FocusField(index - 1);
            }
            else if (e.KeyCode == Keys.Right && field.SelectionStart == field.TextLength)
            {
                FocusField(index + 1);
            }
        }

        private void field_TextChanged(object sender, EventArgs e)
        {
            TextBox field = (TextBox)sender;
            int index = (int)field.Tag;

            // A field holds 0 to 255: larger numbers become 255.
            int value;
            // NumberStyles.None accepts digits only, with no sign or spaces. Example: typing 3, 0,
            // 0 gives "300", which is replaced by "255" with the caret at its end.
            if (field.TextLength > 0 &&
                int.TryParse(field.Text, NumberStyles.None, CultureInfo.InvariantCulture, out value) &&
                value > FieldMaxValue)
            {
                field.Text = FieldMaxValue.ToString(CultureInfo.InvariantCulture);
                field.SelectionStart = field.TextLength;
                // Returning here means the event is raised once, for "255", and not also for
                // "300".
                return; // TextChanged runs again for the new text
            }

            if (FieldChangedEvent != null)
            {
                FieldChangedEvent(this, new IPAddressControlEventArgs(index, field.Text));
            }
            // Every field change also raises the control's own TextChanged.
            base.OnTextChanged(EventArgs.Empty);

            // The third digit completes the field.
            if (field.Focused && field.TextLength == field.MaxLength && field.SelectionStart == field.TextLength)
            {
                FocusField(index + 1);
            }
        }

        private void FocusField(int index)
        {
            // Before the first field and after the last, nothing happens.
            if (index < 0 || index >= FieldCount)
            {
                return;
            }
            m_fields[index].Focus();
            // Selecting the contents lets the next digit replace the old value.
            m_fields[index].SelectAll();
        }

        #endregion
    }
}
