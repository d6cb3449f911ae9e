// Stand-in for the message and address classes of the absent AegisImplicitMail library
// (AbstractMailMessage, MimeMailMessage, MimeMailAddress), written from their callers in 006.
using System.Collections.Generic;
using System.Net.Mail;

namespace AegisImplicitMail
{
    /// <summary>
    /// An e-mail address. Built on System.Net.Mail.MailAddress, so an invalid address throws
    /// FormatException in the constructor.
    /// </summary>
    public class MimeMailAddress : MailAddress
    {
        public MimeMailAddress(string address)
            : base(address)
        {
        }
    }

    /// <summary>
    /// The parts of a message that MimeMailer sends.
    /// </summary>
    public abstract class AbstractMailMessage
    {
        private readonly List<MimeMailAddress> to = new List<MimeMailAddress>();

        public MimeMailAddress From { get; set; }

        public MimeMailAddress Sender { get; set; }

        public List<MimeMailAddress> To => this.to;

        public string Subject { get; set; }

        public string Body { get; set; }

        public bool IsBodyHtml { get; set; }
    }

    public class MimeMailMessage : AbstractMailMessage
    {
    }
}
