/*
 * Wraps a millisecond count taken from Environment.TickCount in a value type, so that it can be
 * shifted, compared, hashed and mapped back to wall-clock time. Each shift returns a new value and
 * leaves the stored count unchanged. Equality, hashing and the comparison operators all reduce to
 * the single int field.
 */
using System;
using System.Globalization;

namespace Bribelio.Core
{
  public struct Ticks : IComparable
  {
    private int m_ticks;
    #region Constructors

    public Ticks(Ticks ticksValue)
    {
      this.m_ticks = ticksValue.m_ticks;
    } // public Ticks( Ticks ticksValue )
    public Ticks( int value )
    {
      this.m_ticks = value;
    } // public Ticks( int value )

    #endregion Constructors

    public Ticks AddMilliseconds( int milliseconds )
    {
			return new Ticks( m_ticks + milliseconds );
    } // AddMilliseconds()

    [System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "seconds*1000" )]
    public Ticks AddSeconds( int seconds )
    {
      // Seconds become milliseconds before adding, e.g. 2 seconds adds 2000.
      return new Ticks( m_ticks + seconds * 1000 );
    } // AddSeconds()

    [System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "minutes*60000" )]
    public Ticks AddMinutes( int minutes )
    {
			return new Ticks( m_ticks + minutes * 60000 );
    } // AddMinutes()

    public Ticks Add( TimeSpan value )
    {
			// The cast drops any fractional millisecond, so 1.9 ms adds 1.
			return new Ticks( m_ticks + ( int )value.TotalMilliseconds );
    } // Add()

    public TimeSpan Subtract( Ticks value )
    {
			// The result is negative when the argument holds the later count.
			return new TimeSpan( 0, 0, 0, 0, m_ticks - value.m_ticks );
    } // Subtract()

    public bool Equals( Ticks ticksValue )
    {
      return ( this.m_ticks == ticksValue.m_ticks );
    } // Equals()

    public override bool Equals( Object obj )
    {
      // Null or a boxed value of another type compares unequal.
      return ( ( obj != null ) &&
              ( obj is Ticks ) &&
              ( this.Equals( ( Ticks )obj ) ) );
    } // Equals()

    public static bool Equals( Ticks ticks1, Ticks ticks2 )
    {
      return ( ticks1.Equals( ticks2 ) );
    } // Equals()

    public static bool operator ==( Ticks ticks1, Ticks ticks2 )
    {
      return ( ticks1.Equals( ticks2 ) );
    } // operator ==()

    public static bool operator !=( Ticks ticks1, Ticks ticks2 )
    {
      return !( ticks1.Equals( ticks2 ) );
    } // operator !=()

    public int CompareTo( Ticks ticksValue )
    {
      int valueTicks = ticksValue.m_ticks;

      // Int32.MinValue is raised to MinValue + 1 before the difference is taken.
      if (Int32.MinValue == valueTicks)
        valueTicks++;

      // Only the sign of the difference is returned, e.g. 5 against 3 gives 2, so 1.
      int result = this.m_ticks - valueTicks;

      if (result<0)
        return -1;

      if (result == 0)
        return 0;

      return 1;
    } // CompareTo()

    public int CompareTo( Object obj )
    {
      // Null and non-Ticks objects sort below any Ticks, so 1 is returned.
      if (obj == null)
      {
        return 1;
      } // if
      else
        if (!( obj is Ticks ))
      {
        return 1;
      } // if !
			else
				return CompareTo( ( Ticks )obj );
    } // CompareTo()

    public static int Compare( Ticks ticks1, Ticks ticks2 )
    {
      return ( ticks1.CompareTo( ticks2 ) );
    } // Compare()

    public static bool operator >( Ticks ticks1, Ticks ticks2 )
    {
      return ( ticks1.CompareTo( ticks2 ) > 0 );
    } // operator >()

    public static bool operator <( Ticks ticks1, Ticks ticks2 )
    {
      return ( ticks1.CompareTo( ticks2 ) < 0 );
    } // operator <()

    public override int GetHashCode( )
    {
      // The raw count serves as the hash, so values equal under Equals hash alike.
      return ( this.m_ticks );
    } // GetHashCode()

    public override string ToString( )
    {
			return m_ticks.ToString( CultureInfo.CurrentUICulture );
    } // ToString()

    [System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "integer" )]
    public int ToInteger()
    {
      return ( this.m_ticks );
    } // ToInteger()

    public static Ticks Now
    {
      get
      {
        // Environment.TickCount counts milliseconds since the system started.
        return new Ticks( Environment.TickCount );
      }
    }

    public DateTime ToDateTime()
    {
      Ticks utcNow = Ticks.Now;
      DateTime now = DateTime.Now;

      // The elapsed time since this count is taken off the current clock, e.g. a current count of
      // 10000 against 7000 gives 3000 ms, so the result is three seconds before DateTime.Now.
      TimeSpan timeSpan = utcNow.Subtract( this );

      return now.Subtract( timeSpan );
    }

  } // Ticks

} // Bribelio.Core
