using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core.Collections
{
  /// <summary>
  /// A set that keeps its items in ascending order by the type's default comparer; adding an item
  /// already present changes nothing.
  /// </summary>
  [SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")]
  public class SortedSet<T> : IEnumerable<T>
  {
    public SortedSet()
    {
      m_items = new List<T>();
      m_comparer = Comparer<T>.Default;
    }

    public T this[int index]
    {
      get { return m_items[index]; }
    }

    public int Count
    {
      get { return m_items.Count; }
    }

    /// <summary>
    /// Returns false when an equal item was already present.
    /// </summary>
    public bool Add(T item)
    {
      int index = m_items.BinarySearch(item, m_comparer);
      if (index >= 0)
      {
        return false;
      }
      // A negative result is the complement of the index where the item belongs.
      m_items.Insert(~index, item);
      return true;
    }

    public void AddRange(IEnumerable<T> items)
    {
      if (items == null)
      {
        throw new ArgumentNullException("items");
      }
      foreach (T item in items)
      {
        Add(item);
      }
    }

    public bool Remove(T item)
    {
      int index = IndexOf(item);
      if (index < 0)
      {
        return false;
      }
      m_items.RemoveAt(index);
      return true;
    }

    public void RemoveAt(int index)
    {
      m_items.RemoveAt(index);
    }

    public void Clear()
    {
      m_items.Clear();
    }

    public bool Contains(T item)
    {
      return IndexOf(item) >= 0;
    }

    public int IndexOf(T item)
    {
      int index = m_items.BinarySearch(item, m_comparer);
      return index >= 0 ? index : -1;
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
    private IComparer<T> m_comparer;
  }
}
