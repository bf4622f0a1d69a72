namespace Jallavik.Cms.RulesEngine
{

    #region Using Directives

    using System;
    using System.Collections;
    using System.Collections.Specialized;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Site;

    #endregion

    /// <summary>
    /// Represents the RuleSet class
    /// </summary>
    public class RuleSet
    {
        #region Members

        private long _irulesetid = 0;
        private string _srulesetname = "";
        private string _sidentifier = "";

        private Rule[] _arules;

        // for the new methods:
        private EkRequestInformation m_RequestInfo;
        private long m_iCallerId;

        private EkMessageHelper m_refMsg;
        private string m_strSite = "";
        private string m_strXmlPath = "";

        #endregion
        #region Constructors


        /// <summary>
        /// Instantiate a RuleSet class
        /// </summary>
        public RuleSet()
        {

        }

        /// <summary>
        /// Instantiate a RuleSet class
        /// </summary>
        /// <param name="rulesetid">Rule set Id</param>
        public RuleSet(long rulesetid)
        {
            // Loads the name, identifier and rules from the store. Request information must
            // already be set by this point, so this form builds its data access from an unset
            // request object.
            __RuleSet_load(rulesetid);
        }

        /// <summary>
        /// Instantiate a RuleSet class
        /// </summary>
        /// <param name="rulesetid">Rule set Id</param>
        /// <param name="name">Name of the rule set</param>
        public RuleSet(long rulesetid, string name)
        {
            // Only fills fields from the arguments; nothing is read from the store and the rule
            // list stays null until GetRules is called.
            __RuleSet_load(rulesetid, name);
        }


        /// <summary>
        /// Instantiate a RuleSet class
        /// </summary>
        /// <param name="rulesetid">Rule set Id</param>
        /// <param name="name">Name of the rule set</param>
        /// <param name="identifier">Identifier of the rule set</param>
        public RuleSet(long rulesetid, string name, string identifier)
        {
            // Fields only, with no store access, so Rules stays null here; AddEnvironment on such
            // an object fails because it reads the array length.
            __RuleSet_load(rulesetid, name, identifier);
        }

        /// <summary>
        /// Instantiate a RuleSet class
        /// </summary>
        /// <param name="RI">Request Information</param>
        public RuleSet(EkRequestInformation RI)
        {
            // Request information must be in place before any load, save or delete, since each of
            // those builds its data access object from it.
            __RuleSet_updateri(RI);
        }

        /// <summary>
        /// Instantiate a RuleSet class
        /// </summary>
        /// <param name="RI">Request Information</param>
        /// <param name="rulesetid">Rule set Id</param>
        public RuleSet(EkRequestInformation RI, long rulesetid)
        {
            // Request information has to be set first, because the load that follows reads the
            // rule set through it.
            __RuleSet_updateri(RI);
            __RuleSet_load(rulesetid);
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
            // Any PermissionType not in the list below, matched without regard to case, gives
            // false. CallerId is not used; permissions come from the caller in the request
            // information.
            bool bValue = false;
            EkSite refSiteApi;
            Hashtable htblPermission;

            try
            {
                // The permission table is fetched fresh on every call, with nothing cached across
                // calls.
                refSiteApi = new EkSite(m_RequestInfo);
                Microsoft.VisualBasic.Collection tmpCollection = null;
                htblPermission = refSiteApi.GetPermissions(ObjectId, ObjectLanguage, RequestType, ref tmpCollection);
                // A null PermissionType throws here, and the catch passes it on through
                // EkException.
                if (PermissionType.ToLower() == "add")
                {
                    // Convert.ToBoolean turns a missing key (null) into false, so an absent entry
                    // means not allowed.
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
                // Errors are passed on through EkException, so the return below is reached only
                // when the lookup succeeded.
                EkException.ThrowException(ex);
            }
            finally
            {
                refSiteApi = null;
                htblPermission = null;
            }
            return (bValue);
        }

        #region Set (Properties)

        /// <summary>
        /// Gets or sets the rule set id
        /// </summary>
        public long ID
        {
            get
            {
                return (_irulesetid);
            }
            set
            {
                _irulesetid = value;
            }
        }

        /// <summary>
        /// Gets or sets the rule set name
        /// </summary>
        public string Name
        {
            get
            {
                return (_srulesetname);
            }
            set
            {
                _srulesetname = value;
            }
        }

        /// <summary>
        /// Gets or sets the Rules
        /// </summary>
        public Rule[] Rules
        {
            get
            {
                return (_arules);
            }
            set
            {
                _arules = value;
            }
        }

        /// <summary>
        /// Gets the Identifier
        /// </summary>
        public string Identifier
        {
            get
            {
                return (_sidentifier);
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Set the name of the rule set
        /// </summary>
        /// <param name="sName">Name of the rule set</param>
        public void SetName(string sName)
        {
            __RuleSet_setname(sName);
        }

        /// <summary>
        /// Sets the identifier of the rule set
        /// </summary>
        /// <param name="sIdentifier">Identifier of the rule set</param>
        public void SetIdentifier(string sIdentifier)
        {
            // Sets only the field; the value is stored only when a new rule set is added, because
            // an update sends the name alone.
            _sidentifier = sIdentifier;
        }

        /// <summary>
        /// Get the rules
        /// </summary>
        public void GetRules()
        {
            // Replaces Rules with what the store holds for the current ID, discarding any unsaved
            // changes to the array.
            __Ruleset_getrules();
        }

        /// <summary>
        /// Load rule set by Id
        /// </summary>
        /// <param name="rulesetid">Rule set Id</param>
        public void LoadRuleSetbyID(long rulesetid)
        {
            __RuleSet_load(rulesetid);
        }

        /// <summary>
        /// Load rule set by identifier
        /// </summary>
        /// <param name="identifier">Identifier</param>
        public void LoadRuleSetbyString(string identifier)
        {
            __RuleSet_load(identifier);
        }

        /// <summary>
        /// Save a rule set
        /// </summary>
        public void Save()
        {
            __RuleSet_save();
        }

        /// <summary>
        /// Delete a rule set
        /// </summary>
        public void Delete()
        {
            __RuleSet_delete();
        }

        /// <summary>
        /// Initialize the request information
        /// </summary>
        /// <param name="RI">Request Information</param>
        public void Initialize(EkRequestInformation RI)
        {
            __RuleSet_updateri(RI);
        }

        /// <summary>
        /// Update the rules
        /// </summary>
        /// <param name="aruleids">An array of rule IDs</param>
        /// <param name="aenabledruleids">An array of enabled rule IDs</param>
        public void UpdateRules(string[] aruleids, string[] aenabledruleids)
        {
            // Rule IDs are passed as strings, unparsed, straight to the store together with the
            // current ID, so the set should be saved first to have an ID.
            __Ruleset_updaterules(aruleids, aenabledruleids);
        }

        /// <summary>
        /// Add the associated rules
        /// </summary>
        /// <param name="aRuleIDs">An array of rule IDs</param>
        public void AddAssociatedRules(string[] aRuleIDs)
        {
            // Links the given rules to the current ID, which must already be assigned by a load or
            // a save.
            __Ruleset_AddAssociatedRules(aRuleIDs);
        }

        /// <summary>
        /// Adds the environment
        /// </summary>
        /// <param name="scope"> Scope</param>
        /// <param name="dictionary">Contents list</param>
        public void AddEnvironment(string scope, NameValueCollection dictionary)
        {
            // Throws if Rules is null, which is the case after the ID-and-name constructors until
            // GetRules or a load has run.
            if (_arules.Length > 0)
            {
                for (int i = 0; i < _arules.Length; i++)
                {
                    _arules[i].AddEnvironment(scope, dictionary);
                }
            }
        }

        #endregion

        #endregion

        #region Helpers

        #region Methods

        #region Get Rule Set

        // for a ruleset ID

        private void __RuleSet_load(long rulesetid)
        {
            ArrayList alist;
            string[] avalue;

            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            // The ID is set before the lookup, so it stays even when no row is found; the rules
            // are then read for that ID.
            _irulesetid = rulesetid;

            alist = refModule.GetRuleset(_irulesetid);

            // Fields are filled only when exactly one row comes back; with none or several, the
            // name and identifier keep their old values.
            if (alist.Count == 1)
            {
                avalue = (string[])alist[0];
                _srulesetname = avalue[1];
                _sidentifier = avalue[2];
            }

            // Gets the rules associated with the Rule Set
            __Ruleset_getrules();

        }

        // for a ruleset string
        private void __RuleSet_load(string identifier)
        {
            ArrayList alist;
            string[] avalue;

            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            // With no match the ID keeps its earlier value, and the rules below are read for that
            // ID.
            _sidentifier = identifier;

            alist = refModule.GetRuleset(_sidentifier);

            if (alist.Count == 1)
            {
                avalue = (string[])alist[0];
                // ToInt32 limits IDs read this way to the Int32 range, while the ID is a long and
                // other paths use ToInt64.
                _irulesetid = System.Convert.ToInt32(avalue[0]);
                _srulesetname = avalue[1];
                _sidentifier = avalue[2];
            }

            // Gets the rules associated with the Rule Set
            __Ruleset_getrules();

        }

        /// <summary>
        /// Gets the rules of the rule set
        /// </summary>
        private void __Ruleset_getrules()
        {

            // Row layout: [0] rule ID, [1] and [2] passed to the Rule constructor, [3] active flag
            // as text that Convert.ToBoolean can read.
            ArrayList alist;
            string[] avalue;

            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            alist = refModule.GetRulesForRuleset(_irulesetid);

            if (alist.Count > 0)
            {

                _arules = new Rule[alist.Count];

                for (int i = 0; i < alist.Count; i++)
                {
                    avalue = (string[])alist[i];
                    _arules[i] = new Rule(System.Convert.ToInt64(avalue[0]), avalue[1], avalue[2]);
                    // Each rule gets this set's request information so it can reach the store
                    // itself.
                    _arules[i].Initialize(m_RequestInfo);
                    _arules[i].SetActive(System.Convert.ToBoolean(avalue[3]));
                }

            }
            else
            {
                // An empty array rather than null, so callers can loop over Rules without a null
                // check.
                _arules = new Rule[0];
            }

            refModule = null;

        }

        /// <summary>
        /// Updates the rule
        /// </summary>
        /// <param name="aruleids">List of rule ids</param>
        /// <param name="aenabledruleids">List of enabled rule ids </param>
        private void __Ruleset_updaterules(string[] aruleids, string[] aenabledruleids)
        {

            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            // Both lists go to the store as given; which IDs count as enabled is decided there.
            refModule.AssociateRulestoRuleset(_irulesetid, aruleids, aenabledruleids);

            refModule = null;

        }


        #endregion

        #region Load

        private void __RuleSet_load(long rulesetid, string name)
        {

            _irulesetid = rulesetid;
            _srulesetname = name;

        }

        private void __RuleSet_load(long rulesetid, string name, string identifier)
        {

            _irulesetid = rulesetid;
            _srulesetname = name;
            _sidentifier = identifier;

        }

        #endregion

        #region Set

        private void __RuleSet_setname(string sname)
        {
            _srulesetname = sname;
        }

        #endregion

        #region Save

        /// <summary>
        /// Saves the rule set
        /// </summary>
        private void __RuleSet_save()
        {

            long rulesetid = 0;
            bool bexists = false;

            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            // The name check runs before the blank-name test, so the store is queried even for an
            // empty name; the current ID is passed along, most likely so the set does not match
            // itself.
            bexists = refModule.GetRuleSetByName(_srulesetname, _irulesetid);

            // do not save ruleset until it has a name
            if (_srulesetname.Trim().Length == 0)
            {
                throw new Exception(GetMessage("err ruleset need name"));    //need name
            }

            // do not save ruleset with the same name as another ruleset
            if (bexists)
            {
                throw new Exception(GetMessage("err ruleset exists"));  // name exists
            }

            // if ruleset exists, update it
            if (_irulesetid > 0)
            {
                // Only the name is sent on update, so a changed identifier is not stored; the
                // returned ID is not used.
                rulesetid = refModule.UpdateRuleSet(_irulesetid, _srulesetname);
            }

            // if ruleset needs to be created
            else
            {
                rulesetid = refModule.AddRuleSet(_srulesetname, _sidentifier);
                // The new ID is kept so later Save calls update this row rather than add another.
                this._irulesetid = rulesetid;
            }

            refModule = null;

        }

        /// <summary>
        /// Deletes the rule set
        /// </summary>
        private void __RuleSet_delete()
        {

            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            // Only positive IDs are sent for deletion; fields and Rules stay in memory afterwards.
            if (_irulesetid > 0)
            {
                refModule.DeleteRuleset(_irulesetid);
            }
            else
            {
                throw (new Exception("Not a valid ruleset id."));
            }

            refModule = null;

        }

        #endregion

        #region Additional Methods

        #region New: Update Request Information

        /// <summary>
        /// Updates the request information
        /// </summary>
        /// <param name="ri">Request Information</param>
        private void __RuleSet_updateri(EkRequestInformation ri)
        {
            m_RequestInfo = ri;
            // Called before any field is read, because ValidateRI may replace the object passed
            // in.
            EkRequestInformation.ValidateRI(ref m_RequestInfo);
            m_iCallerId = m_RequestInfo.CallerId;
            m_strSite = m_RequestInfo.SitePath;

            // Ensures the stored XML path ends in a slash, so names can be appended directly:
            // "xml" becomes "xml/", while "xml/" stays as it is.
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

        #region DAL: Update Rules

        /// <summary>
        /// Adds the associated rules
        /// </summary>
        /// <param name="aRuleIDs">Rule Id List</param>
        private void __Ruleset_AddAssociatedRules(string[] aRuleIDs)
        {

            EkModuleRW refModule = new EkModuleRW(m_RequestInfo);

            refModule.AddAssociatedRules(_irulesetid, aRuleIDs);

            refModule = null;

        }

        #endregion

        #region New Methods Session Messages

        /// <summary>
        /// Gets the text for the param passed
        /// </summary>
        /// <param name="strText">Name of the Parameter</param>
        /// <returns>Message</returns>
        private string GetMessage(string strText)
        {
            // The message helper is created on first use and then reused for later messages.
            if (m_refMsg == null)
            {
                m_refMsg = new EkMessageHelper(m_RequestInfo);
            }
            return (m_refMsg.GetMessage(strText));
        }

        #endregion

        #endregion

        #endregion

        #endregion

    }
}
