/*
 * Wraps an OrderedSet of strings behind lookups, a substring search, joined text and conversions
 * to StringCollection or List. Derived classes add items through the protected Collection
 * property. The copy constructor shares the source's set, while Clone builds a new set with the
 * same items in enumeration order. Equality and hashing are passed to the underlying OrderedSet.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Diagnostics.CodeAnalysis;
using System.Text;

namespace Bribelio.Core.Collections
{
  [SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")]
  public abstract class BaseStringSet : IEnumerable<string>, ICloneable
  {
    protected BaseStringSet()
    {
      m_collection = new OrderedSet<string>();
    }

    protected BaseStringSet(BaseStringSet strings)
    {
      // Shares the source's set rather than copying it, so items added through either object
      // appear in both.
      m_collection = strings.m_collection;
    }

    protected OrderedSet<string> Collection
    {
      get { return m_collection; }
    }

    public string this[int index]
    {
      get { return m_collection[index]; }
    }

    public int IndexOf(string item)
    {
      return m_collection.IndexOf(item);
    }

    public bool Contains(string item)
    {
      return m_collection.Contains(item);
    }

    /// <summary>
    /// Null and empty substrings are rejected. Otherwise each item is checked with String.Contains,
    /// which compares ordinally, and the search stops at the first hit.
    /// </summary>
    public bool ContainsSubstring(string substring)
    {
      if (substring == null)
      {
        throw new ArgumentNullException("substring");
      }
      if (substring.Length <= 0)
      {
        throw new ArgumentException("Cannot search for an empty substring.", "substring");
      }
      foreach (string item in m_collection)
      {
        if (item.Contains(substring))
        {
          return true;
        }
      }
      return false;
    }

    public int Count
    {
      get { return m_collection.Count; }
    }

    public IEnumerator<string> GetEnumerator()
    {
      return m_collection.GetEnumerator();
    }

    IEnumerator IEnumerable.GetEnumerator()
    {
      return GetEnumerator();
    }

    public override string ToString()
    {
      return ToString(", ");
    }

    public string ToString(string itemSeparator)
    {
      if (itemSeparator == null)
      {
        itemSeparator = String.Empty;
      }
      StringBuilder sb = new StringBuilder();
      foreach (string item in m_collection)
      {
        // A separator is written only once the builder holds text: "a","b" gives "a, b", but a
        // leading empty item adds no separator.
        if (sb.Length > 0)
        {
          sb.Append(itemSeparator);
        }
        sb.Append(item);
      }
      return sb.ToString();
    }

    public StringCollection ToStringCollection()
    {
      StringCollection strings = new StringCollection();
      foreach (string item in m_collection)
      {
        strings.Add(item);
      }
      return strings;
    }

    [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
    public List<string> ToStringList()
    {
      return m_collection.ToList();
    }

    public object Clone()
    {
      BaseStringSet strings = (BaseStringSet) this.MemberwiseClone();
      // MemberwiseClone copies only the reference to the set, so a new set is filled to keep the
      // clone independent.
      strings.m_collection = new OrderedSet<string>();
      foreach (string item in m_collection)
      {
        strings.m_collection.Add(item);
      }
      return strings;
    }

    public override int GetHashCode()
    {
      return m_collection.GetHashCode();
    }

    public bool Equals(IEnumerable<string> strings)
    {
      if (strings == null)
      {
        return false;
      }
      // Two string sets compare their underlying sets; any other sequence is handed to the set's
      // own Equals.
      BaseStringSet set = strings as BaseStringSet;
      if (set != null)
      {
        return m_collection.Equals(set.m_collection);
      }
      return m_collection.Equals(strings);
    }

    public override bool Equals(object obj)
    {
      BaseStringSet set = obj as BaseStringSet;
      if (set != null)
      {
        // Resolves to Equals(IEnumerable<string>) above.
        return Equals(set);
      }
      return m_collection.Equals(obj);
    }

    public bool NotEquals(IEnumerable<string> items)
    {
      return !Equals(items);
    }

    private OrderedSet<string> m_collection;
  }
}
