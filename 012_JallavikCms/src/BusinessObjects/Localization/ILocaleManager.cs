/*
 * A WCF service contract for locales: it adds, updates, deletes and reads LocaleData, lists
 * locales by Criteria<LocaleProperty>, and answers queries on enabled, used and fallback locales
 * and on a content item's language. The ServiceKnownType attributes let the serializer carry the
 * listed types, among them a Visual Basic Collection, inside messages.
 */
namespace Jallavik.Cms.BusinessObjects.Localization
{
    using System.Collections.Generic;
    using System.Globalization;
    using System.ServiceModel;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Localization;

    /// <summary>
    /// Defines a set of methods for managing locales.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(LocaleData))]
    [ServiceKnownType(typeof(LocaleProperty))]
    [ServiceKnownType(typeof(LocaleCriteria))]
    [ServiceKnownType(typeof(Microsoft.VisualBasic.Collection))]
    public interface ILocaleManager : ICmsObject
    {
        [OperationContract(Action = "Add")]
        LocaleData Add(LocaleData data);
        [OperationContract(Action = "Update")]
        LocaleData Update(LocaleData data);
        [OperationContract(Action = "Delete")]
        void Delete(int id);
        [OperationContract(Action = "GetItem")]
        LocaleData GetItem(int id);
        [OperationContract(Action = "GetList")]
        List<LocaleData> GetList(Criteria<LocaleProperty> criteria);
        /// <summary>
        /// Published as GetListInternal. The criteria are passed by ref, so whatever the service
        /// writes into them comes back to the caller.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<LocaleData> GetListRef(ref Criteria<LocaleProperty> criteria);
        [OperationContract(Action = "FindLocale")]
        LocaleData FindLocale(List<LocaleData> list, int id);
        [OperationContract(Action = "GetEnabledLocale")]
        LocaleData GetEnabledLocale(int id);
        [OperationContract(Action = "GetEnabledLocales")]
        List<LocaleData> GetEnabledLocales();
        /// <summary>
        /// The Name GetEnabledLocales2 keeps this overload apart from the parameterless one, since
        /// a WCF contract needs a distinct name for each operation.
        /// </summary>
        [OperationContract(Name = "GetEnabledLocales2")]
        List<LocaleData> GetEnabledLocales(List<int> ids);
        [OperationContract(Name = "GetCultureByJallavik")]
        CultureInfo GetCultureByJallavik(int culture);
        [OperationContract(Action = "IsLocaleUsed")]
        bool IsLocaleUsed(int id);
        [OperationContract(Action = "IsFallbackLocale")]
        bool IsFallbackLocale(int id);
        [OperationContract(Action = "GetContentLanguage")]
        int GetContentLanguage(long contentId, int preferredLanguageId);
    }
}
