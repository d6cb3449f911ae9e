namespace Bribelio.Instrumentation
{
   /// <summary>
   /// Describes the status of a communication link or device.
   /// </summary>
   public class CommunicationsStatus : ConnectionStatus
   {
      // Member Variables
      private CommunicationsState m_communicationsState;
      /// <summary>
      /// Always holds a non-null value, so ToString can read Length without a null check.
      /// </summary>
      private string m_message;

      /// <summary>
      /// Initializes a new instance of the CommunicationsStatus class.
      /// </summary>
      public CommunicationsStatus()
      {
         // Starts as Disabled, which matches a closed connection.
         m_communicationsState = CommunicationsState.Disabled;
         m_message = string.Empty;
      }

      #region Properties

      /// <summary>
      /// Gets a value describing the state of the communications operation process.
      /// </summary>
      public CommunicationsState CommunicationsState
      {
         get
         {
            return m_communicationsState;
         }
      }

      /// <summary>
      /// Gets a value indicating if the communications state is <see cref="CommunicationsState.Active" />.
      /// </summary>
      public bool IsCommunicating
      {
         get
         {
            return m_communicationsState == CommunicationsState.Active;
         }
      }

      #endregion

      #region Methods

      /// <summary>
      /// Gets a message describing the current status of the communications operation.
      /// </summary>
      /// <returns>A short message describing the status.</returns>
      public override string ToString()
      {
         // The custom message is shown only while the connection is open; otherwise the base
         // connection text is used.
         if (IsConnectionOpen && m_message.Length > 0)
         {
            return m_message;
         }

         return base.ToString();
      }

      /// <summary>
      /// Changes the state of the communications operation and the state message.
      /// </summary>
      /// <param name="state">The state of the communications operation.</param>
      /// <param name="message">A short message describing the current state.</param>
      public void UpdateState(CommunicationsState state, string message)
      {
         if (message == null)
         {
            message = string.Empty;
         }

         m_communicationsState = state;
         m_message = message;
         // OnUpdate may override the state and message just set, depending on whether the
         // connection is open.
         OnUpdate();
      }

      #endregion

      #region Base Class Overrides

      /// <summary>
      /// When implemented in a derived class, notifies all observers that the status of the condition which the status
      /// object was created to report has changed.
      /// </summary>
      protected override void OnUpdate()
      {
         if (IsConnectionOpen)
         {
            // Moves from Disabled to Idle when the link opens, but keeps Active or any other state
            // already set.
            if (m_communicationsState == CommunicationsState.Disabled)
            {
               m_communicationsState = CommunicationsState.Idle;
               m_message = string.Empty;
            }
         }
         else
         {
            // A closed connection always forces Disabled and clears the message, whatever state
            // was requested.
            m_communicationsState = CommunicationsState.Disabled;
            m_message = string.Empty;
         }

         // Observers are notified only after the state has been made consistent with the
         // connection.
         base.OnUpdate();
      }

      #endregion
   }
}
