namespace Jallavik.Cms.Messaging
{
    using System;

    using Microsoft.Practices.EnterpriseLibrary.Validation;
    using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

    /// <summary>
    /// Data class encapsulating a property bag for message type properties.
    /// </summary>
    [Serializable]
    public class CmsMessageTypeData : CmsData<CmsMessageTypeData>
    {
        /// <summary>
        /// Gets or sets the message type's id.
        /// </summary>
        public override long Id { get; set; }

        /// <summary>
        /// Gets or sets the message scope.
        /// </summary>
        [StringLengthValidator(0, 50, MessageTemplate = "Scope is required and has a max length of 50.")]
        public string Scope { get; set; }

        /// <summary>
        /// Gets or sets the message type name.
        /// </summary>
        [StringLengthValidator(0, 100, MessageTemplate = "Title is required and has a max length of 100.")]
        public string Name { get; set; }

        /// <summary>
        /// Validates this object.
        /// </summary>
        /// <returns>The results of validation.</returns>
        public override ValidationResults Validate()
        {
            // This adds nothing to the base validation. Id is not checked here, so a zero or
            // negative Id passes. Scope is limited to 50 characters and Name to 100, only by their
            // attributes.
            return base.Validate();
        }
    }
}
