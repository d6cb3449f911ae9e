/*
 * Pairs two values of independent types, fixed by the constructor and read back unchanged through
 * Item1 and Item2.
 */
namespace Bribelio.Core.Collections
{
  /// <summary>
  /// A pair of values.
  /// </summary>
  public class Tuple<T1, T2>
  {
    public Tuple(T1 item1, T2 item2)
    {
      m_item1 = item1;
      m_item2 = item2;
    }

    public T1 Item1
    {
      get { return m_item1; }
    }

    public T2 Item2
    {
      get { return m_item2; }
    }

    private T1 m_item1;
    private T2 m_item2;
  }
}
