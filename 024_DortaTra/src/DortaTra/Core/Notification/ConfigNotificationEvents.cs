/*
 * Caches one PropertyChangedEventArgs per ConfigNotification property, including the derived
 * Authentication and Protocol names, so the setters there raise change events without allocating
 * new args each time. Each name comes from nameof, so renaming a property updates the string at
 * compile time, and a property added to ConfigNotification needs a matching field here before its
 * setter can raise an event. The instances are shared by every ConfigNotification object;
 * PropertyChangedEventArgs exposes only a read-only PropertyName, so one listener cannot alter
 * what another receives.
 */
namespace DortaTra.Core.Notification
{
    using System.ComponentModel;
    using System.Runtime.InteropServices;

    [StructLayout(LayoutKind.Auto, CharSet = CharSet.Auto)]
    internal static class ConfigNotificationEvents
    {
        internal static readonly PropertyChangedEventArgs AccountSid =
            new PropertyChangedEventArgs(nameof(ConfigNotification.AccountSid));

        internal static readonly PropertyChangedEventArgs AdvancedMode =
            new PropertyChangedEventArgs(nameof(ConfigNotification.AdvancedMode));

        internal static readonly PropertyChangedEventArgs AssignedNumber =
            new PropertyChangedEventArgs(nameof(ConfigNotification.AssignedNumber));
        
        /// <summary>
        /// Raised by the AuthenticationType setter, since Authentication itself has no setter.
        /// </summary>
        internal static readonly PropertyChangedEventArgs Authentication =
            new PropertyChangedEventArgs(nameof(ConfigNotification.Authentication));

        internal static readonly PropertyChangedEventArgs AuthenticationRequired =
            new PropertyChangedEventArgs(nameof(ConfigNotification.AuthenticationRequired));

        internal static readonly PropertyChangedEventArgs AuthenticationType =
            new PropertyChangedEventArgs(nameof(ConfigNotification.AuthenticationType));

        internal static readonly PropertyChangedEventArgs AuthToken =
            new PropertyChangedEventArgs(nameof(ConfigNotification.AuthToken));

        internal static readonly PropertyChangedEventArgs EmailAddress =
            new PropertyChangedEventArgs(nameof(ConfigNotification.EmailAddress));

        internal static readonly PropertyChangedEventArgs EmailNotificationEnabled =
            new PropertyChangedEventArgs(nameof(ConfigNotification.EmailNotificationEnabled));

        internal static readonly PropertyChangedEventArgs EmailPassword =
            new PropertyChangedEventArgs(nameof(ConfigNotification.EmailPassword));

        internal static readonly PropertyChangedEventArgs HostName =
            new PropertyChangedEventArgs(nameof(ConfigNotification.HostName));

        internal static readonly PropertyChangedEventArgs PortNumber =
            new PropertyChangedEventArgs(nameof(ConfigNotification.PortNumber));

        /// <summary>
        /// Raised only from the SslMode setter, since Protocol is derived from it.
        /// </summary>
        internal static readonly PropertyChangedEventArgs Protocol =
            new PropertyChangedEventArgs(nameof(ConfigNotification.Protocol));

        internal static readonly PropertyChangedEventArgs SmsNotificationEnabled =
            new PropertyChangedEventArgs(nameof(ConfigNotification.SmsNotificationEnabled));
        
        internal static readonly PropertyChangedEventArgs SslMode =
            new PropertyChangedEventArgs(nameof(ConfigNotification.SslMode));

        internal static readonly PropertyChangedEventArgs Timeout =
            new PropertyChangedEventArgs(nameof(ConfigNotification.Timeout));

        internal static readonly PropertyChangedEventArgs User =
            new PropertyChangedEventArgs(nameof(ConfigNotification.User));
    }
}
