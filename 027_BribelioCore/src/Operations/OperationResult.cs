using System;

namespace Bribelio.Core.Operations
{
    /// <summary>
    /// Represents the result of an operation.
    /// </summary>
    public class OperationResult
    {
        // Stores whether the operation succeeded.
        private bool m_hasSucceeded;

        // Stores the message for the result.
        private string m_message;

        /// <summary>
        /// Initializes a new <see cref="OperationResult"/> instance.
        /// </summary>
        public OperationResult()
            : this(false, String.Empty)
        {
        }

        /// <summary>
        /// Initializes a new <see cref="OperationResult"/> instance.
        /// </summary>
        /// <param name="hasSucceeded">Determines if the operation was successful.</param>
        public OperationResult(bool hasSucceeded)
            : this(hasSucceeded, String.Empty)
        {
        }

        /// <summary>
        /// Initializes a new <see cref="OperationResult"/> instance with the specified
        /// <paramref name="message"/> and <paramref name="hasSucceeded"/> values.
        /// </summary>
        /// <param name="hasSucceeded">Determines if the operation was successful.</param>
        /// <param name="message">The message of the operation result.</param>
        public OperationResult(bool hasSucceeded, string message)
        {
            // Normalising null to empty means Message and ToString never return null.
            if (message == null)
            {
                message = String.Empty;
            }

            // The parameterless constructor passes false here, so a default result counts as a
            // failure with an empty message.
            m_hasSucceeded = hasSucceeded;
            m_message = message;
        }

        /// <summary>
        /// Initializes a new <see cref="OperationResult"/> instance.
        /// </summary>
        /// <param name="result">The operation result to copy.</param>
        protected OperationResult(OperationResult result)
            : this(result.HasSucceeded, result.Message)
        {
        }

        /// <summary>
        /// Converts the operation result to a String representation.
        /// </summary>
        /// <returns>The contents of the operation result as a String.</returns>
        public override string ToString()
        {
            return Message;
        }

        /// <summary>
        /// Gets the operation message.
        /// </summary>
        public string Message
        {
            get
            {
                return m_message;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the operation succeeded.
        /// </summary>
        public bool HasSucceeded
        {
            get
            {
                return m_hasSucceeded;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the operation failed.
        /// </summary>
        public bool HasFailed
        {
            get
            {
                // Always the exact opposite of HasSucceeded; there is no third, undecided state.
                return !m_hasSucceeded;
            }
        }
    }
}
