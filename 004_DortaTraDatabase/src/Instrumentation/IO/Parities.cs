/*
 * Provides the three parity settings as named properties. Each read constructs a new Parity from
 * the matching ParityID.
 */
using DortaTra.Core;

namespace DortaTra.Database.Instrumentation.IO
{
  public class Parities
  {
    private Parities()
    {; //< DO NOT REMOVE : Required to prevent instantiation of this class >//
    }

    public static Parity None
    {
        get
        {
            return new Parity(ParityID.None);
        }
    }

    public static Parity Even
    {
        get
        {
            return new Parity(ParityID.Even);
        }
    }

    public static Parity Odd
    {
        get
        {
            return new Parity(ParityID.Odd);
        }
    }
  }
}
