using Jallavik.Cms.Common;

namespace Jallavik.Cms.Common
{
    /// <summary>
    /// Sort and filter fields for forms.
    /// </summary>
    public enum FormProperty
    {
        Id, LangId, SubmissionsLimited, AllowedNumberOfSubmissions,
        DateCreated, Title, FolderId, ContentStatus, MailTo, MailFrom,
        MailCC, MailSubject, AutoFill
    }

    /// <summary>
    /// Sort and filter fields for form submissions.
    /// </summary>
    public enum FormSubmittedProperty
    {
        FormDataId, FormId, UserId, DateSubmitted,
    }
}
