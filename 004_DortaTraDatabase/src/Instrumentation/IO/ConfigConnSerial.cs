/*
 * Base configuration for a serial connection: port number, baud rate, data bits, stop bits and
 * parity. Each setter raises WasModified only when the value actually changes. Equality is decided
 * by port number alone.
 */
using System;
using System.IO.Ports;

using DortaTra.Core;
using Bribelio.Instrumentation;

namespace DortaTra.Database.Instrumentation.IO
{
  public abstract class ConfigConnSerial : DataStructures.Instrumentation.IO.ConfigConn
  {
    //--------------------------------------------------
    // Public Constant Variables.
    //--------------------------------------------------
    public const int MinComPort = 1;

    //--------------------------------------------------
    // Private Class Variables.
    //--------------------------------------------------
    private int m_iComPort;
    private BaudRate m_objBaudRate;
    private int m_iDataBits;
    private int m_iStopBits;
    private Parity m_objParity;


    //--------------------------------------------------
    // Public and Protected Functions.
    //--------------------------------------------------

    #region Constructor Definitions...

    public ConfigConnSerial()
      : this(MinComPort)
    { ; }

    /// <summary>
    /// Defaults to 19200 baud, 8 data bits, 1 stop bit and no parity.
    /// </summary>
    public ConfigConnSerial(int iComPort)
      : this(iComPort, BaudRates.B19200, 8, 1, Parities.None)
    { ; }

    public ConfigConnSerial(int iComPort, BaudRate objBaudRate, int iDataBits, int iStopBits, Parity objParity)
    {
      ComPort = iComPort;
      BaudRate = objBaudRate;
      DataBits = iDataBits;
      StopBits = iStopBits;
      Parity = objParity;
      // Cleared last, because the setters above mark the object modified while it is being built.
      WasModified = false;
    }

    #endregion

    /// <summary>
    /// Built from the port number on every read, so it follows ComPort changes.
    /// </summary>
    public override string Name
    {
        get
        {
            return ComPortServices.GetPortNameFrom(m_iComPort);
        }
    }

    public int ComPort
    {
        set
        {
            // Values below MinComPort are clamped, so setting 0 or -5 stores 1.
            if (value < MinComPort)
                value = MinComPort;

            if (value != m_iComPort) {
                m_iComPort = value;
                WasModified = true;
            }
        }

        get
        {
            return m_iComPort;
        }
    }

    public BaudRate BaudRate
    {
        set
        {
            if (!value.Equals(m_objBaudRate)) {
                m_objBaudRate = value;
                WasModified = true;
            }
        }

        get
        {
            return m_objBaudRate;
        }
    }

    public int DataBits
    {
        set
        {
            if (m_iDataBits != value) {
                m_iDataBits = value;
                WasModified = true;
            }
        }

        get
        {
            return m_iDataBits;
        }
    }

    public int StopBits
    {
        set
        {
            if (m_iStopBits != value) {
                m_iStopBits = value;
                WasModified = true;
            }
        }

        get
        {
            return m_iStopBits;
        }
    }

    public Parity Parity
    {
        set
        {
            if (!value.Equals(m_objParity)) {
                m_objParity = value;
                WasModified = true;
            }
        }

        get
        {
            return m_objParity;
        }
    }



    /// <summary>
    /// Compares the port number only, so two configurations on port 2 with different baud rates or
    /// parity are equal.
    /// </summary>
    public bool Equals(ConfigConnSerial cfgSerial)
    {
        if (cfgSerial == null)
            return false;

        if (m_iComPort != cfgSerial.m_iComPort)
            return false;

        return true;
    }

    public override bool Equals(object obj)
    {
        if (obj == null)
            return false;

        if (!(obj is ConfigConnSerial))
            return false;

        return Equals((ConfigConnSerial)obj);
    }
  }
}
