/*
 * Declares the WCF service contract for templates: add, update, delete and fetch a TemplateData by
 * id, and list templates matching a TemplateCriteria.
 */
#region

using System.Collections.Generic;
using System.ServiceModel;
using Microsoft.VisualBasic;
using Jallavik.Cms.Common;

#endregion // Usings

namespace Jallavik.Cms.Common
{
    #region Using Directives

    using Jallavik.Cms;

    #endregion Using Directives

    #region ITemplateManager

    /// <summary>
    /// ServiceKnownType lets the serializer accept these types wherever this contract's messages
    /// carry them.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(TemplateData))]
    [ServiceKnownType(typeof(TemplateCriteria))]
    [ServiceKnownType(typeof(TemplateDataProperty))]
    [ServiceKnownType(typeof(EkEnumeration.TemplateType))]
    [ServiceKnownType(typeof(EkEnumeration.TemplateSubType))]
    [ServiceKnownType(typeof(Collection))]

    public interface ITemplateManager : ICmsObject
    {
        [OperationContract(Action = "Add")]
        TemplateData Add(
            TemplateData templateData
            );

        [OperationContract(Action = "Update")]
        TemplateData Update(
            TemplateData templateData
            );

        [OperationContract(Action = "Delete")]
        void Delete(
            long templateDataId
            );

        [OperationContract(Action = "GetItem")]
        TemplateData GetItem(
            long templateDataId
            );

        [OperationContract(Action = "GetList")]
        List<TemplateData> GetList(
            TemplateCriteria templateCriteria
            );

        /// <summary>
        /// GetListRef is published as GetListInternal because WCF needs a unique name for each
        /// operation in a contract. The criteria is passed by ref, so any change the service makes
        /// to it is sent back to the caller along with the list.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<TemplateData> GetListRef(
            ref TemplateCriteria criteria
            );
    }

    #endregion // ITemplateManager
}
