/*
 * Checks the e-mail notification fields and picks a port when the security mode changes, all on
 * plain values rather than controls. The user name and password checks pass whenever
 * authentication is off. The port, timeout and host checks read the values held in
 * ConfigNotification. The port and timeout checks also need their text boxes to be non-empty.
 */
using System.Linq;

using AegisImplicitMail;

using DortaTra.Core.Notification;

namespace DortaTra.WpfForms.Notification
{
   /// <summary>
   /// The field checks and port defaults of FormEmailNotificationSetup, on the values its controls
   /// hold, so they run without a window.
   /// </summary>
   internal static class EmailNotificationChecks
   {
      internal static bool ValidUserName(bool authenticate, string userName)
      {
         if (!authenticate)
         {
            return true;
         }
         return !string.IsNullOrEmpty(userName);
      }

      internal static bool ValidPassword(bool authenticate, string password)
      {
         if ( !authenticate )
         {
            return true;
         }
         // A password containing any whitespace fails, even between other characters.
         return !string.IsNullOrEmpty(password) && !password.Any(char.IsWhiteSpace);
      }

      internal static bool ValidPasswordLength(bool authenticate, string password)
      {
         if ( !authenticate )
         {
            return true;
         }
         return password.Length<= 256;
      }

      internal static bool ValidPort(ConfigNotification configNotification, string portText)
      {
         // Accepts only 2 to 64534 inclusive; an empty text box fails even when the stored number
         // is in range.
         return configNotification.PortNumber > 1 && configNotification.PortNumber < 65535  && !string.IsNullOrEmpty(portText);
      }

      internal static bool ValidTimeout(ConfigNotification configNotification, string timeoutText)
      {
         return configNotification.Timeout > 0 && !string.IsNullOrEmpty(timeoutText);
      }

      internal static bool ValidHost(ConfigNotification configNotification)
      {
         return !string.IsNullOrEmpty(configNotification.HostName);
      }

      /// <summary>
      /// The port after the security mode changes from previousValue to newValue.
      /// </summary>
      internal static int PortForProtocol(object previousValue, object newValue, int portNumber)
      {
         // Only a port still at the previous mode's default is replaced, so a chosen port stays.
         // For example, Explicit with 465 switched to Implicit gives 587, but Explicit with 2525
         // keeps 2525.
         if ( (previousValue.Equals(SslMode.Auto) || previousValue.Equals(SslMode.None)) && portNumber == 25 ||
              (previousValue.Equals(SslMode.Explicit)) && portNumber == 465 ||
              (previousValue.Equals(SslMode.Implicit)) && portNumber == 587 )
         {
            // A newValue that is not an SslMode keeps the current port.
            if ( newValue is SslMode radioButtonGroupProps )
               switch ( radioButtonGroupProps )
               {
                  case SslMode.Auto: case SslMode.None:
                     return 25;

                  case SslMode.Explicit:
                     return 465;

                  case SslMode.Implicit:
                     return 587;
               }
         }
         return portNumber;
      }
   }
}
