using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core.Collections
{
  /// <summary>
  /// Exposes only the base class's read members over another set's storage.
  /// </summary>
  [SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")]
  public class ReadOnlyStringSet : BaseStringSet
  {
    /// <summary>
    /// Wraps the given set rather than copying it.
    /// </summary>
    public ReadOnlyStringSet(StringSet strings)
      : base(strings)
    {
    }
  }
}
