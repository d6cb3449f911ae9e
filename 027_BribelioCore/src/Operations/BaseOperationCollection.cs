/*
 * Keeps operations in a List<IOperation> that derived classes change through the protected
 * Collection property, while outside callers get only indexing, counting, lookup and enumeration.
 * The copying constructor shares the source's list instead of copying it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core.Operations
{
  /// <summary>
  /// Base for lists of operations, exposing only the read members.
  /// </summary>
  [SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")]
  public abstract class BaseOperationCollection : IEnumerable<IOperation>
  {
    protected BaseOperationCollection()
    {
      m_operations = new List<IOperation>();
    }

    /// <summary>
    /// Shares the other collection's list, so a read-only wrapper sees later changes to the
    /// source.
    /// </summary>
    protected BaseOperationCollection(BaseOperationCollection operations)
    {
      if (operations == null)
      {
        throw new ArgumentNullException("operations");
      }
      // Takes the reference, not the items, so both instances change together.
      m_operations = operations.m_operations;
    }

    [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
    protected List<IOperation> Collection
    {
      get { return m_operations; }
    }

    public IOperation this[int index]
    {
      get { return m_operations[index]; }
    }

    public int Count
    {
      get { return m_operations.Count; }
    }

    public bool Contains(IOperation operation)
    {
      // Contains and IndexOf search linearly using the operations' default equality; IndexOf
      // returns -1 when the operation is absent.
      return m_operations.Contains(operation);
    }

    public int IndexOf(IOperation operation)
    {
      return m_operations.IndexOf(operation);
    }

    public IEnumerator<IOperation> GetEnumerator()
    {
      // Enumerates the live list, so adding through Collection during a foreach makes the
      // enumerator throw.
      return m_operations.GetEnumerator();
    }

    IEnumerator IEnumerable.GetEnumerator()
    {
      return GetEnumerator();
    }

    private List<IOperation> m_operations;
  }
}
