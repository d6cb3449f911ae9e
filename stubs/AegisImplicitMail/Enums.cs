// Stand-in for the SslMode and AuthenticationType enums of the absent AegisImplicitMail library,
// written from their callers (024 ConfigNotification, 006 EmailClient, 003 e-mail setup window).
// Settings store them by name, so only the names matter to stored data.
namespace AegisImplicitMail
{
    /// <summary>
    /// How the connection is secured. The callers pair Explicit with port 465 (TLS from the first
    /// byte) and Implicit with port 587 (STARTTLS); SslTls and StartTlsWhenAvailable are the two
    /// modes AutoDetect falls back to.
    /// </summary>
    public enum SslMode
    {
        /// <summary>Plain text, no TLS.</summary>
        None,
        /// <summary>TLS from the first byte on port 465, otherwise STARTTLS when the server offers it.</summary>
        Auto,
        /// <summary>TLS from the first byte.</summary>
        Explicit,
        /// <summary>STARTTLS, required.</summary>
        Implicit,
        /// <summary>As Auto.</summary>
        AutoDetect,
        /// <summary>TLS from the first byte.</summary>
        SslTls,
        /// <summary>STARTTLS when the server offers it, otherwise plain text.</summary>
        StartTlsWhenAvailable
    }

    /// <summary>
    /// SMTP AUTH mechanism. Invalid (-1) marks no choice made; the connection test then takes the
    /// mechanism the server offers.
    /// </summary>
    public enum AuthenticationType
    {
        Invalid = -1,
        None = 0,
        Login = 1,
        Plain = 2
    }
}
