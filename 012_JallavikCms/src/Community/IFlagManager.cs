/*
 * Declares the WCF contract for flags set on objects: add, update, delete and fetch ObjectFlagData
 * by id, and list flags matching a FlagCriteria.
 */
#region

using System.Collections.Generic;
using System.ServiceModel;
using Microsoft.VisualBasic;
using Jallavik.Cms.Common;

#endregion

namespace Jallavik.Cms.Community
{
    #region Using Directives

    using Cms;

    #endregion Using Directives

    #region IFlagManager

    /// <summary>
    /// The known types include ObjectFlagDataProperty and CMSObjectTypes, so messages carrying
    /// these enums can be serialized.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(ObjectFlagData))]
    [ServiceKnownType(typeof(FlagCriteria))]
    [ServiceKnownType(typeof(ObjectFlagDataProperty))]
    [ServiceKnownType(typeof(EkEnumeration.CMSObjectTypes))]
    [ServiceKnownType(typeof(Collection))]
    public interface IFlagManager : ICmsObject
    {
        [OperationContract(Action = "Add")]
        ObjectFlagData Add(
            ObjectFlagData ObjectFlagData
            );

        [OperationContract(Action = "Update")]
        ObjectFlagData Update(
            ObjectFlagData ObjectFlagData
            );

        [OperationContract(Action = "Delete")]
        void Delete(
            long id
            );

        [OperationContract(Action = "GetItem")]
        ObjectFlagData GetItem(
            long id
            );

        [OperationContract(Action = "GetList")]
        List<ObjectFlagData> GetList(
            FlagCriteria criteria
            );

        /// <summary>
        /// GetListInternal gives this overload its own operation name. The ref criteria returns to
        /// the caller with the result.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<ObjectFlagData> GetListRef(
            ref FlagCriteria criteria
            );

    }

    #endregion // IFlagManager
}
