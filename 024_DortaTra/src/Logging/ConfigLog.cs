/*
 * Holds log time settings as a Config subclass: a rolling flag, a fixed start and end window, and
 * a rolling duration. Each setter stores a new value only when it differs from the current one,
 * and only then flags the object as modified, so assigning an equal value leaves the modified
 * state alone. RollingDuration is clamped into the MinRollingDuration to MaxRollingDuration range
 * before that comparison is made.
 */
using System;

namespace Logging
{
   public class ConfigLog : DortaTra.Core.Config
   {
      //Constructors
      public ConfigLog()
      {
         //Initialize Member Vars
         m_bIsRolling = true;
         m_dtStaticEndTime = DateTime.Now;
         // Subtracting the current seconds component drops the seconds from the end time: 10:42:37
         // becomes 10:42:00, plus any sub-second part DateTime.Now carried.
         m_dtStaticEndTime = m_dtStaticEndTime.Subtract(new TimeSpan(0, 0, m_dtStaticEndTime.Second));
         // By default the static window covers the seven days that end at that end time.
         m_dtStaticStartTime = m_dtStaticEndTime.Subtract(new TimeSpan(7, 0, 0, 0));
         m_tsRollingDuration = new TimeSpan (7,0,0,0); //Defaults to 7 days
      }


      //Public Constants
      public readonly static TimeSpan MinRollingDuration = new TimeSpan(0, 0, MinRollingDurationSecs);
      public readonly static TimeSpan MaxRollingDuration = new TimeSpan(MaxRollingDurationDays, 0, 0, 0);
      public const int MinRollingDurationSecs = 60;  //1 minute
      public const int MaxRollingDurationDays = 8;   //8 days



      //Public Properties
      public bool IsRolling
      {
         get { return m_bIsRolling; }
         set
         {
            if (m_bIsRolling != value)
            {
               m_bIsRolling = value;
               WasModified = true;
            }
         }
      }

      public DateTime StartTime
      {
         get { return m_dtStaticStartTime; }
         set
         {
            if (!DateTime.Equals(m_dtStaticStartTime, value))
            {
               m_dtStaticStartTime = value;
               m_bWasModified = true;
            }
         }
      }

      public DateTime EndTime
      {
         get { return m_dtStaticEndTime; }
         set
         {
            if (!DateTime.Equals(m_dtStaticEndTime, value))
            {
               m_dtStaticEndTime = value;
               m_bWasModified = true;
            }
         }
      }



      public TimeSpan RollingDuration
      {
         get { return m_tsRollingDuration; }
         set
         {
            // The value is clamped first, so 30 seconds is stored as 1 minute and 10 days as 8
            // days, and only the clamped value is compared with the stored one.
            if (TimeSpan.Compare(value, MinRollingDuration) < 0)
               value = MinRollingDuration;
            else if (TimeSpan.Compare(value, MaxRollingDuration) > 0)
               value = MaxRollingDuration;
            if (!TimeSpan.Equals(m_tsRollingDuration, value))
            {
               m_tsRollingDuration = value;
               m_bWasModified = true;
            }
         }
      }


      //Private Member Variables
      private bool m_bIsRolling;
      private DateTime m_dtStaticStartTime;
      private DateTime m_dtStaticEndTime;
      private TimeSpan m_tsRollingDuration;
   }
}
