/*
 * Millisecond stamp taken from Environment.TickCount, for measuring intervals rather than
 * wall-clock time. The Add methods return new values and Subtract gives a millisecond difference.
 * CompareTo orders values by the sign of their difference.
 */
using System;

public struct Ticks : IComparable  //Represents an instance of a time value
{
   private int m_iTicks; //1 tick = 1 millisecond

   public
   Ticks(Ticks ticksValue)
   {
      m_iTicks = ticksValue.m_iTicks;
   }

   private
   Ticks(int iValue)
   {
      m_iTicks = iValue;
   }


   //PUBLIC
   //AddMilliseconds
   public Ticks AddMilliseconds (int iMilliseconds)
   {
      return new Ticks(m_iTicks + iMilliseconds);
   }
    
   //AddSeconds
   public Ticks AddSeconds (int iSeconds)
   {
      // Seconds and minutes are converted to milliseconds with int arithmetic before adding.
      return new Ticks(m_iTicks + (iSeconds * 1000));
   }
     
   //AddMinutes
   public Ticks AddMinutes (int iMinutes)
   {
      return new Ticks(m_iTicks + (iMinutes * 60 * 1000));
   }

   //Subtract
   public int Subtract (Ticks ticksValue)
   {
      return m_iTicks - ticksValue.m_iTicks;
   }


   //Equals
   public bool Equals (Ticks ticksValue)
   {
      if (m_iTicks == ticksValue.m_iTicks)
         return true;
      return false;
   }
   public override bool Equals (object obj)
   {
      if (obj == null)
         return false;
      if (!(obj is Ticks))
         return false;
      return Equals((Ticks)obj);
   }


   //CompareTo
   public int CompareTo (Ticks ticksValue)
   {
      int iTicks = 0;

      iTicks = ticksValue.m_iTicks;
      // If the other value is int.MinValue, it is first moved to int.MinValue + 1.
      if (int.MinValue == iTicks)
         iTicks++;
      // Ordering comes from the sign of the difference, not a direct comparison. Under default
      // unchecked arithmetic, a stamp just past the TickCount wrap compares greater than one just
      // before it: -2147483000 minus 2147483000 wraps to 1296.
      iTicks = m_iTicks - iTicks;
      if (iTicks < 0)
         return (-1);
      if (iTicks == 0)
         return 0;
      return (1);
   }
   public int CompareTo (object obj)
   {
      if (obj == null)
         return 1;
      if (!(obj is Ticks))
         return (1);
      return this.CompareTo((Ticks)obj);
   }


   //GetHashCode
   public override int GetHashCode()
   {
      // The hash is 391 plus the int value, whose hash is the value itself.
      return unchecked(17 * 23) + this.ToInteger.GetHashCode();
    }


   //ToString
   public override string ToString ()
   {
      return m_iTicks.ToString();
   }



   //PROPERTIES
   //ToInteger
   public int ToInteger
   {
      get { return m_iTicks; }
   }

   //Now
   public static Ticks Now
   {
      get { return new Ticks(Environment.TickCount); }
   }


   //STATIC
   public static bool Equals (Ticks ticks1, Ticks ticks2)
   {
      return ticks1.Equals(ticks2);
   }
   public static bool Equals (object obj1, object obj2)
   {
      // Returns false unless both arguments are Ticks, so two nulls are unequal.
      if (!(obj1 is Ticks))
         return false;
      if (!(obj2 is Ticks))
         return false;
      return Equals((Ticks)obj1, (Ticks)obj2);
   }
   public static int Compare (Ticks ticks1, Ticks ticks2)
   {
      return ticks1.CompareTo(ticks2);
   }

}
