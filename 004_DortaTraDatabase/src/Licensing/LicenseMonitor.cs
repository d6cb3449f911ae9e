/*
 * Keeps a single static license status current and tells subscribers when it changes. Validate
 * fetches settings through LicenseServices and hands them to the status. The status's Updated
 * handler records the first valid license and raises UpdatedLicense, and both paths end in
 * DoValidation. DoValidation compares current validity with the last result held in static flags,
 * logs transitions, raises the found, not-found and nag events, and retunes the assigned timer,
 * whose Elapsed handler calls Validate again. Nothing is checked periodically until a timer is
 * assigned through Timer and started.
 */
using System;
using System.Threading;
using DortaTra.Core;
using DortaTra.Database.Database;
using DortaTra.Database.XmlFiles;

namespace DortaTra.Database.Licensing
{
    public class LicenseMonitor
    {

        /// <summary>
        /// One minute. The timer ticks this often while the license is invalid, so the nag event
        /// repeats each minute.
        /// </summary>
        public const double NagIntervalInMilliseconds = 60000;
        /// <summary>
        /// Half an hour (1,800,000 ms). This is the check interval while the license is valid and
        /// the interval any newly assigned timer gets.
        /// </summary>
        public const double ValidationIntervalInMilliseconds = 3600000 / 2;

        /// <summary>
        /// Guards against re-entry: events raised inside DoValidation can lead back to Validate,
        /// and so to DoValidation, before the first call has finished.
        /// </summary>
        private static bool DoValidation_s_bIsValidating = false;
        /// <summary>
        /// Result of the previous DoValidation, used to tell a transition from a repeat. Logs and
        /// LicenseNotFound fire only when this flips from valid to invalid.
        /// </summary>
        private static bool DoValidation_s_bWasLicenseValid = false;
        private static EventHandler<EventArgs> LicenseFoundEvent;
        private static EventHandler<EventArgs> LicenseNotFoundEvent;
        private static EventHandler<EventArgs> LicenseNotFoundNagEvent;
        private static LicenseStatus s_currentLicense;
        /// <summary>
        /// First valid license seen by the Updated handler; it is never replaced afterward.
        /// </summary>
        private static LicenseSettings s_startupLicense;
        private static System.Timers.Timer s_timCheck = null;
        private static EventHandler<EventArgsLicenseStatus> UpdatedLicenseEvent;

        private LicenseMonitor() { }

        public static event EventHandler<EventArgs> LicenseFound
        {
            add
            {
                LicenseFoundEvent += value;
            }
            remove
            {
                LicenseFoundEvent -= value;
            }
        }

        public static event EventHandler<EventArgs> LicenseNotFound
        {
            add
            {
                LicenseNotFoundEvent += value;
            }
            remove
            {
                LicenseNotFoundEvent -= value;
            }
        }

        public static event EventHandler<EventArgs> LicenseNotFoundNag
        {
            add
            {
                LicenseNotFoundNagEvent += value;
            }
            remove
            {
                LicenseNotFoundNagEvent -= value;
            }
        }

        public static event EventHandler<EventArgsLicenseStatus> UpdatedLicense
        {
            add
            {
                UpdatedLicenseEvent += value;
            }
            remove
            {
                UpdatedLicenseEvent -= value;
            }
        }

        public static LicenseStatus CurrentLicense
        {
            get
            {
                return (s_currentLicense);
            }
        }

        public static LicenseSettings StartupLicense
        {
            get
            {
                return (s_startupLicense);
            }
        }

        public static System.Timers.Timer Timer
        {
            get
            {
                return (s_timCheck);
            }
            set
            {
                // Assigning the same timer again returns here, which keeps Elapsed from being
                // hooked up twice.
                if (value == s_timCheck)
                {
                    return;
                }
                s_timCheck = value;
                s_timCheck.Elapsed += new System.Timers.ElapsedEventHandler(m_timCheck_Elapsed);
                // The interval is changed with the timer stopped, and the timer is restarted only
                // if it was already running, so assigning a stopped timer does not start checks.
                bool bWasEnabled = s_timCheck.Enabled;
                if (bWasEnabled)
                {
                    s_timCheck.Stop();
                }
                s_timCheck.Interval = ValidationIntervalInMilliseconds;
                if (bWasEnabled)
                {
                    s_timCheck.Start();
                }
            }
        }

        public static bool IsRunning()
        {
            if (s_timCheck == null)
            {
                return (false);
            }
            return (s_timCheck.Enabled);
        }// End IsRunning()

        public static bool Validate()
        {
            // DoValidation runs here only when Update returns false; the Updated handler calls it
            // too.
            if (!s_currentLicense.Update(LicenseServices.FetchLicense()))
            {
                DoValidation();
            }
            return (s_currentLicense.IsValid());
        } // End Validate()


        static LicenseMonitor()
        {
            s_currentLicense = new LicenseStatus();
            s_currentLicense.Updated += new EventHandler<System.EventArgs>(s_currentLicense_Updated);
        }

        private static void DoValidation()
        {
            string sLogMessage = string.Empty;
            bool bWasRunning = false;
            bool bIsValid = false;

            bIsValid = s_currentLicense.IsValid();
            // When the license is valid now and was valid last time there is nothing to report, so
            // the steady state costs one IsValid call.
            if (bIsValid && DoValidation_s_bWasLicenseValid == true)
            {
                return;
            }

            if (DoValidation_s_bIsValidating)
            {
                return;
            }
            DoValidation_s_bIsValidating = true;

            // The timer is stopped while handlers run. Example: previously valid, now expired, so
            // the expiry is logged, LicenseNotFound and LicenseNotFoundNag fire, and the timer
            // restarts at one minute. On later ticks that stay invalid, only the nag fires.
            if (!bIsValid)
            {
                bWasRunning = IsRunning();
                if (bWasRunning)
                {
                    s_timCheck.Stop();
                }

                if (DoValidation_s_bWasLicenseValid)
                {
                    if (!s_currentLicense.HasLicense())
                    {
                        sLogMessage = Convert.ToString(Strings.LogLicenseNotFound);
                    }
                    else if (s_currentLicense.HasExpired())
                    {
                        sLogMessage = Convert.ToString(Strings.LogLicenseHasExpired);
                    }
                    else
                    {
                        sLogMessage = Convert.ToString(Strings.LogLicenseReceivedInvalid);
                    }
                    Database.LogServices.Write(Logging.NonUserNames.System, Logging.LogEntryType.Alert, sLogMessage, false);
                }

                if (DoValidation_s_bWasLicenseValid
                    && EventMgr.HasListeners(ref LicenseNotFoundEvent))
                {
                    LicenseNotFoundEvent.Invoke(null, EventArgs.Empty);
                }

                if (EventMgr.HasListeners(ref LicenseNotFoundNagEvent))
                {
                    LicenseNotFoundNagEvent.Invoke(null, EventArgs.Empty);
                }

                // Validity is read again because a nag handler may have supplied a license. If so,
                // the long interval is kept and the valid branch below also runs.
                bIsValid = s_currentLicense.IsValid();
                if (s_timCheck != null)
                {
                    if (bIsValid)
                    {
                        s_timCheck.Interval = LicenseMonitor.ValidationIntervalInMilliseconds;
                    }
                    else
                    {
                        s_timCheck.Interval = LicenseMonitor.NagIntervalInMilliseconds;
                    }
                    if (bWasRunning)
                    {
                        s_timCheck.Start();
                    }
                }
            }

            // Recording the result before the valid branch means a first valid result, or a return
            // from invalid, logs and raises LicenseFound once, while later valid checks return
            // early.
            DoValidation_s_bWasLicenseValid = bIsValid;
            if (bIsValid)
            {
                bWasRunning = IsRunning();
                if (bWasRunning)
                {
                    s_timCheck.Stop();
                    s_timCheck.Interval = LicenseMonitor.ValidationIntervalInMilliseconds;
                    s_timCheck.Start();
                }
                sLogMessage = Strings.LogLicenseReceivedValid;
                Database.LogServices.Write(Logging.NonUserNames.System, Logging.LogEntryType.Alert, sLogMessage, false);

                if (EventMgr.HasListeners(ref LicenseFoundEvent))
                {
                    LicenseFoundEvent.Invoke(null, EventArgs.Empty);
                }
            }

            DoValidation_s_bIsValidating = false;
        }

        private static void m_timCheck_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            Validate();
        }

        private static void s_currentLicense_Updated(object sender, EventArgs e)
        {
            if (s_startupLicense == null && s_currentLicense.IsValid())
            {
                s_startupLicense = s_currentLicense.License;
            }

            if (EventMgr.HasListeners(ref UpdatedLicenseEvent))
            {
                UpdatedLicenseEvent(null, new EventArgsLicenseStatus(LicenseMonitor.s_currentLicense));
            }
            // Subscribers see the new status before DoValidation logs or raises the found and
            // not-found events.
            DoValidation();
        }
    }
}
