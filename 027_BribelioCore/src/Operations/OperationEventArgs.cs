/*
 * Event data naming the operation an event concerns; passing a null operation throws
 * ArgumentNullException at construction.
 */
using System;

namespace Bribelio.Core.Operations
{
  public class OperationEventArgs : EventArgs
  {
    public OperationEventArgs(IOperation operation)
    {
      if (operation == null)
      {
        throw new ArgumentNullException("operation");
      }
      m_operation = operation;
    }

    public IOperation Operation
    {
      get { return m_operation; }
    }

    private IOperation m_operation;
  }
}
