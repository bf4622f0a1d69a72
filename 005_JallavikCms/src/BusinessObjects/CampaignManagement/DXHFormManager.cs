/*
 * Copies the DxH field mapping of one form and language onto another form and language, and ties
 * the copy to a submit workflow. TransferFormMappings reads the source mapping through
 * GetDxhMappingData and gathers its mapped target fields with GetAllMappedFields. It then builds
 * and saves a new mapping task whose source object id names the target form, and stores it through
 * SaveMapping, which links it to the form via SaveMappings and SaveFormDxHMapping. When an inbound
 * connection is configured, SetLeadIdForUser rebuilds the target form's OnSubmit workflow and
 * attaches it to the form's submit event. SaveMapping sets the content language on its own manager
 * instance, and SaveFormDxHMapping later reads that language back from the same instance.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.DxH;
using Jallavik.DxH.Common.Events;
using Jallavik.DxH.Common.Objects;
using Jallavik.DxH.Tasks;
using Utility = Jallavik.Cms.CampaignManagement.Utility;

namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    internal class DXHFormManager : IDXHFormManager
    {
        /// <summary>
        /// Backing field for DxHMappingManager, filled from ObjectFactory on first access and
        /// reused by later lookups and updates.
        /// </summary>
        private IDxHMapping _dxHMapping;

        //Add locale to unique id of DxH mapping table, in order to support multilanguage.
        private const string MappingUniqueName = "FormId:{0}Lang:{1}:DxHMappings";

        ///<summary>
        ///Get the DxH Settings
        ///</summary>
        private IDxHMapping DxHMappingManager => _dxHMapping ?? (_dxHMapping = ObjectFactory.Get<IDxHMapping>());

        ///<summary>
        ///Gets DxH Form Mapping Data object for specified form and language
        ///<param name="formId">The form id.</param>
        ///<param name="lang">The language id.</param>
        ///</summary>
        ///<returns>DxH Mapping Data object for given form</returns>
        public DxHMappingData GetDxhMappingData(long formId, int lang)
        {
            // Starts as an empty object, so callers get a non-null result with no real Id when no
            // link exists or the lookup throws; TransferFormMappings checks Id > 0 for that
            // reason.
            DxHMappingData dxhMappingData = new DxHMappingData();
            try
            {
                DxHCmsMappingCriteria dxHCmsMappingCriteria = new DxHCmsMappingCriteria();

                // Object type 0 is the value SaveMapping stores by default through
                // SaveFormDxHMapping, so form links written by a transfer are found by this
                // filter.
                dxHCmsMappingCriteria.AddFilter(DxhCmsObjectMapProperty.ObjectType, CriteriaFilterOperator.EqualTo, 0);
                dxHCmsMappingCriteria.AddFilter(DxhCmsObjectMapProperty.ObjectId, CriteriaFilterOperator.EqualTo, formId);
                dxHCmsMappingCriteria.AddFilter(DxhCmsObjectMapProperty.LanguageId, CriteriaFilterOperator.EqualTo, lang);

                // Only the first matching CMS link is used; the full mapping is then loaded by
                // that link's MappingId.
                DxHCmsMappingData dxHCmsMappingData = DxHMappingManager.GetCmsMappingList(dxHCmsMappingCriteria)
                                                                    .FirstOrDefault();

                if (dxHCmsMappingData != null)
                {
                    dxhMappingData = DxHMappingManager.GetItem(dxHCmsMappingData.MappingId);
                }
            }
            catch (Exception ex)
            {
                // Any failure is logged and swallowed, and the caller receives the empty object
                // created above.
                EkException.LogException("LandingPageManager -> DXHManager -> GetDxhMappingData method fails : " + ex.Message);
            }
            return dxhMappingData;
        }

        ///<summary>
        ///To transfer mapping for one smart form to another
        ///<param name="transferFormMappingData">The Transfer form data object.</param>
        ///
        ///</summary>
        public void TransferFormMappings(TransferDxHFormMappingData transferFormMappingData)
        {
            // Does nothing when the data is null or either form id is not positive.
            if ((transferFormMappingData != null) && (transferFormMappingData.SourceFormId > 0) && (transferFormMappingData.TargetFormId > 0))
            {
                // A source language of 0 or less falls back through GetLanguageId to the request's
                // content language, so 0 might become 1033 if that is the current content
                // language.
                int sourceFormLangId = transferFormMappingData.SourceFormLanguageId > 0 ? transferFormMappingData.SourceFormLanguageId : this.GetLanguageId(transferFormMappingData.SourceFormLanguageId);
                DxHMappingData sourceMappingData = this.GetDxhMappingData(transferFormMappingData.SourceFormId, sourceFormLangId);

                if (sourceMappingData != null && sourceMappingData.Id > 0)
                {
                    string adapterName = sourceMappingData.Adapter;
                    string connectionName = sourceMappingData.Connection;

                    // Both object definitions come from the serialized strings on the source
                    // mapping; the target definition is reused as is, and the source definition
                    // gets a new Id below.
                    ObjectDefinition sourceObjectDef = Utility.DeserializeObject<ObjectDefinition>(sourceMappingData.SourceObjectDefinition);
                    ObjectDefinition targetObjectDef = Utility.DeserializeObject<ObjectDefinition>(sourceMappingData.TargetObjectDefinition);
                    DxHTaskManagerClient taskManager = new DxHTaskManagerClient();
                    List<DxhMappingValue> allFieldsToBeMapped = new List<DxhMappingValue>();
                    // The stored task is cast to MappingTask, so a task of another kind throws
                    // InvalidCastException here.
                    var mappingTaskData = (MappingTask)taskManager.GetTask(sourceMappingData.MappingTaskId);
                    // Fills the list with required target fields and with optional target fields
                    // that already have a mapped value, each carrying the source field id in
                    // ValueName.
                    GetAllMappedFields(ref allFieldsToBeMapped, mappingTaskData, sourceMappingData);

                    //adding the user token mapping for HubSpot connector
                    if (targetObjectDef.Id.ToLower() == "hubspot.contact")
                    {
                        allFieldsToBeMapped.Add(new DxhMappingValue() { DisplayName = "UserToken", FieldType = "System.String", Id = "usertoken", ValueDisplayName = "DxHHubSpotUserToken", ValueName = "DxHHubSpotUserToken" });
                    }

                    // A fresh task is built from the two definitions, so the source form's task is
                    // left unchanged.
                    MappingTask mappingTask = taskManager.CreateMappingTask(sourceObjectDef, targetObjectDef);
                    mappingTask.SourceObject = sourceObjectDef;
                    // For target form 42 in language 1033 the id becomes "Form|42|1033".
                    // SaveMapping looks up existing mappings by this id, so a repeat transfer to
                    // the same form and language updates that mapping instead of adding another.
                    mappingTask.SourceObject.Id = "Form|" + transferFormMappingData.TargetFormId + "|" + transferFormMappingData.TargetFormLanguageId;
                    mappingTask.TargetObject = targetObjectDef;

                    // Each target field of the new task takes the source field named by the
                    // collected value with the same id. Fields with no collected value keep
                    // whatever CreateMappingTask gave them.
                    foreach (MappableField mf in mappingTask.TargetFields)
                    {
                        DxhMappingValue mappingValue = allFieldsToBeMapped.Find(mv => mv.Id == mf.Id);

                        if (mappingValue != null)
                        {
                            mf.Mapping.MappingType = MappingType.ByField;
                            // SingleOrDefault returns null when no source field has that id and
                            // throws when several do.
                            Jallavik.DxH.Common.Objects.FieldDefinition field = mappingTask.SourceObject.Fields.SingleOrDefault(ek => ek.Id == mappingValue.ValueName);
                            if (field != null)
                            {
                                mf.Mapping.Value = field.Id;
                            }
                        }
                    }

                    // The task is saved first so its TaskID is set before SaveMapping records it
                    // as MappingTaskId.
                    mappingTask.TaskID = taskManager.SaveTask(mappingTask);
                    // The title follows MappingUniqueName, so form 42 in language 1033 gives
                    // "FormId:42Lang:1033:DxHMappings". No workflow is passed, so the lookup is by
                    // source object id and the link is stored with object type 0.
                    SaveMapping(sourceMappingData.Adapter, sourceMappingData.Connection, mappingTask, null, 0, transferFormMappingData.TargetFormId, string.Format(MappingUniqueName, transferFormMappingData.TargetFormId, transferFormMappingData.TargetFormLanguageId), transferFormMappingData.TargetFormLanguageId);
                    string dxhInboundConnection = Utility.GetDxhInboundConnection();

                    // The submit workflow is built only when an inbound connection name is
                    // configured.
                    if (!string.IsNullOrEmpty(dxhInboundConnection))
                    {
                        SetLeadIdForUser("Jallavik", dxhInboundConnection, adapterName, connectionName, mappingTask, transferFormMappingData.TargetFormId, transferFormMappingData.TargetFormLanguageId);
                    }
                }
            }
        }

        /// <summary>
        /// Adds or updates a mapping record for the task, links it to the given CMS object, and
        /// returns the added or updated record.
        /// </summary>
        public DxHMappingData SaveMapping(string adapter, string connection, MappingTask mappingTask, Workflow workflow = null, EkEnumeration.CMSObjectTypes objectType = 0, long objectId = 0, string mapName = "", int languageid = 0)
        {
            DxHMappingData dxhMappingData = null;
            IDxHMapping mapManager = ObjectFactory.Get<IDxHMapping>();
            // Setting the content language here also decides the LanguageId that
            // SaveFormDxHMapping later writes for the link.
            if (languageid > 0)
            {
                mapManager.RequestInformation.ContentLanguage = languageid;
            }
            DxHMappingCriteria criteria = new DxHMappingCriteria();
            List<DxHMappingData> existingMappings = null;

            // With a workflow, an existing record is looked up by workflow name; without one, it
            // is looked up by the task's source object id.
            if (workflow != null)
            {
                criteria.AddFilter(DxhObjectMapProperty.WorkFlowName, CriteriaFilterOperator.EqualTo, workflow.WorkflowName);
                existingMappings = mapManager.GetList(criteria);
            }
            if (workflow == null)
            {
                criteria = new DxHMappingCriteria();
                criteria.AddFilter(DxhObjectMapProperty.SourceObjectDefinitionId, CriteriaFilterOperator.EqualTo, mappingTask.SourceObject.Id);
                existingMappings = mapManager.GetList(criteria);
            }
            long dxhMappingId = 0;

            // A new record is added when none matches; otherwise only the first match is
            // overwritten.
            if (existingMappings == null || existingMappings.Count == 0)
            {

                dxhMappingData = new DxHMappingData()
                {
                    Adapter = adapter,
                    TargetObjectDefinitionId = mappingTask.TargetObject.Id,
                    TargetObjectDefinition = Utility.SerializeObject<ObjectDefinition>(mappingTask.TargetObject),
                    Connection = connection,
                    SourceObjectDefinitionId = mappingTask.SourceObject.Id,
                    SourceObjectDefinition = Utility.SerializeObject<ObjectDefinition>(mappingTask.SourceObject),
                    MappingTaskId = mappingTask.TaskID,
                    Title = mapName
                };

                if (workflow != null)
                {
                    dxhMappingData.WorkflowName = workflow.WorkflowName;
                }
                mapManager.Add(dxhMappingData);
                // The id is read from the record after Add, so it is only as valid as what Add
                // leaves on the object.
                dxhMappingId = dxhMappingData.Id;
            }
            else
            {
                DxHMappingData existingMappingData = existingMappings.First();
                existingMappingData.Adapter = adapter;
                existingMappingData.TargetObjectDefinitionId = mappingTask.TargetObject.Id;
                existingMappingData.TargetObjectDefinition = Utility.SerializeObject<ObjectDefinition>(mappingTask.TargetObject);
                existingMappingData.Connection = connection;
                existingMappingData.SourceObjectDefinitionId = mappingTask.SourceObject.Id;
                existingMappingData.SourceObjectDefinition = Utility.SerializeObject<ObjectDefinition>(mappingTask.SourceObject);
                existingMappingData.MappingTaskId = mappingTask.TaskID;
                existingMappingData.Title = mapName;
                mapManager.Update(existingMappingData);
                dxhMappingId = existingMappings.First().Id;
                dxhMappingData = existingMappings.First();
            }

            // Links the mapping record to the CMS object in every case, whether it was added or
            // updated.
            SaveMappings(objectType, objectId, dxhMappingId, mapManager);
            return dxhMappingData;

        }

        //Builds the form submit workflow that saves the form data in the CRM and links the visitor to the lead
        public void SetLeadIdForUser(string ekAdapterName, string ekConnName, string crmAdapterName, string crmConnName, MappingTask map, long formId, int languageId)
        {
            DxHTaskManagerClient taskManager = new DxHTaskManagerClient();
            DxHEventManagerClient eventManager = new DxHEventManagerClient();

            // Form 42 in language 1033 gives event "Form|42|1033_OnSubmit.event" and workflow
            // "Jallavik|Form|42|1033|OnSubmit", so each form language has its own pair.
            string eventName = string.Format("Form|{0}|{1}_OnSubmit.event", formId, languageId);
            string workflowName = string.Format("Jallavik|Form|{0}|{1}|OnSubmit", formId, languageId);
            // An existing workflow with the same name is deleted first, so each call replaces the
            // form's workflow instead of failing or duplicating it.
            Workflow workflow = taskManager.GetWorkflow(workflowName);
            if (workflow != null)
            {
                taskManager.DeleteWorkflow(workflowName);
            }

            // CRM side setup
            LoginTask crmlogin = taskManager.CreateLoginTask(crmAdapterName, crmConnName);

            // The CRM tasks run inside their own login and logout, and the CMS tasks that follow
            // have theirs.
            SaveObjectInstanceTask sobj = taskManager.CreateSaveObjectTask(crmAdapterName);

            List<string> bagItems = new List<string> { "dxhvisitorguid", "CurrentConnection", "SavedObjectInstanceKey0", "ObjectType", "ConnectorName" };
            GetPropertyBagItemsTask bagResult = taskManager.CreateGetPropertyBagItemsTask(bagItems.ToArray()); // this task nee to get evaluated before LogoutTask

            LogoutTask crmLogOut = taskManager.CreateLogoutTask(crmAdapterName);

            // CMS/JALLAVIK side setup
            LoginTask tellaraLogin = taskManager.CreateLoginTask(ekAdapterName, ekConnName);

            InvokeOperationTask setLeadIdTask = taskManager.CreateInvokeOperationTask(ekAdapterName, "SetLeadIdForUser");

            LogoutTask ktlObj = taskManager.CreateLogoutTask(ekAdapterName);

            // Tasks run in the order added: CRM login, field mapping, save the mapped object in
            // the CRM, read the bag items, CRM logout, then CMS login, the SetLeadIdForUser
            // operation and CMS logout.
            workflow = taskManager.CreateWorkflow(workflowName);
            workflow.Tasks.Add(crmlogin);
            workflow.Tasks.Add(map);
            workflow.Tasks.Add(sobj);
            workflow.Tasks.Add(bagResult);
            workflow.Tasks.Add(crmLogOut);

            workflow.Tasks.Add(tellaraLogin);

            workflow.Tasks.Add(setLeadIdTask);

            workflow.Tasks.Add(ktlObj);

            taskManager.SaveWorkflow(workflow);
            taskManager.CloseService();

            // The workflow name is recorded on the form's mapping record so the mapping can be
            // matched to its workflow.
            DxHMappingData dxhMapping = this.GetDxhMappingData(formId, languageId);
            dxhMapping.WorkflowName = workflowName;
            if (dxhMapping == null)
            {
                this.DxHMappingManager.Add(dxhMapping);
            }
            else
            {
                this.DxHMappingManager.Update(dxhMapping);
            }

            // The event is keyed by form and language, and its payload is the mapping's source
            // object definition, whose id names the same form and language.
            EventDefinition e = new EventDefinition() { Id = eventName, Payload = map.SourceObject };
            eventManager.AssociateWorkflowsToEvent(new List<string> { workflow.WorkflowName }, e);
            eventManager.CloseService();
        }

        //Get the list of all fields already mapped in dxh for any given connectors. To be called while transferirng mapping 
        private void GetAllMappedFields(ref List<DxhMappingValue> allFieldsToBeMapped, MappingTask taskData, DxHMappingData sourceMappingData)
        {
            // Required target fields are collected first, sorted by display name.
            List<Jallavik.DxH.Common.Objects.FieldDefinition> requiredFields = taskData.TargetObject.Fields.FindAll(field => field.IsRequired);

            requiredFields = requiredFields.OrderBy(x => x.DisplayName).ToList();

            if (requiredFields.Count > 0)
            {
                foreach (Jallavik.DxH.Common.Objects.FieldDefinition fld in requiredFields)
                {
                    DxhMappingValue reqValue = new DxhMappingValue();
                    reqValue.Id = fld.Id;
                    reqValue.DisplayName = fld.DisplayName;
                    reqValue.FieldType = fld.DataType.Type;
                    // Single throws unless exactly one task field has this id, and ToString throws
                    // if that field's mapping value is null, so every required field must already
                    // be mapped.
                    reqValue.ValueName = taskData.TargetFields.Single(m => m.Id == fld.Id).Mapping.Value.ToString();
                    allFieldsToBeMapped.Add(reqValue);
                }
            }

            List<Jallavik.DxH.Common.Objects.FieldDefinition> nonReqFields = taskData.TargetObject.Fields.FindAll(field => !field.IsRequired);

            // For the target object checked above, the UserToken field is excluded here because
            // TransferFormMappings adds it separately.
            if (sourceMappingData.TargetObjectDefinitionId.ToLower() == "hubspot.contact")
            {
                nonReqFields = nonReqFields.Where(p => p.DisplayName.Equals("UserToken") == false).ToList();
            }

            nonReqFields = nonReqFields.OrderBy(x => x.DisplayName).ToList();

            if (nonReqFields.Count > 0)
            {
                // Only task fields that already carry a mapping value are considered, so an
                // optional field with no value is left out of the list.
                List<Jallavik.DxH.Tasks.MappableField> mappedFields = taskData.TargetFields.FindAll(m => m.Mapping.Value != null);
                foreach (Jallavik.DxH.Common.Objects.FieldDefinition fld in nonReqFields)
                {
                    DxhMappingValue nonReqValue = new DxhMappingValue();
                    nonReqValue.Id = fld.Id;
                    nonReqValue.DisplayName = fld.DisplayName;
                    nonReqValue.FieldType = fld.DataType.Type;

                    if (mappedFields != null && mappedFields.Count > 0)
                    {
                        foreach (var mapField in mappedFields)
                        {
                            if (mapField.Id == fld.Id)
                            {
                                nonReqValue.ValueName = (mapField.Mapping.Value != null) ? mapField.Mapping.Value.ToString() : null;
                                allFieldsToBeMapped.Add(nonReqValue);
                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the given id when it is positive; for 0 or less it returns the request's content
        /// language, such as 1033 when the current content language is 1033.
        /// </summary>
        private int GetLanguageId(int langId)
        {
            if (langId <= 0)
            {
                return this.DxHMappingManager.RequestInformation.ContentLanguage;
            }
            return langId;
        }

        private void SaveMappings(EkEnumeration.CMSObjectTypes objectType, long objectId, long dxhmapid, IDxHMapping mapManager)
        {
            // For object type 0 with a nonzero object id, a link is created only when no matching
            // link for this mapping and object exists, so repeated transfers add no duplicate
            // links. Other inputs always create a link.
            if ((objectType == (EkEnumeration.CMSObjectTypes)0) && (objectId != 0))
            {
                var mappingCriteria = new DxHCmsMappingCriteria();
                mappingCriteria.AddFilter(DxhCmsObjectMapProperty.MappingId, CriteriaFilterOperator.EqualTo, dxhmapid);
                mappingCriteria.AddFilter(DxhCmsObjectMapProperty.Title, CriteriaFilterOperator.EqualTo, "");
                mappingCriteria.AddFilter(DxhCmsObjectMapProperty.ObjectType, CriteriaFilterOperator.EqualTo, (int)0);
                mappingCriteria.AddFilter(DxhCmsObjectMapProperty.ObjectId, CriteriaFilterOperator.EqualTo, objectId);

                List<DxHCmsMappingData> cmsMappings = mapManager.GetCmsMappingList(mappingCriteria);
                if (cmsMappings == null || cmsMappings.Count == 0)
                {
                    SaveFormDxHMapping(objectType, objectId, dxhmapid, mapManager);
                }
            }
            else
            {
                SaveFormDxHMapping(objectType, objectId, dxhmapid, mapManager);
            }
        }

        private void SaveFormDxHMapping(EkEnumeration.CMSObjectTypes objectType, long objectId, long dxhmapid, IDxHMapping mapManager)
        {
            var dxhcmsmap = new DxHCmsMappingData
            {
                ObjectType = objectType,
                ObjectId = objectId,
                MappingId = dxhmapid
            };
            // LanguageId is set only when the manager's content language is positive, which
            // SaveMapping sets from its languageid argument.
            if (mapManager.RequestInformation.ContentLanguage > 0)
            {
                dxhcmsmap.LanguageId = mapManager.RequestInformation.ContentLanguage;
            }
            mapManager.SaveCmsMappings(dxhcmsmap);
        }
    }

    /// <summary>
    /// Holds one collected field: Id is the target field id and ValueName is the source field id
    /// that TransferFormMappings looks up among the source object's fields.
    /// </summary>
    [Serializable]
    internal class DxhMappingValue
    {
        public string Id { get; set; }
        public string DisplayName { get; set; }
        public string FieldType { get; set; }
        public string ValueName { get; set; }
        public string ValueDisplayName { get; set; }
    }
}
