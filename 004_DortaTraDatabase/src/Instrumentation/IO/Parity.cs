/*
 * Value type wrapping a ParityID, giving its byte form, a display name and equality by ID.
 */
using System;

using DortaTra.Core;

namespace DortaTra.Database.Instrumentation.IO
{
  public struct Parity
  {
    //--------------------------------------------------
    // Private Class Variables.
    //--------------------------------------------------
    private ParityID m_byParityID;

    //--------------------------------------------------
    // Public and Protected Functions.
    //--------------------------------------------------

    #region Constructor Definitions...

    public Parity(byte byParityID)
    {
      // The byte is cast without a range check, so any byte value is accepted.
      m_byParityID = ((ParityID)byParityID);
    }

    public Parity(ParityID byParityID)
    {
      m_byParityID = byParityID;
    }

    #endregion


    public ParityID ID
    {
        get
        {
            return m_byParityID;
        }
    }

    public byte ByteID
    {
        get
        {
            return Convert.ToByte(m_byParityID);
        }
    }

    public string Name
    {
      get
      {
        string sName = "";
        // Only Odd and Even get their own names. None, and any other ID such as one built from an
        // unmatched byte, falls to the default and shows the None string.
        switch (m_byParityID) {
          case ParityID.Odd:
            sName = Convert.ToString(Strings.SerialPortParityOdd);
            break;
          case ParityID.Even:
            sName = Convert.ToString(Strings.SerialPortParityEven);
            break;
          default:
            sName = Convert.ToString(Strings.SerialPortParityNone);
            break;
        }
        return sName;
      }
    }


    public override string ToString()
    {
      return Name;
    }

    /// <summary>
    /// Two Parity values are equal exactly when their IDs match.
    /// </summary>
    public bool Equals(Parity objParity)
    {
      if (m_byParityID == objParity.m_byParityID)
        return true;

      return false;
    }

    public override bool Equals(object obj)
    {
      if (obj == null)
        return false;

      if (!(obj is Parity))
        return false;

      return Equals((Parity)obj);
    }
  }
}
