namespace Bribelio.Instrumentation.Modbus.Packets
{

   /// <summary>
   /// Describes the result of a request to communicate with a MODBUS slave device.
   /// </summary>
   public class ModbusCommunicationsResult : BinaryCommunicationsResult
   {
      /// <summary>
      /// Null when built with the default constructor or when no packet was sent.
      /// </summary>
      private ModbusTransportPacket m_sentPacket;

      #region Constructors

      /// <summary>
      /// Initializes a new instance of the ModbusCommunicationsResult class.
      /// </summary>
      public ModbusCommunicationsResult()
      {
         m_sentPacket = null;
      }

      /// <summary>
      /// Initializes a new instance of the ModbusCommunicationsResult class.
      /// </summary>
      /// <param name="sentPacket">The packet which was sent over the communications link.</param>
      /// <param name="receiveResult">The packet which was received over the communications link.</param>
      public ModbusCommunicationsResult(ModbusTransportPacket sentPacket,
         ReceiveModbusPacketResult<ModbusTransportPacket> receiveResult) :
         base(sentPacket != null ? sentPacket.ToBinary() : null, receiveResult)
      {
         // The sent packet is stored as given, beside the binary form that the base class keeps.
         m_sentPacket = sentPacket;
      }

      /// <summary>
      /// Initializes a new instance of the ModbusCommunicationsResult class.
      /// </summary>
      /// <param name="sentPacket">The packet which was sent over the communications link.</param>
      /// <param name="receiveResult">The packet which was received over the communications link.</param>
      /// <param name="error">A value describing the type of error that occurred, if one did occur.</param>
      /// <param name="failureMessage">A message describing the success or failure of the communications operation.</param>
      public ModbusCommunicationsResult(ModbusTransportPacket sentPacket,
         ReceiveModbusPacketResult<ModbusTransportPacket> receiveResult, CommunicationsError error, string failureMessage) :
            base(sentPacket != null ? sentPacket.ToBinary() : null, receiveResult, error, failureMessage)
      {
         m_sentPacket = sentPacket;
      }

      #endregion

      #region Properties

      /// <summary>
      /// Gets the packet which was sent over the communications link.
      /// </summary>
      public ModbusTransportPacket SentPacket
      {
         get
         {
            return m_sentPacket;
         }
      }

      /// <summary>
      /// Gets the packet which was received over the communications link.
      /// </summary>
      public new ReceiveModbusPacketResult<ModbusTransportPacket> Received
      {
         get
         {
            // The base Received property is shadowed, not overridden; the cast yields null when
            // the stored result is a plain binary result, as it is after the default constructor.
            return base.Received as ReceiveModbusPacketResult<ModbusTransportPacket>;
         }
      }

      #endregion
   }
}
