using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core.Collections
{
  /// <summary>
  /// A set that keeps its items in the order they were added; adding an item already present
  /// changes nothing.
  /// </summary>
  [SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")]
  public class OrderedSet<T> : IEnumerable<T>
  {
    public OrderedSet()
    {
      m_items = new List<T>();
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
    /// Returns false when the item was already present.
    /// </summary>
    public bool Add(T item)
    {
      if (m_items.Contains(item))
      {
        return false;
      }
      m_items.Add(item);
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

    /// <summary>
    /// Moves an item already present to <paramref name="index"/>.
    /// </summary>
    public void Insert(int index, T item)
    {
      int oldIndex = m_items.IndexOf(item);
      if (oldIndex >= 0)
      {
        m_items.RemoveAt(oldIndex);
        if (oldIndex < index)
        {
          --index;
        }
      }
      m_items.Insert(index, item);
    }

    public void Clear()
    {
      m_items.Clear();
    }

    public bool Contains(T item)
    {
      return m_items.Contains(item);
    }

    public int IndexOf(T item)
    {
      return m_items.IndexOf(item);
    }

    [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
    public List<T> ToList()
    {
      return new List<T>(m_items);
    }

    public IEnumerator<T> GetEnumerator()
    {
      return m_items.GetEnumerator();
    }

    IEnumerator IEnumerable.GetEnumerator()
    {
      return GetEnumerator();
    }

    public override int GetHashCode()
    {
      // Hash is of the items in order, so sets equal by content hash the same.
      EqualityComparer<T> comparer = EqualityComparer<T>.Default;
      int hash = 17;
      foreach (T item in m_items)
      {
        hash = unchecked(hash * 31 + comparer.GetHashCode(item));
      }
      return hash;
    }

    /// <summary>
    /// Equal when <paramref name="items"/> holds the same items in the same order.
    /// </summary>
    public bool Equals(IEnumerable<T> items)
    {
      if (items == null)
      {
        return false;
      }
      EqualityComparer<T> comparer = EqualityComparer<T>.Default;
      int index = 0;
      foreach (T item in items)
      {
        if (index >= m_items.Count || !comparer.Equals(m_items[index], item))
        {
          return false;
        }
        ++index;
      }
      return index == m_items.Count;
    }

    public override bool Equals(object obj)
    {
      return Equals(obj as IEnumerable<T>);
    }

    private List<T> m_items;
  }
}
