/*
 * Declares the workflow kinds and the contract for managing form mappings: reading one form's
 * mapping data for a language, transferring mappings, saving a mapping task and setting a lead id
 * for a user.
 */
using System.Web;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.DxH;
using Jallavik.DxH.Tasks;

namespace Jallavik.Cms.BusinessObjects.CampaignManagement {
    /// <summary>
    /// Each member has an explicit value, so reordering the members does not change their numbers.
    /// </summary>
    public enum WorkflowType
    {
        
        /// <remarks/>
        Add = 0,
        
        /// <remarks/>
        Update = 1,
        
        /// <remarks/>
        Save = 2,

        /// <remarks/>
        Clone = 3,
    }

    public interface IDXHFormManager
    {
        DxHMappingData GetDxhMappingData(long formId, int lang);
        void TransferFormMappings(TransferDxHFormMappingData transferFormMappingData);
        /// <summary>
        /// Every parameter after mappingTask is optional: objectId defaults to 0, mapName to an
        /// empty string and languageid to 0.
        /// </summary>
        DxHMappingData SaveMapping(
            string adapter,
            string connection,
            MappingTask mappingTask,
            Workflow workflow = null,
            EkEnumeration.CMSObjectTypes objectType = 0,
            long objectId = 0,
            string mapName = "",
            int languageid = 0);
        void SetLeadIdForUser(
            string ekAdapterName,
            string ekConnName,
            string crmAdapterName,
            string crmConnName,
            MappingTask map,
            long formId,
            int languageId);
    }
}
