/*
 * Keeps a private copy of a sequence and offers only indexed reads, a count and enumeration; no
 * member here adds, removes or replaces an item.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core.Collections
{
  /// <summary>
  /// A list copied once from its source and never changed afterwards.
  /// </summary>
  [SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")]
  public class ImmutableCollection<T> : IEnumerable<T>
  {
    public ImmutableCollection(IEnumerable<T> items)
    {
      if (items == null)
      {
        throw new ArgumentNullException("items");
      }
      // The copy is made here, so later changes to the source sequence do not show in this
      // collection.
      m_items = new List<T>(items);
    }

    public T this[int index]
    {
      // An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the inner list.
      get { return m_items[index]; }
    }

    public int Count
    {
      get { return m_items.Count; }
    }

    public IEnumerator<T> GetEnumerator()
    {
      return m_items.GetEnumerator();
    }

    IEnumerator IEnumerable.GetEnumerator()
    {
      return GetEnumerator();
    }

    private List<T> m_items;
  }
}
