/*
 * A WPF command that reads the connected HASP dongle's ID and writes it, formatted, into
 * LicenseSettings.HaspId. It clears HaspId when no dongle is connected or the ID is zero. Any
 * settings property change raises CanExecuteChanged, although CanExecute always returns true.
 */
using System;
using System.Windows.Input;
using System.Windows;
using System.ComponentModel;

namespace Bribelio.License
{
    public class ReadHaspCommand : ICommand
    {
        private const int LicenseIdDonglePrefix = 0;
        private LicenseSettings m_settings;

        public ReadHaspCommand(LicenseSettings settings)
        {
            m_settings = settings;
            m_settings.PropertyChanged += new PropertyChangedEventHandler(settings_PropertyChanged);
        }

        private void settings_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (CanExecuteChanged != null)
            {
                CanExecuteChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Lets code run the command without a parameter; Execute never uses its parameter.
        /// </summary>
        public void Execute()
        {
            Execute(null);
        }
        public bool CanExecute(object parameter)
        {
            return true;
        }


        public event EventHandler CanExecuteChanged;

        public void Execute(object parameter)
        {
            if (!DongleHasp.IsConnected())
            {
                m_settings.HaspId = string.Empty;
                MessageBox.Show("HASP dongle not found!", "HASP ID", MessageBoxButton.OK);
                return;
            }

            int donglekey = DongleHasp.GetDongleID();
            if (donglekey == 0)
            {
                m_settings.HaspId = string.Empty;
                return;
            }

            // Get Hex Representation of Dongle Key, split it up and add it to the KEYPAIR-ID prefix
            string hexKey = donglekey.ToString("X8");
            // X8 always yields eight hex digits for any int, so the substrings stay in range. For
            // example, 0x1A2B3C4D gives "1A2B3C4D", and with the 0 prefix the result is
            // "01A-2B3-C4D".
            m_settings.HaspId = string.Format("{0}{1}-{2}-{3}", LicenseIdDonglePrefix.ToString(), hexKey.Substring(0, 2), hexKey.Substring(2, 3), hexKey.Substring(5, 3));
        }
    }
}
