/*
 * Defines a WCF service contract for tax types with add, update, delete, lookup by id and a
 * criteria list query; add and update return the resulting TaxTypeData.
 */
using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(TaxTypeData))]
    [ServiceKnownType(typeof(Criteria<TaxTypeProperty>))]
    [ServiceKnownType(typeof(TaxTypeCriteria))]
    public interface ITaxType : ICmsObject
    {
        [OperationContract(Action = "Add")]
        TaxTypeData Add(TaxTypeData taxTypeData);

        [OperationContract(Action = "Update")]
        TaxTypeData Update(TaxTypeData taxTypeData);

        [OperationContract(Action = "Delete")]
        void Delete(long id);

        [OperationContract(Action = "GetItem")]
        TaxTypeData GetItem(long id);

        /// <summary>
        /// TaxTypeProperty includes Precedence, so the criteria passed here can sort or filter tax
        /// types by it.
        /// </summary>
        [OperationContract(Action = "GetList")]
        List<TaxTypeData> GetList(Criteria<TaxTypeProperty> criteria);
    }
}
