using System;
using Bribelio.Core.Operations;

namespace Bribelio.Core.Transactions
{
    /// <summary>
    /// Represents an operation object that encapsulates additional operations within a transaction.
    /// </summary>
    public class TransactionOperation : Operation<OperationResult>
    {
        /// <summary>
        /// Set once a transaction request is queued and read again from the acceptance callback, so
        /// it must not change while executing; the property setters enforce this through
        /// ValidateSettingsChange.
        /// </summary>
        private ITransactionalObject m_transactionalObject;
        private TransactionScope m_transactionScope;
        private IOperation m_operationToExecute;
        private IExecutionStatus m_executionStatus;
        /// <summary>
        /// Counts retries after the first attempt, so a value of 2 allows up to three executions in
        /// total.
        /// </summary>
        private int m_maxRetries;
        /// <summary>
        /// Reset at the start of every execution so that failures from an earlier run do not use up
        /// the retries of this one.
        /// </summary>
        private int m_failureCount;

        /// <summary>
        /// Initializes a new <see cref="TransactionOperation"/> instance.
        /// </summary>
        /// <param name="name">The name of the operation.</param>
        public TransactionOperation(string name)
            : base(name)
        {
            m_transactionalObject = null;
            m_transactionScope = null;
            m_operationToExecute = null;
            m_executionStatus = null;
            m_failureCount = 0;
            m_maxRetries = 0;
        }

        /// <summary>
        /// Gets or sets the <see cref="ITransactionalObject"/> instance associated with
        /// the <see cref="TransactionOperation"/> when executed.
        /// </summary>
        public ITransactionalObject TransactionalObject
        {
            get
            {
                return m_transactionalObject;
            }
            set
            {
                ValidateSettingsChange();
                m_transactionalObject = value;
            }
        }

        /// <summary>
        /// Gets or sets the instance of the operation that will be executed by the
        /// <see cref="TransactionOperation"/> when it is executed.
        /// </summary>
        public IOperation OperationToExecute
        {
            get
            {
                return m_operationToExecute;
            }
            set
            {
                ValidateSettingsChange();
                m_operationToExecute = value;
            }
        }

        /// <summary>
        /// Gets or sets the maximum number of times that the <see cref="OperationToExecute"/>
        /// object will be executed if it reports a failure.  This value can be zero to report
        /// failure immediately.
        /// </summary>
        /// <exception cref="ArgumentOutOfRangeException">
        /// Trying to set the <see cref="MaxRetries"/> to a number less than 0.
        /// </exception>
        public int MaxRetries
        {
            get
            {
                return m_maxRetries;
            }
            set
            {
                ValidateSettingsChange();
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException("value", "MaxRetries cannot be set less than zero.");
                }

                m_maxRetries = value;
            }
        }

        /// <summary>
        /// Executes the <see cref="TransactionOperation"/>.  All child operations will be executed
        /// within a transaction.
        /// </summary>
        /// <param name="scope">The scope context for the execution.</param>
        protected override void OnExecute(ExecutionScope<OperationResult> scope)
        {
            // Without an operation the scope is closed at once, so the run ends with whatever
            // result the scope already holds.
            if (m_operationToExecute == null)
            {
                // Nothing to do.
                scope.Dispose();
                return;
            }

            // Reset here rather than in the constructor because the same instance can be executed
            // more than once.
            m_failureCount = 0;

            // With a transactional object the work is deferred: this method returns while the
            // scope stays open, and the queued callback starts the transaction later and finishes
            // the execution.
            if (m_transactionalObject != null)
            {
                // Request to start the transaction...
                TransactionRequestAcceptedHandler transactionStarted = OnTransactionRequestAccepted;
                m_transactionalObject.TransactionRequests.Enqueue(transactionStarted);
                return;
            }

            // Execute transaction...
            ExecuteTransaction();
        }

        // Handles the event that the transaction request has been accepted and the
        // transaction is starting.
        private void OnTransactionRequestAccepted()
        {
            // Create transaction...
            m_transactionScope = m_transactionalObject.BeginTransaction(Name);

            // Execute transaction...
            ExecuteTransaction();
        }

        // Contains the actual transaction logic.
        private void ExecuteTransaction()
        {
            // Execute operation...
            m_executionStatus = m_operationToExecute.Execute();
            // An operation that finished synchronously is completed straight away; otherwise
            // completion waits for Ended.
            if (m_executionStatus.HasEnded)
            {
                // Nothing more to wait for, so complete the transaction...
                OnExecutionEnded();
            }
            else
            {
                // Wait for the operation to end before completing the transaction...
                m_executionStatus.Ended += m_executionStatus_Ended;
            }
        }

        // Handle the event that the operation being executed has ended.
        private void m_executionStatus_Ended(object sender, EventArgs e)
        {
            // Remove the event handler...
            m_executionStatus.Ended -= m_executionStatus_Ended;

            // Call the method to end the transaction operation...
            OnExecutionEnded();
        }

        // Handles the event that the operation to execute has ended.
        private void OnExecutionEnded()
        {
            // Store the result of the executed operation...
            ExecutionScope.Result = m_executionStatus.Result;
            // Cleared before a retry calls ExecuteTransaction, which assigns a fresh status, so
            // the ended handler always refers to the current attempt.
            m_executionStatus = null;

            // Determine if the operation succeeded or if there were retries...
            if (ExecutionScope.Result.HasFailed)
            {
                // Each failed attempt counts once. With MaxRetries 0 the first failure is final;
                // with MaxRetries 2, the third failure (count 3 > 2) ends the loop.
                m_failureCount++;
                // A retry reuses the open transaction scope, so all attempts run inside one
                // transaction.
                if (m_failureCount <= m_maxRetries)
                {
                    // Retry early and exit...
                    ExecuteTransaction();
                    // Returning here keeps the scope open; only the last attempt reaches the
                    // completion below, and its result is the one that is kept.
                    return;
                }
            }

            // Complete the transaction...
            if (m_transactionScope != null)
            {
                // Completed whether or not the last result failed; the success or failure is
                // carried only in ExecutionScope.Result.
                m_transactionScope.Complete();
                m_transactionScope.Dispose();
                // Nulled so that a later run without a transactional object does not complete a
                // scope that has already been disposed.
                m_transactionScope = null;
            }

            // Close the scope to complete the execution...
            ExecutionScope.Dispose();
        }

        // Validates that settings can be changed for this operation.
        private void ValidateSettingsChange()
        {
            // Settings are read across asynchronous callbacks, so changing them mid-run would mix
            // two configurations in one execution.
            if (IsExecuting)
            {
                throw new InvalidOperationException("Cannot change a TransactionOperation's settings while it is executing.");
            }
        }
    }
}
