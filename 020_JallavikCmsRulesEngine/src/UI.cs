/*
 * Wraps the reads and writes that the rules-engine editing screens need around a single request
 * context. The constructor validates and caches the request information. Each data method then
 * builds a fresh EkModuleRW or EkSite from it, fetches or writes rows, and turns each returned
 * string array into RuleSet, Template, TemplateParam or Rule objects by fixed column positions.
 * Empty results come back as zero-length arrays rather than null. Rule parameters go to storage
 * with a one-letter type code, and GetRuleParams maps that code back when reading.
 */
namespace Jallavik.Cms.RulesEngine
{

    #region Using Directives

    using System;
    using System.Collections;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Site;

    #endregion

    /// <summary>
    /// Encapsulates the methods and properties needed by the UI.  This is not a full object.
    /// </summary>
    public class UI
    {
        #region Members

        /// <summary>
        /// Request context shared by every lookup. ValidateRI receives it by ref, so the stored
        /// reference is whatever ValidateRI leaves there.
        /// </summary>
        private EkRequestInformation m_RequestInfo;
        private long m_iCallerId;

        private string m_strSite = "";
        private string m_strXmlPath = "";

        #endregion

        #region Constructors

        /// <summary>
        /// Instantiates the class
        /// </summary>
        /// <param name="RI">Request Information</param>
        public UI(EkRequestInformation RI)
        {
            m_RequestInfo = RI;
            EkRequestInformation.ValidateRI(ref m_RequestInfo);
            // These reads come after validation so that they use the validated object.
            m_iCallerId = m_RequestInfo.CallerId;
            m_strSite = m_RequestInfo.SitePath;

            // Guarantees a trailing slash: "rules" becomes "rules/" and "rules/" is kept as is.
            // Only the test trims, not the stored value, so "rules/ " is stored unchanged,
            // trailing space included.
            if (m_RequestInfo.XmlPath.Trim().EndsWith("/"))
            {
                m_strXmlPath = m_RequestInfo.XmlPath;
            }
            else
            {
                m_strXmlPath = m_RequestInfo.XmlPath + "/";
            }
        }

        #endregion

        #region Public

        /// <summary>
        /// Checks for the security permissions
        /// </summary>
        /// <param name="ObjectId">Object Id</param>
        /// <param name="ObjectLanguage">Language Id</param>
        /// <param name="RequestType">Request Type</param>
        /// <param name="PermissionType">Type of Permissions</param>
        /// <param name="CallerId">Caller Id</param>
        /// <returns>True (or) False</returns>
        public bool IsAllowed(long ObjectId, int ObjectLanguage, string RequestType, string PermissionType, long CallerId)
        {
            // Starts false so that any permission name outside the list below yields false.
            bool bValue = false;
            EkSite refSiteApi;
            Hashtable htblPermission;

            try
            {
                refSiteApi = new EkSite(m_RequestInfo);
                Microsoft.VisualBasic.Collection tmpCollection = null;
                // The permission table for this object, language and request type is fetched fresh
                // on every call. The Collection passed by ref is not read afterwards.
                htblPermission = refSiteApi.GetPermissions(ObjectId, ObjectLanguage, RequestType, ref tmpCollection);
                // PermissionType is matched without regard to case against a fixed list, and each
                // name selects one key of the table; for example "EDIT" reads
                // htblPermission["Edit"]. A key missing from the Hashtable gives null, which
                // Convert.ToBoolean turns into false.
                if (PermissionType.ToLower() == "add")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["Add"]);
                }
                else if (PermissionType.ToLower() == "edit")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["Edit"]);
                }
                else if (PermissionType.ToLower() == "delete")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["Delete"]);
                }
                else if (PermissionType.ToLower() == "restore")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["Restore"]);
                }
                else if (PermissionType.ToLower() == "readonly")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["ReadOnly"]);
                }
                else if (PermissionType.ToLower() == "readonlylib")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["ReadOnlyLib"]);
                }
                else if (PermissionType.ToLower() == "addtoimagelib")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["AddToImageLib"]);
                }
                else if (PermissionType.ToLower() == "addtofilelib")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["AddToFileLib"]);
                }
                else if (PermissionType.ToLower() == "addtohyperlinklib")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["AddToHyperlinkLib"]);
                }
                else if (PermissionType.ToLower() == "addtoquicklinklib")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["AddToQuicklinkLib"]);
                }
                else if (PermissionType.ToLowerInvariant() == "isloggedin")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["IsLoggedIn"]);
                }
                else if (PermissionType.ToLowerInvariant() == "isadmin")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["IsAdmin"]);
                }
                else if (PermissionType.ToLower() == "overwritelib")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["OverwriteLib"]);
                }
                else if (PermissionType.ToLower() == "addfolders")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["AddFolders"]);
                }
                else if (PermissionType.ToLower() == "editfolders")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["EditFolders"]);
                }
                else if (PermissionType.ToLower() == "deletefolders")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["DeleteFolders"]);
                }
                else if (PermissionType.ToLower() == "hashtables")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["HashTables"]);
                }
                else if (PermissionType.ToLower() == "transversefolder")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["TransverseFolder"]);
                }
                else if (PermissionType.ToLower() == "createtask")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["CreateTask"]);
                }
                else if (PermissionType.ToLower() == "redirecttask")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["RedirectTask"]);
                }
                else if (PermissionType.ToLower() == "destructtask")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["DestructTask"]);
                }
                else if (PermissionType.ToLower() == "collections")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["Collections"]);
                }
                else if (PermissionType.ToLower() == "editapprovals")
                {
                    bValue = System.Convert.ToBoolean(htblPermission["EditApprovals"]);
                }
                else
                {
                    bValue = false;
                }
            }
            catch (Exception ex)
            {
                // Any failure goes to EkException.ThrowException, including a null PermissionType
                // or a table value that Convert.ToBoolean cannot convert.
                EkException.ThrowException(ex);
            }
            finally
            {
                refSiteApi = null;
                htblPermission = null;
            }
            return (bValue);
        }

        /// <summary>
        /// Gets all the rule sets
        /// </summary>
        /// <returns>A list of RuleSet objects</returns>
        public RuleSet[] GetAllRulesets()
        {
            ArrayList alist;
            string[] avalue;
            // Preset to an empty array so that a query with no rows returns no rule sets rather
            // than null.
            RuleSet[] arulesets = new RuleSet[0];

            // A new data-layer object is built on each call from the cached request information;
            // none is kept between calls.
            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            alist = refModule.GetAllRulesets();

            if (alist.Count > 0)
            {
                arulesets = new RuleSet[alist.Count];

                for (int i = 0; i < alist.Count; i++)
                {
                    // Each row is read as [0] ID, [1] name, [2] identifier.
                    avalue = (string[])alist[i];
                    // The three-argument constructor only copies these values, so the RuleSet gets
                    // no request information and its Rules stays unset. Initialize supplies the
                    // request information that GetRules then uses to load the rules.
                    arulesets[i] = new RuleSet(System.Convert.ToInt64(avalue[0]), avalue[1], avalue[2]);
                }
            }
            return (arulesets);
        }

        /// <summary>
        /// Gets all the conditions templates
        /// </summary>
        /// <returns>A list of Template objects</returns>
        public Template[] GetAllConditionTemplates()
        {
            return (__UI_getallconditiontemplates());
        }

        /// <summary>
        /// Gets all the action templates
        /// </summary>
        /// <returns>A list of Template objects</returns>
        public Template[] GetAllActionTemplates()
        {
            return (__UI_getallactiontemplates());
        }

        /// <summary>
        /// Gets all the condition template parameters
        /// </summary>
        /// <returns>A list of TemplateParam objects</returns>
        public TemplateParam[] GetAllConditionTemplateParams()
        {
            return (__UI_getallconditiontemplateparams());
        }

        /// <summary>
        /// Gets all the action template parameters
        /// </summary>
        /// <returns>A list of TemplateParam objects</returns>
        public TemplateParam[] GetAllActionTemplateParams()
        {
            return (__UI_getallactiontemplateparams());
        }

        /// <summary>
        /// Adds the rule parameters
        /// </summary>
        /// <param name="RuleID">Rule Id</param>
        /// <param name="TemplateInfo">Template Info</param>
        public void AddRuleParam(long RuleID, TemplateParam TemplateInfo)
        {
            // Stores a parameter under the rule ID, built from TemplateInfo's template ID, name
            // and default value plus a code for its template type.
            __UI_AddRuleParam(RuleID, TemplateInfo);
        }

        /// <summary>
        /// Clears the rule parameters
        /// </summary>
        /// <param name="RuleID">Rule Id</param>
        public void ClearRuleParams(long RuleID)
        {
            // Forwards the rule ID to the data layer; no state on this object changes.
            __UI_ClearRuleParams(RuleID);
        }

        /// <summary>
        /// Gets the rule parameters
        /// </summary>
        /// <param name="RuleID">Rule Id</param>
        /// <returns>A list of TemplateParam objects</returns>
        public TemplateParam[] GetRuleParams(long RuleID)
        {
            return (__UI_GetRuleParams(RuleID));
        }

        /// <summary>
        /// Gets the selectable rules
        /// </summary>
        /// <param name="rulesetid">Ruleset Id</param>
        /// <returns>A list of Rule objects</returns>
        public Rule[] GetSelectableRules(long rulesetid)
        {
            return (__UI_GetSelectableRules(rulesetid));
        }

        #endregion

        #region Helpers

        #region Templates

        /// <summary>
        /// Turns each condition-template row ([0] ID, [1] name, [2] XML) into a Template tagged
        /// Condition. The tag comes from which query ran, not from any column of the row.
        /// </summary>
        private Template[] __UI_getallconditiontemplates()
        {

            ArrayList alist;
            string[] avalue;
            Template[] atemplates;

            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            alist = refModule.GetAllConditionTemplates();

            if (alist.Count > 0)
            {

                atemplates = new Template[alist.Count];

                for (int i = 0; i < alist.Count; i++)
                {
                    avalue = (string[])alist[i];
                    atemplates[i] = new Template();
                    atemplates[i].ID = System.Convert.ToInt64(avalue[0]);
                    atemplates[i].Name = avalue[1];
                    atemplates[i].XML = avalue[2];
                    atemplates[i].TemplateType = EkEnumeration.RuleTemplateType.Condition;
                }

            }
            else
            {
                atemplates = new Template[0];
            }

            refModule = null;
            return (atemplates);

        }

        /// <summary>
        /// Same mapping as the condition list, but from the action-template query, and each
        /// Template is tagged Action. Here the ID column goes through Convert.ToInt32 before it is
        /// stored.
        /// </summary>
        private Template[] __UI_getallactiontemplates()
        {

            ArrayList alist;
            string[] avalue;
            Template[] atemplates;

            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            alist = refModule.GetAllActionTemplates();

            if (alist.Count > 0)
            {

                atemplates = new Template[alist.Count];

                for (int i = 0; i < alist.Count; i++)
                {
                    avalue = (string[])alist[i];
                    atemplates[i] = new Template();
                    atemplates[i].ID = System.Convert.ToInt32(avalue[0]);
                    atemplates[i].Name = avalue[1];
                    atemplates[i].XML = avalue[2];
                    atemplates[i].TemplateType = EkEnumeration.RuleTemplateType.Action;
                }

            }
            else
            {
                atemplates = new Template[0];
            }

            refModule = null;
            return (atemplates);

        }
        #endregion

        #region Template Params

        /// <summary>
        /// Row layout: [1] template ID, [2] parameter name, [3] data type as an integer, [4]
        /// default value; column [0] is not read. The integer is cast straight to
        /// CustomAttributeValueTypes with no range check, and TemplateParam.Validate returns false
        /// for any type other than Boolean, Date, Numeric or String.
        /// </summary>
        private TemplateParam[] __UI_getallconditiontemplateparams()
        {

            ArrayList alist;
            string[] avalue;
            TemplateParam[] atemplateparams;

            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            alist = refModule.GetAllConditionTemplateParams();

            if (alist.Count > 0)
            {
                atemplateparams = new TemplateParam[alist.Count];

                for (int i = 0; i < alist.Count; i++)
                {
                    avalue = (string[])alist[i];
                    atemplateparams[i] = new TemplateParam(System.Convert.ToInt64(avalue[1]), avalue[2], avalue[4], (EkEnumeration.CustomAttributeValueTypes)System.Convert.ToInt32(avalue[3]), EkEnumeration.RuleTemplateType.Condition);
                }
            }
            else
            {
                atemplateparams = new TemplateParam[0];
            }

            refModule = null;
            return (atemplateparams);

        }

        /// <summary>
        /// Same column layout as the condition parameters, but each result is tagged Action instead
        /// of Condition.
        /// </summary>
        private TemplateParam[] __UI_getallactiontemplateparams()
        {

            ArrayList alist;
            string[] avalue;
            TemplateParam[] atemplateparams;

            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            alist = refModule.GetAllActionTemplateParams();

            if (alist.Count > 0)
            {
                atemplateparams = new TemplateParam[alist.Count];

                for (int i = 0; i < alist.Count; i++)
                {
                    avalue = (string[])alist[i];
                    atemplateparams[i] = new TemplateParam(System.Convert.ToInt64(avalue[1]), avalue[2], avalue[4], (EkEnumeration.CustomAttributeValueTypes)System.Convert.ToInt32(avalue[3]), EkEnumeration.RuleTemplateType.Action);
                }
            }
            else
            {
                atemplateparams = new TemplateParam[0];
            }

            refModule = null;
            return (atemplateparams);

        }
        #endregion

        /// <summary>
        /// Thin pass-through to the data layer's ClearRuleParams for one rule ID.
        /// </summary>
        private void __UI_ClearRuleParams(long ruleID)
        {

            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            refModule.ClearRuleParams(ruleID);

            refModule = null;

        }

        /// <summary>
        /// Copies the parameter's fields and converts its TemplateType into the one-letter code
        /// stored beside it.
        /// </summary>
        private void __UI_AddRuleParam(long ruleID, TemplateParam templateinfo)
        {

            long templateid = templateinfo.TemplateID;
            string paramname = templateinfo.ParamName;
            string defaultvalue = templateinfo.DefaultValue;

            // Stays empty for any type other than ActionTrue, ActionFalse or Condition. A
            // parameter tagged plain Action, as GetAllActionTemplateParams returns them, is
            // therefore sent with an empty code.
            string templatetype = "";

            if (templateinfo.TemplateType == EkEnumeration.RuleTemplateType.ActionTrue)
            {
                templatetype = "T";     // T for Trigger Action; using old code to determine what is being passed to the database (bool: T or F)
            }
            else if (templateinfo.TemplateType == EkEnumeration.RuleTemplateType.ActionFalse)
            {
                templatetype = "F";     // F for False Action; using old code to determine what is being passed to the database (bool: T or F)
            }
            else if (templateinfo.TemplateType == EkEnumeration.RuleTemplateType.Condition)
            {
                templatetype = "C";     // C for Condition
            }

            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            // The parameter's data type is not passed on; only the template ID, name, default
            // value and code are written.
            refModule.AddRuleParam(ruleID, templateid, paramname, defaultvalue, templatetype);

            refModule = null;

        }

        private TemplateParam[] __UI_GetRuleParams(long ruleid)
        {

            ArrayList alist;
            string[] avalue;
            TemplateParam[] atemplateparams;
            // Declared outside the loop and seeded with Condition. A row whose code is none of c,
            // t or f therefore keeps the previous row's type, or Condition if it is the first row.
            // Example: rows coded "T" and then "x" both come back as ActionTrue.
            EkEnumeration.RuleTemplateType ruletemplatetype = EkEnumeration.RuleTemplateType.Condition;

            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            // Unlike the template-parameter lists, these rows carry the stored value for one rule
            // and a type code in column [5].
            alist = refModule.GetRuleParams(ruleid);

            if (alist.Count > 0)
            {

                atemplateparams = new TemplateParam[alist.Count];

                for (int i = 0; i < alist.Count; i++)
                {
                    avalue = (string[])alist[i];
                    // Codes match those written by AddRuleParam: "C" for Condition, "T" for
                    // ActionTrue, "F" for ActionFalse, read without regard to case.
                    switch (avalue[5].ToLower())
                    {
                        case "c":
                            ruletemplatetype = EkEnumeration.RuleTemplateType.Condition;
                            break;
                        case "t":
                            ruletemplatetype = EkEnumeration.RuleTemplateType.ActionTrue;
                            break;
                        case "f":
                            ruletemplatetype = EkEnumeration.RuleTemplateType.ActionFalse;
                            break;
                    }
                    // Stored parameters come back typed as String, so Validate accepts any value for
                    // them. Columns used: [2] template ID, [3] name, [4] value.
                    atemplateparams[i] = new TemplateParam(System.Convert.ToInt64(avalue[2]), avalue[3], avalue[4], EkEnumeration.CustomAttributeValueTypes.String, ruletemplatetype);
                }
            }
            else
            {
                atemplateparams = new TemplateParam[0];
            }
            refModule = null;
            return (atemplateparams);

        }


        /// <summary>
        /// Each row's columns [0], [1] and [2] go straight to the Rule constructor. Initialize and
        /// SetActive are not called, unlike for the rules RuleSet loads, so these rules carry no
        /// request information and no active flag from storage.
        /// </summary>
        private Rule[] __UI_GetSelectableRules(long rulesetid)
        {

            ArrayList alist;
            string[] avalue;
            // Preset to an empty array so that a rule set with no selectable rules returns zero
            // elements rather than null.
            Rule[] arules = new Rule[0];

            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            alist = refModule.GetSelectableRules(rulesetid);

            if (alist.Count > 0)
            {
                arules = new Rule[alist.Count];

                for (int i = 0; i < alist.Count; i++)
                {
                    avalue = (string[])alist[i];
                    arules[i] = new Rule(System.Convert.ToInt64(avalue[0]), avalue[1], avalue[2]);
                }
            }
            return (arules);

        }

        #endregion


    }

}
