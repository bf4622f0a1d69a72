namespace Jallavik.Cms.Common
{
    using System;
    using System.Net.Mail;
    using System.Text.RegularExpressions;

    /// <summary>
    /// Sends one email: set the addresses, subject and body, then call <see cref="SendMail"/>. The
    /// mail server is the one the application's configuration (system.net/mailSettings) names.
    /// </summary>
    public class EkMailService
    {
        private static readonly Regex HtmlTag = new Regex(@"<\s*[a-zA-Z][^>]*>", RegexOptions.Compiled);

        /// <summary>A mail for the request <paramref name="requestInformation"/> (the server comes from the configuration).</summary>
        public EkMailService(EkRequestInformation requestInformation)
        {
        }

        /// <summary>The recipients; several are separated by commas or semicolons.</summary>
        public string MailTo { get; set; }

        /// <summary>The sender; empty for the configuration's sender.</summary>
        public string MailFrom { get; set; }

        /// <summary>The copy and blind-copy recipients; several are separated by commas or semicolons.</summary>
        public string MailCC { get; set; }

        public string MailBCC { get; set; }

        public string MailSubject { get; set; }

        /// <summary>The body; a body with HTML tags is sent as HTML.</summary>
        public string MailBodyText { get; set; }

        /// <summary>Sends the message.</summary>
        public void SendMail()
        {
            using (MailMessage message = new MailMessage())
            {
                if (!string.IsNullOrEmpty(this.MailFrom))
                {
                    message.From = new MailAddress(this.MailFrom);
                }
                AddAddresses(message.To, this.MailTo);
                AddAddresses(message.CC, this.MailCC);
                AddAddresses(message.Bcc, this.MailBCC);
                if (message.To.Count == 0)
                {
                    throw new InvalidOperationException("The mail has no recipient.");
                }
                message.Subject = this.MailSubject ?? string.Empty;
                message.Body = this.MailBodyText ?? string.Empty;
                message.IsBodyHtml = HtmlTag.IsMatch(message.Body);
                using (SmtpClient client = new SmtpClient())
                {
                    client.Send(message);
                }
            }
        }

        private static void AddAddresses(MailAddressCollection addresses, string list)
        {
            foreach (string address in (list ?? string.Empty).Split(new[] { ',', ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                if (address.Trim().Length > 0)
                {
                    addresses.Add(address.Trim());
                }
            }
        }
    }
}
