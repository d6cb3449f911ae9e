using System;

namespace Bribelio.Instrumentation
{
   /// <summary>
   /// Describes the status of a connection: its state and a short message.
   /// </summary>
   public class ConnectionStatus : IConnectionStatus
   {
      // Member Variables
      private ConnectionState m_connectionState;
      private string m_message;

      /// <summary>
      /// Occurs when the status has been updated.
      /// </summary>
      public event EventHandler<EventArgs> Updated;

      /// <summary>
      /// Initializes a new instance of the ConnectionStatus class, as closed.
      /// </summary>
      public ConnectionStatus()
      {
         m_connectionState = ConnectionState.Closed;
         m_message = string.Empty;
      }

      #region Properties

      /// <summary>
      /// Gets the current connection state.
      /// </summary>
      public ConnectionState ConnectionState
      {
         get
         {
            return m_connectionState;
         }
      }

      /// <summary>
      /// Gets a value indicating whether the connection is open.
      /// </summary>
      public bool IsConnectionOpen
      {
         get
         {
            return m_connectionState == ConnectionState.Open;
         }
      }

      /// <summary>
      /// Gets a value indicating whether the connection is closed.
      /// </summary>
      public bool IsConnectionClosed
      {
         get
         {
            return m_connectionState == ConnectionState.Closed;
         }
      }

      /// <summary>
      /// Gets a value indicating whether the connection has been broken.
      /// </summary>
      public bool IsConnectionBroken
      {
         get
         {
            return m_connectionState == ConnectionState.Broken;
         }
      }

      /// <summary>
      /// Gets a message describing the current status, as given by <see cref="ToString"/>.
      /// </summary>
      public string StatusMessage
      {
         get
         {
            return ToString();
         }
      }

      #endregion

      #region Methods

      /// <summary>
      /// Gets a message describing the current status of the connection.
      /// </summary>
      /// <returns>A short message describing the status.</returns>
      public override string ToString()
      {
         return m_message;
      }

      /// <summary>
      /// Changes the state of the connection and the state message.
      /// </summary>
      /// <param name="state">The state of the connection.</param>
      /// <param name="message">A short message describing the current state.</param>
      public void UpdateState(ConnectionState state, string message)
      {
         if (message == null)
         {
            message = string.Empty;
         }

         m_connectionState = state;
         m_message = message;
         OnUpdate();
      }

      /// <summary>
      /// Marks the connection as broken.
      /// </summary>
      /// <param name="message">A short message describing why the connection broke.</param>
      public void UpdateAsBroken(string message)
      {
         UpdateState(ConnectionState.Broken, message);
      }

      /// <summary>
      /// Copies the state and message of another status.
      /// </summary>
      /// <param name="status">The status to copy.</param>
      public void Update(IConnectionStatus status)
      {
         if (status == null)
         {
            throw new ArgumentNullException("status");
         }

         UpdateState(status.ConnectionState, status.StatusMessage);
      }

      /// <summary>
      /// Notifies all observers that the status has changed.
      /// </summary>
      protected virtual void OnUpdate()
      {
         if (Updated != null)
         {
            Updated(this, EventArgs.Empty);
         }
      }

      #endregion
   }
}
