/*
 * Sorts port names by the number ComPortServices finds in them rather than by text. COM3 minus
 * COM10 gives -7, so COM3 comes first, and names without a parsable number count as -1.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using Bribelio.Core;
using Bribelio.Core.Resources;

namespace Bribelio.Instrumentation
{
  /// <summary>
  /// Compares COM port names for sorting.
  /// </summary>
  [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "ComPort")]
  public class ComPortNameComparer : Comparer<string>
  {
    public override int Compare(string x, string y)
    {
      if (x == y) return 0;

      int xNumber = ComPortServices.GetPortNumberFrom(x);
      int yNumber = ComPortServices.GetPortNumberFrom(y);

      return xNumber - yNumber;
    }
  }
}
