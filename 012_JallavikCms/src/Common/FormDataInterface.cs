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
        MailCC, MailSubject, AutoFill,
        /// <summary>
        /// The names the form DAL uses: the first ones name the members above, the others are columns of the form view.
        /// </summary>
        FormId = Id,
        LanguageId = LangId,
        Autofill = AutoFill,
        LiveOnly = SubmissionsLimited,
        NumberOfSubmissions = AllowedNumberOfSubmissions,
        ContentTeaser = AutoFill + 1,
        StoreDataTo
    }

    /// <summary>
    /// Sort and filter fields for form submissions.
    /// </summary>
    public enum FormSubmittedProperty
    {
        FormDataId, FormId, UserId, DateSubmitted,
        /// <summary>
        /// The names the form DAL uses.
        /// </summary>
        Id = FormDataId,
        LanguageId = DateSubmitted + 1
    }
}
