using Jallavik.Cms.Organization;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.Xml.Serialization;

namespace Jallavik.Cms.UrlAliasing
{
    /// <summary>
    /// A contract that defines what methods and properties are available for UrlAliasManager
    /// </summary>
    [ServiceContract]
    [ServiceKnownType(typeof(UrlAliasRegExData))]
    [ServiceKnownType(typeof(RegExAliasCriteria))]
    [ServiceKnownType(typeof(List<long>))]
    public interface IRegExAliasManager : ICmsObject
    {
        /// <summary>
        /// This method adds one or more new RegExAliases with the information provided in data.
        /// </summary>
        /// <param name="data">RegExAlias data</param>
        /// <returns>UrlAliasRegExData</returns>
        [OperationContractAttribute(Action = "Add")]
        UrlAliasRegExData Add(UrlAliasRegExData data);

        /// <summary>
        /// This method updates one or more RegExData with the information provided in data.
        /// </summary>
        /// <param name="data">RegEx data</param>
        /// <returns>UrlAliasRegExData</returns>
        [OperationContractAttribute(Action = "Update")]
        UrlAliasRegExData Update(UrlAliasRegExData data);

        /// <summary>
        /// This method removes a RegEx alias item
        /// </summary>
        /// <param name="regExId">RegEx Id</param>
        [OperationContractAttribute(Action = "Delete")]
        void Delete(long regExId);

        /// <summary>
        /// This method returns a RegEx Alias item.
        /// </summary>
        /// <param name="regExId">RegEx Alias Id.</param>
        /// <returns>UrlAliasRegExData</returns>
        [OperationContractAttribute(Action = "GetItem")]
        UrlAliasRegExData GetItem(long regExId);

        /// <summary>
        /// This method retrieves list of UrlAliasRegExData items based on the meta criteria provided.
        /// </summary>
        /// <param name="criteria">Includes the criteria to return simillar type of objects</param>
        /// <returns>List of UrlAliasRegExData</returns>
        [OperationContractAttribute(Action = "GetList")]
        List<UrlAliasRegExData> GetList(RegExAliasCriteria criteria);

        /// <summary>
        /// This method retrieves list of UrlAliasRegExData items based on the meta criteria provided.
        /// </summary>
        /// <param name="criteria">Includes the criteria to return simillar type of objects</param>
        /// <returns>List of UrlAliasRegExData</returns>
        [OperationContractAttribute(Action = "GetListInternal", Name = "GetListInternal")]
        List<UrlAliasRegExData> GetListRef(ref RegExAliasCriteria criteria);

        /// <summary>
        /// This method retrieves alias for a regular expression for requested expression.
        /// </summary>
        /// <param name="urlAlias">Hold the Url Alias</param>
        /// <param name="host">Hold the Host name accorfing to host settigns.</param>
        [OperationContractAttribute(Action = "GetTarget")]
        string GetTarget(string urlAlias, string host);

        /// <summary>
        /// Operation whose action is "ClearCache". It takes no arguments and returns nothing, so a
        /// caller gets no result showing what was cleared.
        /// </summary>
        [OperationContractAttribute(Action = "ClearCache")]
        void ClearCache();
    }

    /// <summary>
    /// Enumeration of properties of the Url item
    /// </summary>
    public enum RegExAliasProperty
    {
        /// <summary>
        /// Identifier property of the Url alias item
        /// </summary>
        Id,

        /// <summary>
        /// SiteId property of Url alias item
        /// </summary>
        SiteId,

        /// <summary>
        /// SortOrder property of Url alias item
        /// </summary>
        SortOrder,

        /// <summary>
        /// ExpressionName property of Url alias item
        /// </summary>
        ExpressionName,

        /// <summary>
        /// Expression property of Url alias item
        /// </summary>
        Expression,

        /// <summary>
        /// ExpressionMap property of the Url alias item
        /// </summary>
        ExpressionMap,

        /// <summary>
        /// TransformedUrl property of the Url item
        /// </summary>
        TransformedUrl,

        /// <summary>
        /// IsEnabled property of the Url item
        /// </summary>
        IsEnabled,

        // Other names callers use for the same properties.
        ExpressionId = Id,
        ExpressionText = Expression,
        ExpressionTransformedUrl = TransformedUrl,
        IsExpressionEnabled = IsEnabled,
        ExpressionPriority = SortOrder
    }

    /// <summary>
    /// Names the columns of a manual URL alias record, for use in criteria filters and ordering.
    /// The WCF contract above does not register this enum as a known type.
    /// </summary>
    public enum ManualAliasProperty
    {
        /// <summary>
        /// Identifier of the manual alias record.
        /// </summary>
        AliasId,
        /// <summary>
        /// Language of the content the alias points to.
        /// </summary>
        ContentLanguage,
        SiteId,
        HostName,
        /// <summary>
        /// Friendly name that the alias exposes.
        /// </summary>
        AliasName,
        ContentTitle,
        /// <summary>
        /// Address the alias resolves to.
        /// </summary>
        Target,
        LibraryId,
        ContentId,
        /// <summary>
        /// Holds how the QueryString value below is to be combined with the target.
        /// </summary>
        QueryStringAction,
        QueryString,
        /// <summary>
        /// Extension added to the alias name, kept as its own column.
        /// </summary>
        FileExtension,
        /// <summary>
        /// Marks the default alias among several for the same content.
        /// </summary>
        IsDefault,
        AliasPageName,
        /// <summary>
        /// Form of the alias that is shown to users, which may differ from AliasName.
        /// </summary>
        DisplayAlias
    }
}
