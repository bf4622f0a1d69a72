namespace Jallavik.Cms.Messaging
{
    using System;

    using Microsoft.Practices.EnterpriseLibrary.Validation;
    using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

    using Jallavik.Cms.Common;

    /// <summary>
    /// Data class encapsulating a property bag of Email Message Notification message properties.
    /// </summary>
    [Serializable]
    public class CmsMessageData : CmsLocalizedData<CmsMessageData>
    {
        /// <summary>
        /// Initializes a new instance of the CmsMessageData class.
        /// </summary>
        public CmsMessageData()
        {
            // MessageType is never null on a new instance, so MessageType.Id can be assigned
            // straight away.
            this.MessageType = new CmsMessageTypeData();
        }

        /// <summary>
        /// Initializes a new instance of the CmsMessageData class.
        /// </summary>
        /// <param name="title">The message's title.</param>
        /// <param name="subject">The message's subject.</param>
        /// <param name="htmlBody">The message's HTML body.</param>
        /// <param name="textBody">The message's text body.</param>
        /// <param name="languageId">The message's language id.</param>
        /// <param name="messageTypeId">The message's type id.</param>
        /// <param name="isDefault">True if this is the default message.</param>
        public CmsMessageData(string title, string subject, string htmlBody, string textBody, int languageId, long messageTypeId, bool isDefault)
        {
            this.Title = title;
            this.Subject = subject;
            this.HtmlBody = htmlBody;
            this.TextBody = textBody;
            this.LanguageId = languageId;
            // The new type object carries only the id. Its Scope and Name stay unset.
            this.MessageType = new CmsMessageTypeData();
            this.MessageType.Id = messageTypeId;
            this.IsDefaultMessage = isDefault;
        }

        /// <summary>
        /// Gets or sets the message title.
        /// </summary>
        [StringLengthValidator(0, 100, MessageTemplate = "Title is required and has a max length of 100.")]
        public string Title { get; set; }

        /// <summary>        
        /// Gets or sets the email subject.
        /// </summary>
        [StringLengthValidator(0, 100, MessageTemplate = "Subject is required and has a max length of 100.")]
        public string Subject { get; set; }

        /// <summary>
        /// Gets or sets the HTML text body of the email message.
        /// </summary>
        public string HtmlBody { get; set; }

        /// <summary>
        /// Gets or sets the plan text body of the email message. This field is recommended 
        /// but may be null or empty.
        /// </summary>
        public string TextBody { get; set; }

        /// <summary>
        /// Gets or sets the type of message. e.g. Comments.
        /// </summary>
        public CmsMessageTypeData MessageType { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this message is the default message.
        /// </summary>
        public bool IsDefaultMessage { get; set; }

        /// <summary>
        /// Gets or sets site id in which email message is defined.
        /// </summary>
        public long SiteId { get; set; }

        /// <summary>
        /// Validates the input
        /// </summary>
        /// <returns>The results of the validation.</returns>
        public override ValidationResults Validate()
        {
            // The results from the base validation are kept and then extended with the body check
            // below.
            ValidationResults results = base.Validate();

            // Validation has a side effect: null bodies are replaced with empty strings. After
            // this call neither body is null.
            if (this.TextBody == null)
            {
                this.TextBody = string.Empty;
            }

            if (this.HtmlBody == null)
            {
                this.HtmlBody = string.Empty;
            }

            // One non-empty body is enough, and a body of only whitespace counts as provided. The
            // failure uses the key "Body", which is not a property name.
            if (string.IsNullOrEmpty(this.HtmlBody) && string.IsNullOrEmpty(this.TextBody))
            {
                results.AddResult(new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult("Either HtmlBody or TextBody must be provided.", this, "Body", "Body", null));
            }

            return results;
        }
    }
}
