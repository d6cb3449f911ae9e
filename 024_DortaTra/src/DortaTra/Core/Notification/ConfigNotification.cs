/*
 * Holds the settings for email and SMS notifications as observable properties, so any subscribed
 * listener is told of each change. Every setter stores its value only when it differs from the
 * current one, then raises PropertyChanged with a cached event-args object from
 * ConfigNotificationEvents. Two read-only strings, Authentication and Protocol, are derived from
 * the AuthenticationType and SslMode enums, and the setters of those enums also announce the
 * derived name. SetAuthenticationType and SetEncryptionProtocol turn text into those enums, with a
 * fallback value when the text does not parse.
 */
namespace DortaTra.Core.Notification
{
    using System;
    using System.ComponentModel;

    using AegisImplicitMail;

    public class ConfigNotification : INotifyPropertyChanged
    {
        private string accountSid = string.Empty;

        private bool advancedMode;

        private string assignedNumber = string.Empty;

        private bool authenticationRequired;

        private AuthenticationType authenticationType;

        private string authToken = string.Empty;

        private string emailAddress = string.Empty;

        private bool emailNotificationEnabled;

        private string emailPassword = string.Empty;

        private string hostName = string.Empty;

        private int portNumber = 25;

        private bool smsNotificationEnabled;

        private SslMode sslMode = SslMode.Auto;

        private int timeout = 1500;

        private string user = string.Empty;

        /// <summary>
        /// The attribute targets the event's compiler-generated delegate field, so if the object is
        /// serialized its subscribers are not carried along with the settings.
        /// </summary>
        [field: NonSerialized]
        public event PropertyChangedEventHandler PropertyChanged;

        public string AccountSid
        {
            get => this.accountSid;
            set

            {
                // Ordinal comparison is case-sensitive, so "Sid" replacing "sid" counts as a
                // change and raises the event; a null value differs from the empty default and is
                // stored as null.
                if (string.Equals(this.accountSid, value, StringComparison.Ordinal))
                {
                    return;
                }

                this.accountSid = value;

                this.OnPropertyChanged(ConfigNotificationEvents.AccountSid);
            }
        }

        public bool AdvancedMode
        {
            get => this.advancedMode;
            set

            {
                // Equal values return early, so reassigning the same flag raises no
                // PropertyChanged; every setter below keeps the same guard.
                if (this.advancedMode == value)
                {
                    return;
                }

                this.advancedMode = value;

                this.OnPropertyChanged(ConfigNotificationEvents.AdvancedMode);
            }
        }

        public string AssignedNumber
        {
            get => this.assignedNumber;
            set

            {
                if (string.Equals(this.assignedNumber, value, StringComparison.Ordinal))
                {
                    return;
                }

                this.assignedNumber = value;

                this.OnPropertyChanged(ConfigNotificationEvents.AssignedNumber);
            }
        }

        /// <summary>
        /// Read-only name of the current AuthenticationType; Enum.GetName returns null when the
        /// value is not a named member, such as a number parsed by SetAuthenticationType with no
        /// matching member.
        /// </summary>
        public string Authentication =>
            Enum.GetName(typeof(AuthenticationType), this.AuthenticationType);

        public bool AuthenticationRequired
        {
            get => this.authenticationRequired;
            set

            {
                if (this.authenticationRequired == value)
                {
                    return;
                }

                this.authenticationRequired = value;

                this.OnPropertyChanged(ConfigNotificationEvents.AuthenticationRequired);
            }
        }

        public AuthenticationType AuthenticationType
        {
            get => this.authenticationType;
            set

            {
                if (this.authenticationType == value)
                {
                    return;
                }

                this.authenticationType = value;

                // Authentication has no setter of its own, so it is announced here as well;
                // otherwise listeners would keep showing the old text.
                this.OnPropertyChanged(ConfigNotificationEvents.Authentication);
                this.OnPropertyChanged(ConfigNotificationEvents.AuthenticationType);
            }
        }

        public string AuthToken
        {
            get => this.authToken;
            set

            {
                if (string.Equals(this.authToken, value, StringComparison.Ordinal))
                {
                    return;
                }

                this.authToken = value;

                this.OnPropertyChanged(ConfigNotificationEvents.AuthToken);
            }
        }

        public string EmailAddress
        {
            get => this.emailAddress;
            set

            {
                if (string.Equals(this.emailAddress, value, StringComparison.Ordinal))
                {
                    return;
                }

                this.emailAddress = value;

                this.OnPropertyChanged(ConfigNotificationEvents.EmailAddress);
            }
        }

        public bool EmailNotificationEnabled
        {
            get => this.emailNotificationEnabled;
            set

            {
                if (this.emailNotificationEnabled == value)
                {
                    return;
                }

                this.emailNotificationEnabled = value;

                this.OnPropertyChanged(ConfigNotificationEvents.EmailNotificationEnabled);
            }
        }

        public string EmailPassword
        {
            get => this.emailPassword;
            set

            {
                if (string.Equals(this.emailPassword, value, StringComparison.Ordinal))
                {
                    return;
                }

                this.emailPassword = value;

                this.OnPropertyChanged(ConfigNotificationEvents.EmailPassword);
            }
        }

        public string HostName
        {
            get => this.hostName;
            set

            {
                if (string.Equals(this.hostName, value, StringComparison.Ordinal))
                {
                    return;
                }

                this.hostName = value;

                this.OnPropertyChanged(ConfigNotificationEvents.HostName);
            }
        }

        public int PortNumber
        {
            get => this.portNumber;
            set

            {
                if (this.portNumber == value)
                {
                    return;
                }

                this.portNumber = value;

                this.OnPropertyChanged(ConfigNotificationEvents.PortNumber);
            }
        }

        /// <summary>
        /// Same pattern as Authentication: the name of the current SslMode, null for an unnamed
        /// value, and refreshed only through the SslMode setter.
        /// </summary>
        public string Protocol =>
            Enum.GetName(typeof(SslMode), this.SslMode);

        public bool SmsNotificationEnabled
        {
            get => this.smsNotificationEnabled;
            set

            {
                if (this.smsNotificationEnabled == value)
                {
                    return;
                }

                this.smsNotificationEnabled = value;

                this.OnPropertyChanged(ConfigNotificationEvents.SmsNotificationEnabled);
            }
        }

        public SslMode SslMode
        {
            get => this.sslMode;
            set

            {
                if (this.sslMode == value)
                {
                    return;
                }

                this.sslMode = value;

                // Protocol depends on SslMode, so both names are announced.
                this.OnPropertyChanged(ConfigNotificationEvents.Protocol);
                this.OnPropertyChanged(ConfigNotificationEvents.SslMode);
            }
        }

        public int Timeout
        {
            get => this.timeout;
            set

            {
                if (this.timeout == value)
                {
                    return;
                }

                this.timeout = value;

                this.OnPropertyChanged(ConfigNotificationEvents.Timeout);
            }
        }

        public string User
        {
            get => this.user;
            set

            {
                if (string.Equals(this.user, value, StringComparison.Ordinal))
                {
                    return;
                }

                this.user = value;

                this.OnPropertyChanged(ConfigNotificationEvents.User);
            }
        }

        /// <summary>
        /// Parses the name into AuthenticationType and assigns it through the property, so a real
        /// change raises both Authentication and AuthenticationType. Text that fails to parse,
        /// including null or empty, becomes AuthenticationType.Invalid rather than leaving the old
        /// value. Enum.TryParse here is case-sensitive and also accepts numeric strings, so "1"
        /// maps to the member with value 1, and a number with no member is stored as is.
        /// </summary>
        public void SetAuthenticationType(string authentication)
        {
            AuthenticationType authenticationType;

            if (!Enum.TryParse(authentication, out authenticationType))
            {
                authenticationType = AuthenticationType.Invalid;
            }

            this.AuthenticationType = authenticationType;
        }

        /// <summary>
        /// Works like SetAuthenticationType, but text that does not parse falls back to
        /// SslMode.Auto, the value the field starts with; the result goes through the SslMode
        /// setter, so a change raises both Protocol and SslMode.
        /// </summary>
        public void SetEncryptionProtocol(string protocol)
        {
            SslMode sslMode;

            if (!Enum.TryParse(protocol, out sslMode))
            {
                sslMode = SslMode.Auto;
            }

            this.SslMode = sslMode;
        }

        /// <summary>
        /// The setters pass the cached instances from ConfigNotificationEvents here, so no new args
        /// object is allocated per change.
        /// </summary>
        protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            // Copying the delegate to a local means a handler removed on another thread between
            // the null check and the call cannot cause a NullReferenceException.
            var handler = this.PropertyChanged;

            handler?.Invoke(this, eventArgs);
        }
    }
}
