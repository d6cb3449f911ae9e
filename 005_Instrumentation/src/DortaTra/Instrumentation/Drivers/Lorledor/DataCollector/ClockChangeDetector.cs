using System;
using System.Diagnostics;

namespace DortaTra.Instrumentation.Drivers.Lorledor.DataCollector
{
    /// <summary>
    /// Tells a change of the system clock from normal running: the wall clock is compared with a
    /// stopwatch, which the clock setting does not move.
    /// </summary>
    public class ClockChangeDetector
    {
        private readonly Stopwatch m_swElapsed = new Stopwatch();
        private DateTime m_dtLastCheck;

        public ClockChangeDetector()
        {
            TimeThreshold = TimeSpan.FromSeconds(10.0);
            Reset();
        }

        /// <summary>
        /// A difference between wall clock and stopwatch above this counts as a clock change.
        /// </summary>
        public TimeSpan TimeThreshold { get; set; }

        /// <summary>
        /// Set by CheckClock when the clock moved; stays set until Reset.
        /// </summary>
        public bool HasClockChanged { get; private set; }

        /// <summary>
        /// Compares the wall clock time passed since the last check with the stopwatch time, then
        /// starts the next interval from now.
        /// </summary>
        public void CheckClock()
        {
            DateTime dtNow = DateTime.UtcNow;
            TimeSpan tsDrift = (dtNow - m_dtLastCheck) - m_swElapsed.Elapsed;
            if (tsDrift.Duration() > TimeThreshold)
                HasClockChanged = true;

            m_dtLastCheck = dtNow;
            m_swElapsed.Restart();
        }

        public void Reset()
        {
            HasClockChanged = false;
            m_dtLastCheck = DateTime.UtcNow;
            m_swElapsed.Restart();
        }
    }
}
