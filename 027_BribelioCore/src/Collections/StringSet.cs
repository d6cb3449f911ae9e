using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core.Collections
{
  /// <summary>
  /// A set of strings kept in insertion order, with the members that change it.
  /// </summary>
  [SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")]
  public class StringSet : BaseStringSet
  {
    public StringSet()
    {
    }

    /// <summary>
    /// Returns false when the string was already present.
    /// </summary>
    public bool Add(string item)
    {
      return Collection.Add(item);
    }

    public void AddRange(IEnumerable<string> items)
    {
      Collection.AddRange(items);
    }

    /// <summary>
    /// Puts <paramref name="item"/> at <paramref name="index"/>, moving it there if already present.
    /// </summary>
    public void Insert(int index, string item)
    {
      Collection.Insert(index, item);
    }

    public void Clear()
    {
      Collection.Clear();
    }
  }
}
