using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Text;

namespace Bribelio.Instrumentation
{
	/// <summary>
	/// Represents the communications settings used by a serial communications port.
	/// </summary>
	[SuppressMessage( "Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "ComPort" )]
	public class ComPortSettings : ICloneable
	{
		private string m_comPortName;
		private int m_baudRate;
		private int m_dataBits;
		private StopBits m_stopBits;
		private Parity m_parity;

		/// <summary>
		/// Initializes an instance of the ComPortSettings class.
		/// </summary>
		public ComPortSettings()
		{
			// Defaults are 19200 bps, 8 data bits, one stop bit and no parity, with an empty port
			// name.
			m_comPortName = "";
			m_baudRate = Bribelio.Instrumentation.BaudRate.StandardValues.Bps19200;
			m_dataBits = 8;
			m_stopBits = StopBits.One;
			m_parity = Parity.None;

			return;
		}

		#region Public Methods

		/// <summary>
		/// Creates a new object that is a copy of the current instance.
		/// </summary>
		///
		/// <returns>
		/// The copy.
		/// </returns>
		public object Clone()
		{
			// A memberwise copy is enough because every field is a value type or an immutable
			// string.
			return this.MemberwiseClone() as ComPortSettings;
		}

		/// <summary>
		/// Copies the settings from another ComPortSettings object.
		/// </summary>
		///
		/// <param name="settings">
		/// The object to copy the settings from.
		/// </param>
		public void CopyFrom( ComPortSettings settings )
		{
			if ( settings == null )
			{
				throw new ArgumentNullException( "settings" );
			}

			m_comPortName = settings.m_comPortName;
			m_baudRate = settings.m_baudRate;
			m_dataBits = settings.m_dataBits;
			m_stopBits = settings.m_stopBits;
			m_parity = settings.m_parity;
		}

		/// <summary>
		/// Overloads the ToString() method.
		/// </summary>
		///
		/// <returns>
		/// Returns the name of the port, such as "COM1".
		/// </returns>
		public override string ToString()
		{
			return this.PortName;
		}

		/// <summary>
		/// Converts the settings of this object to a string containing the settings.
		/// </summary>
		///
		/// <param name="culture">
		/// A CultureInfo object that specifies the culture to use when formatting the string.
		/// </param>
		///
		/// <returns>
		/// Returns a string containing the settings, which are separated by commas and spaces. For example:
		/// "COM1, 19200, 8, One, None".
		/// </returns>
		public string ToString( CultureInfo culture )
		{
			// A null culture falls back to the current UI culture instead of throwing.
			if ( culture == null )
			{
				culture = CultureInfo.CurrentUICulture;
			}

			StringBuilder str = new StringBuilder();
			str.Append( m_comPortName );
			str.Append( ", " );
			str.Append( m_baudRate.ToString( culture ) );
			str.Append( ", " );
			str.Append( m_dataBits.ToString( culture ) );
			str.Append( ", " );
			str.Append( m_stopBits.ToString( culture ) );
			str.Append( ", " );
			str.Append( m_parity.ToString( culture ) );
			return str.ToString();
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets or sets the name of the port, such as "COM1".
		/// </summary>
		///
		/// <remarks>
		/// You can use the ComPortServices class to:
		/// * produce a list of port names available on the system (ComPortServices.GetPortNames).
		/// * to get the port name given its number (ComPortServices.GetPortNameFrom).
		/// * to determine if a port is available (ComPortServices.IsPortAvailable).
		/// * manage port numbering into names and vice-versa (see ComPortServices class).
		/// </remarks>
		///
		/// <value>The com port name.</value>
		///
		/// <seealso cref="ComPortServices"/>
		public string PortName
		{
			get { return m_comPortName; }
			set
			{
				// Null is stored as an empty string, so ToString and GetHashCode never see a null
				// name.
				if ( value == null )
				{
					value = "";
				}
				m_comPortName = value;
			}
		}

		/// <summary>
		/// Gets or sets the baud rate in Bps (bits per second).
		/// </summary>
		///
		/// <value>The baud rate.</value>
		public int BaudRate
		{
			get { return m_baudRate; }
			set { m_baudRate = value; }
		}

		/// <summary>
		/// Gets or sets the number of data bits used by the COM port.
		/// </summary>
		///
		/// <remarks>
		/// The valid value range for this property is from 5 to 8 inclusive.
		/// </remarks>
		///
		/// <value>The number of data bits.</value>
		public int DataBits
		{
			get { return m_dataBits; }
			// No range check is made here; values outside 5 to 8 are stored as given.
			set { m_dataBits = value; }
		}

		/// <summary>
		/// Gets or sets the stop bits used by the COM port.
		/// </summary>
		///
		/// <value>The stop bits.</value>
		public StopBits StopBits
		{
			get { return m_stopBits; }
			set { m_stopBits = value; }
		}

		/// <summary>
		/// Gets or sets the parity used by the COM port.
		/// </summary>
		///
		/// <value>The parity.</value>
		public Parity Parity
		{
			get { return m_parity; }
			set { m_parity = value; }
		}

		#endregion

		/// <summary>
		/// Serves as a hash function for a particular type, suitable for use in hashing algorithms and data
		/// structures like a hash table.
		/// </summary>
		///
		/// <returns>
		/// A hash code for the current <see cref="T:System.Object"/>.
		/// </returns>
		public override int GetHashCode()
		{
			// Only the port name feeds the hash, so settings that differ only in baud rate, bits
			// or parity hash alike.
			return m_comPortName.GetHashCode();
		}
	}
}
