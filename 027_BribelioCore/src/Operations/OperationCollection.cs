using System;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core.Operations
{
  /// <summary>
  /// A list of operations; AddingItem lets an owner veto an addition by throwing.
  /// </summary>
  [SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")]
  public class OperationCollection : BaseOperationCollection
  {
    /// <summary>
    /// Raised before an operation is added.
    /// </summary>
    public event EventHandler<OperationEventArgs> AddingItem;

    public OperationCollection()
    {
    }

    /// <summary>
    /// Appends <paramref name="operation"/>; a null operation is rejected by OperationEventArgs.
    /// </summary>
    public void Add(IOperation operation)
    {
      OperationEventArgs e = new OperationEventArgs(operation);
      if (AddingItem != null)
      {
        AddingItem(this, e);
      }
      Collection.Add(operation);
    }
  }
}
