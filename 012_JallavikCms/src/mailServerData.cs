namespace Jallavik.Cms
{
    using System;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Workarea.Framework.Attributes;

    /// <summary>
    /// MailServer Data class
    /// </summary>
    [Serializable]
    [WorkareaLocalization("mailserver")]
    [WorkareaQuery(typeof(MailServerProperty))]
    public class MailServerData : ICmsDataObject
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public MailServerData()
        {
            // The default ports are 110 for POP3 and 25 for SMTP. The type defaults to outbound
            // SMTP, so the SSL flags stay false unless set.
            POPPort = 110;
            SMTPPort = 25;
            Type = MailServerType.OutboundSMTP;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public MailServerData(string name)
        {
            // Repeats the defaults of the parameterless constructor, so both must be changed
            // together.
            POPPort = 110;
            SMTPPort = 25;
            Type = MailServerType.OutboundSMTP;
            // Name is the only value this overload sets beyond the defaults.
            Name = name;
        }

        /// <summary> MailServer identifier </summary>
        [Workarea("generic id", true, false, false, true)]
        public long Id { get; set; }

        /// <summary> MailServer Name </summary>
        [Workarea("lbl name")]
        public string Name { get; set; }

        /// <summary> The POP server </summary>
        [Workarea("lbl mailserver pop server", false, true, true, true)]
        public string POPServer { get; set; }

        /// <summary>  The username for the POP server </summary>
        [Workarea("lbl mailserver pop username", false, true, true, true)]
        public string POPUsername { get; set; }

        /// <summary> The password for the POP server </summary>
        [Workarea("lbl mailserver pop password", false, true, true, true, true)]
        public string POPPassword { get; set; }

        /// <summary> The port on the POP Server </summary>
        [Workarea("lbl mailserver pop port", false, true, true, true)]
        public int POPPort { get; set; }

        /// <summary> whether or not the POP server requires SSL connections </summary>
        [Workarea("lbl mailserver pop ssl", false, true, true, true)]
        public bool POPSSL { get; set; }

        /// <summary> The SMTP server </summary>
        [Workarea("lbl mailserver smtp server", false, true, true, true)]
        public string SMTPServer { get; set; }

        /// <summary>  The username for the SMTP server </summary>
        [Workarea("lbl mailserver smtp username", false, true, true, true)]
        public string SMTPUsername { get; set; }

        /// <summary> The password for the SMTP server </summary>
        [Workarea("lbl mailserver smtp password", false, true, true, true, true)]
        public string SMTPPassword { get; set; }

        /// <summary> The port on the SMTP Server </summary>
        [Workarea("lbl mailserver smtp port", false, true, true, true)]
        public int SMTPPort { get; set; }

        /// <summary> whether or not the SMTP server requires SSL connections </summary>
        [Workarea("lbl mailserver smtp ssl", false, true, true, true)]
        public bool SMTPSSL { get; set; }

        /// <summary> 
        /// What type of mailserver this is 
        /// </summary>
        [Workarea("lbl mailserver type", true, true, true, false)]
        public MailServerType Type { get; set; }
    }
}
