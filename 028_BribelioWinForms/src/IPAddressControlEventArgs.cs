using System;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;


namespace Bribelio.WinForms
{
    /// <summary>Arguments for IPAddressControl events.</summary>
    /// <remarks>This class is not insured to be thread safe.</remarks>
    public class IPAddressControlEventArgs : EventArgs
    {
        #region Private Variables

        private int m_field;
        private string m_text;

        #endregion

        /// <summary>Initialize a new instance of this class.</summary>
        /// <param name="fieldIndex">Zero based index to association IPAddressControl field.</param>
        /// <param name="text">Contents of IP Address field.</param>
        public IPAddressControlEventArgs(int fieldIndex, string text)
        {
            // A null text is stored as empty, so FieldText is never null.
            if (text == null)
            {
                text = string.Empty;
            }

            // fieldIndex is stored without a range check, so handlers should not assume it names
            // an existing field.
            m_field = fieldIndex;
            m_text = text;
        }

        #region Public Properties

        /// <summary>Gets zero based index to the IPAddressControl field associated with the this class's contents</summary>
        public int FieldIndex
        {
            get
            {
                return m_field;
            }
        }

        /// <summary>Gets the field's contents.</summary>
        public string FieldText
        {
            get
            {
                return m_text;
            }
        }
        #endregion
    }
}
