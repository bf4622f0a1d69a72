namespace Jallavik.Sync.Communication.ESync
{
    using System;
    using System.Configuration;
    using System.Net.Mail;
    using Jallavik.FileSync.Common;

    /// <summary>
    /// Mails the addresses of the ESync notification settings (the EsyncNotificationEmailAddresses
    /// setting, semicolon separated) through the SMTP server the configuration names
    /// (system.net/mailSettings).
    /// </summary>
    internal static class EmailNotificationSender
    {
        internal const string EmailAddressesSetting = "EsyncNotificationEmailAddresses";

        /// <summary>The settings the notifications follow, from the service's configuration.</summary>
        internal static EmailNotificationSetting GetSetting()
        {
            return new EmailNotificationSetting { EmailAddresses = ConfigurationManager.AppSettings[EmailAddressesSetting] };
        }

        /// <summary>
        /// Tells the notification addresses that the profile's sync is still running; returns when
        /// the mail went out, or DateTime.MinValue when none went out (no address, or the mail
        /// failed), so that the caller tries again on its next round.
        /// </summary>
        internal static DateTime SendSyncLongRunningEmail(SyncProfileActions profileActions)
        {
            EmailNotificationSetting setting = GetSetting();
            if (string.IsNullOrEmpty(setting.EmailAddresses))
            {
                return DateTime.MinValue;
            }

            try
            {
                using (MailMessage message = new MailMessage())
                {
                    foreach (string address in setting.EmailAddresses.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                    {
                        message.To.Add(address.Trim());
                    }

                    message.Subject = string.Format("ESync of profile {0} is running long", profileActions.ProfileId);
                    message.Body = string.Format("The ESync of profile {0} from {1} to {2} started at {3:u} (UTC) and is still running.",
                        profileActions.ProfileId, profileActions.SitePath, profileActions.RemoteServerName, profileActions.SyncStartTime);
                    new SmtpClient().Send(message);
                }

                return DateTime.UtcNow;
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine("Could not send the long-running ESync notification.", ex);
                return DateTime.MinValue;
            }
        }
    }
}
