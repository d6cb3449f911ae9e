// Stands in for the activities of Piccolo.NET (UMD.HCIL.Piccolo.Activities): a timed step
// function, here the bounds animation started by PNode.AnimateToBounds.
using System;
using System.Windows.Forms;

namespace UMD.HCIL.Piccolo.Activities
{
    public class PActivity
    {
        private readonly Action<float> m_step;
        private readonly long m_duration;
        private readonly DateTime m_start = DateTime.UtcNow;
        private Timer m_timer;

        // step gets the elapsed fraction 0..1. Without a timer (no canvas) or time, it ends at once.
        internal PActivity(long duration, bool animate, Action<float> step)
        {
            m_step = step;
            m_duration = duration;
            if (!animate || duration <= 0)
            {
                step(1);
                return;
            }
            m_timer = new Timer { Interval = 20 };
            m_timer.Tick += (s, e) => Step();
            m_timer.Start();
        }

        // Milliseconds between steps; 0 steps as often as the timer allows.
        public long StepInterval
        {
            get { return m_timer?.Interval ?? 0; }
            set { if (m_timer != null) m_timer.Interval = (int)Math.Max(1, value); }
        }

        private void Step()
        {
            float t = (float)Math.Min(1.0, (DateTime.UtcNow - m_start).TotalMilliseconds / m_duration);
            m_step(t);
            if (t >= 1)
                Terminate();
        }

        // Stops the activity where it is.
        public void Terminate()
        {
            m_timer?.Stop();
            m_timer?.Dispose();
            m_timer = null;
        }
    }
}
