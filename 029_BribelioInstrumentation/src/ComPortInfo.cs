using System;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Instrumentation
{
	/// <summary>
	/// Provides detailed information about a serial communications port.
	/// </summary>
	[SuppressMessage( "Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "ComPort" )]
	public class ComPortInfo
	{
		private string m_portName;
		private int m_portNumber;
		private bool m_exists;
		private bool m_isAvailable;

		/// <summary>
		/// Initializes an instance of the ComPortInfo class.
		/// </summary>
		///
		/// <param name="portName">
		/// The name of the serial communications port to get information about.
		/// </param>
		public ComPortInfo( string portName )
		{
			// An empty name is rejected the same way as null, with ArgumentNullException.
			if ( String.IsNullOrEmpty( portName ) )
			{
				throw new ArgumentNullException( "portName" );
			}

			m_portName = portName;
			// The number, existence and availability are captured once here; the properties return
			// these snapshots and do not reflect later changes to the port.
			m_portNumber = ComPortServices.GetPortNumberFrom( portName );
			m_exists = ComPortServices.DoesPortExist( portName );
			m_isAvailable = ComPortServices.IsPortAvailable( portName );
		}

		#region Public Methods

		/// <summary>
		/// Returns the name of the serial communications port.
		/// </summary>
		///
		/// <returns>
		/// A string containing the name of the serial communications port
		/// </returns>
		public override string ToString()
		{
			return m_portName;
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets the name of the serial communications port.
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
		/// <value>The serial port name.</value>
		///
		/// <seealso cref="ComPortServices"/>
		public string PortName
		{
			get { return m_portName; }
		}

		/// <summary>
		/// Gets the number of the serial communications port.
		/// </summary>
		///
		/// <value>The serial port number.</value>
		public int PortNumber
		{
			get { return m_portNumber; }
		}

		/// <summary>
		/// Gets a value indicating whether the serial port exists on the system.
		/// </summary>
		///
		/// <value>True if the serial port exists, otherwise false.</value>
		///
		/// <seealso cref="ComPortServices"/>
		public bool Exists
		{
			get { return m_exists; }
		}

		/// <summary>
		/// Gets a value indicating whether the serial port is available.
		/// </summary>
		///
		/// <value>True if the serial port is available, otherwise false.</value>
		///
		/// <seealso cref="ComPortServices"/>
		public bool IsAvailable
		{
			get { return m_isAvailable; }
		}

		/// <summary>
		/// Gets a value indicating whether the serial port is not available.
		/// </summary>
		///
		/// <value>True if the serial port is not available, otherwise false.</value>
		///
		/// <seealso cref="ComPortServices"/>
		public bool IsNotAvailable
		{
			get { return !( this.IsAvailable ); }
		}

		#endregion

		#region Public Static Methods

		/// <summary>
		/// Creates a new ComPortInfo instance from a serial port number.
		/// </summary>
		///
		/// <param name="portNumber">
		/// The serial port number to get information about.
		/// </param>
		///
		/// <returns>
		/// A <see cref="ComPortInfo"/> object indicating information about the specified serial port.
		/// </returns>
		public static ComPortInfo From( int portNumber )
		{
			// The number is converted to a name first, so an unusable number fails in the
			// constructor's name check if it yields an empty name.
			return new ComPortInfo( ComPortServices.GetPortNameFrom( portNumber ) );
		}

		/// <summary>
		/// Creates a new ComPortInfo instance from a serial port name.
		/// </summary>
		///
		/// <param name="portName">
		/// The serial port name to get information about.
		/// </param>
		///
		/// <returns>
		/// A <see cref="ComPortInfo"/> object indicating information about the specified serial port.
		/// </returns>
		public static ComPortInfo From( string portName )
		{
			return new ComPortInfo( portName );
		}

		#endregion
	}
}
