using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation
{

   /// <summary>
   /// Describes the results of a read and write operation.
   /// </summary>
   public class CommunicationsResult : OperationResult
   {
      // Member Variables
      private CommunicationsError m_error;

      /// <summary>
      /// Initializes a new instance of the CommunicationsResult class.
      /// </summary>
      public CommunicationsResult()
      {
         // The default result carries no error.
         m_error = CommunicationsError.None;
      }

      /// <summary>
      /// Initializes a new instance of the CommunicationsResult class.
      /// </summary>
      /// <param name="error">A value describing the type of error that occurred, if one did occur.</param>
      /// <param name="message">A message describing the success or failure of the operation.</param>
      public CommunicationsResult(CommunicationsError error, string message) : base(error == CommunicationsError.None,
         message)
      {
         // Success is derived only from the error code: None gives a successful result and any
         // other value gives a failed one.
         m_error = error;
      }

      #region Properties

      /// <summary>
      /// Gets a value describing the type of error that occurred.
      /// </summary>
      public CommunicationsError Error
      {
         get
         {
            return m_error;
         }
      }

      #endregion
   }
}
