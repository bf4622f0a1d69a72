/*
 * Declares the WCF service contract for forms. It covers reading and editing form definitions,
 * listing their fields and taking submissions. It also reads submitted results as lists, histogram
 * data and field questions. Each operation sets a SOAP Action, and the Name values give operations
 * such as Add and Update their names in the service description.
 */
namespace Jallavik.Cms.Content
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework;

    /// <summary>
    /// SessionMode.Allowed lets clients use a session but does not require one.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    public interface IFormManager : ICmsObject
    {
        [OperationContract(Action = "GetFormFieldList")]
        FormFieldList GetFormFieldList(long formId);

        [OperationContract(Action = "GetSubmittedFormList")]
        List<FormSubmittedData> GetSubmittedFormList(FormSubmittedCriteria criteria);

        [OperationContract(Action = "Add", Name = "AddFormData")]
        FormData Add(FormData formData);

        [OperationContract(Action = "Update", Name = "UpdateFormData")]
        FormData Update(FormData formData);

        [OperationContract(Action = "Delete", Name = "Delete")]
        void Delete(long formId, int langId);

        [OperationContract(Action = "GetItem", Name = "GetItem")]
        FormData GetItem(long formId, long langId);

        [OperationContract(Action = "GetList", Name = "GetList")]
        List<FormData> GetList(FormCriteria criteria);

        /// <summary>
        /// Because criteria is passed by ref, WCF sends it back in the reply, so the caller sees
        /// any changes the service makes to it.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<FormData> GetListRef(ref FormCriteria criteria);

        [OperationContract(Action = "SubmitFormData", Name = "SubmitFormData")]
        string SubmitFormData(long Formid, FormSubmittedData submitData);

        [OperationContract(Action = "GetFormHtmlWithValidation", Name = "GetFormHtmlWithValidation")]
        string GetFormHtmlWithValidation(long FormID, int LangId, string clientId, string uniqueId);

        [OperationContract(Action = "GetFormDataHistogramById", Name = "GetFormDataHistogramById")]
        ArrayList GetFormDataHistogramById(long FormID);

        [OperationContract(Action = "GetFormFieldQuestionsById", Name = "GetFormFieldQuestionsById")]
        System.Collections.Hashtable GetFormFieldQuestionsById(long FormID);
    }
}
