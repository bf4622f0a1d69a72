/*
 * Evaluates rules stored as XML. The predicate at /rule/condition/predicate is walked recursively
 * by evaluatePredicate, where every node yields a string, and its boolean result picks which
 * /rule/actions block is turned into Action objects. Values inside predicates can hold
 * $scope.name$ tokens, which ParamProcessor replaces from NameValueCollection scopes that callers
 * register with AddEnvironment. Rule also loads, adds and updates rules through the data layer,
 * and those calls need request information from Initialize or the matching constructor first.
 * IsAllowed separately maps a permission name to a flag in the site's permission table.
 */
using System;
using Jallavik.Cms;
using Jallavik.Cms.Site;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using System.Xml;
using System.Collections;


namespace Jallavik.Cms.RulesEngine
{
	/// <summary>
	/// Looks up a value by scope and name in the scope table it is given; that table is the same
	/// object the owning Rule fills.
	/// </summary>
	class EnvironmentManager{
		
		private System.Collections.Hashtable htEnv = new System.Collections.Hashtable();

		public EnvironmentManager(System.Collections.Hashtable htEnvironment){
			htEnv = htEnvironment;
		}

		public string getParam(string scope,string name)
		{
			return __EnvironmentManager_getParam(scope,name);
		}

		/// <summary>
		/// Returns an empty string both when the scope is not registered and when the scope lacks
		/// the name, so a missing value and an empty one look alike to callers. Scope keys are
		/// matched as stored, so a scope registered with capitals is not found by a lowercased
		/// lookup.
		/// </summary>
		private string __EnvironmentManager_getParam(string scope,string name){

			if(htEnv.ContainsKey(scope))
				{
				// AddEnvironment stores only NameValueCollection values, so this cast holds for
				// tables filled through it.
				System.Collections.Specialized.NameValueCollection htScope = (System.Collections.Specialized.NameValueCollection)htEnv[scope];
				if(htScope[name] != null){
					return htScope[name].ToString();
				}
				else{
					return "";
				}
			}
			else{
				return "";
			}
		}
	}


	class ParamProcessor{
		
		private System.Collections.Hashtable htEnv = new System.Collections.Hashtable();


		public ParamProcessor(System.Collections.Hashtable htEnvironment){
			htEnv = htEnvironment;
		}

		/// <summary>
		/// True when the text holds at least one pair of dollar signs, including an empty pair such
		/// as $$.
		/// </summary>
		public bool isComplexValue(string val){
			
			string sRegEx = @"\$(.*?)\$";
			System.Text.RegularExpressions.Match match = System.Text.RegularExpressions.Regex.Match(val, sRegEx);
			if(match.Success){
				return true;
			}else{
				return false;
			}
		}
		/// <summary>
		/// Replaces each $...$ token with its environment value. The text between the dollars is
		/// split at the first dot into a lowercased scope and a name; with no dot, or a leading
		/// dot, the whole text is the name and the scope is empty. For example "Hi $User.Name$"
		/// gives scope "user" and name "Name", and with user holding Name=Ann the result is "Hi
		/// Ann"; a token with no value becomes an empty string.
		/// </summary>
		public string interpolate(string val){
			
			string sTemp = val;
			string sRegEx = @"\$(.*?)\$";
			System.Text.RegularExpressions.MatchCollection match = System.Text.RegularExpressions.Regex.Matches(val, sRegEx);
			// Matches come from the original text, while Replace swaps every occurrence in sTemp,
			// so a token that appears twice is fully replaced on its first pass.
			for(int i = 0;i<match.Count;i++){
				string sExp = match[i].Value;
				string sScope ="";
				string sParam ="";
				string sTemp1 = sExp.Replace("$","");
				string sValue = sTemp1;
				int iIndex = sTemp1.IndexOf(".");
				if(iIndex > 0){
					sScope = sTemp1.Substring(0,iIndex);
					sScope = sScope.ToLower();
					// Takes everything after the dot: for "user.Name" the length is 9 and the dot
					// is at 4, so 4 characters are taken, giving "Name".
					sValue = sTemp1.Substring(iIndex+1,sTemp1.Length-1-iIndex);
				}
				EnvironmentManager oenv = new EnvironmentManager(htEnv);
				sParam = oenv.getParam(sScope,sValue);
				sTemp = sTemp.Replace(sExp,sParam);
			}
			return sTemp;
		}
	}



	/// <summary>
	/// Wraps one predicate element: its type attribute names the operator and its child nodes are
	/// the operands, read by position.
	/// </summary>
	class Predicate
	{

		private System.Xml.XmlNode _xdPredicate;

		public Predicate(System.Xml.XmlNode opredicate)
		{
			_xdPredicate = opredicate;
		}
		
		public System.Xml.XmlNodeList getArguments(){
			return __Predicate_getArguments();
		}

		private System.Xml.XmlNodeList __Predicate_getArguments(){
			System.Xml.XmlNodeList xnodes;
			if(_xdPredicate.ChildNodes != null)
				xnodes = _xdPredicate.ChildNodes;
			else
				xnodes = null;

			return xnodes;
		}

		public string getValue(){
			return __Predicate_getValue();
		}

		private string __Predicate_getValue(){
			return _xdPredicate.InnerXml;
		}

		public string getType(){
			return __Predicate_getType();
		}

		/// <summary>
		/// Needs a type attribute; without one GetNamedItem returns null and reading Value throws.
		/// </summary>
		private string __Predicate_getType(){
			return _xdPredicate.Attributes.GetNamedItem("type").Value;
		}

		public System.Xml.XmlNode getArgument(int i){
			return __Predicate_getArgument(i);
		}

		/// <summary>
		/// Returns null instead of throwing when i is past the last child; ChildNodes counts every
		/// child node, not only elements.
		/// </summary>
		private System.Xml.XmlNode __Predicate_getArgument(int i){
			System.Xml.XmlNodeList args = getArguments();
			System.Xml.XmlNode oargument = null;
			if(args != null && i < args.Count)
				oargument = args[i];

			return oargument;
		}

	}


	public class Rule
	{
		/// <summary>
		/// The parsed rule document; _xnRuleDoc is its document node, from which every XPath in
		/// this class starts, and both are set only by the two load methods.
		/// </summary>
		private System.Xml.XmlDocument _xdRuleDoc = new System.Xml.XmlDocument();
		private System.Xml.XmlNode _xnRuleDoc;

		private long _ruleid;

		/// <summary>
		/// Scopes for $scope.name$ tokens, keyed by scope name and filled by AddEnvironment; handed
		/// to ParamProcessor for each value predicate.
		/// </summary>
		private System.Collections.Hashtable htEnv = new System.Collections.Hashtable();
		
		private string _rulename = "";
		
		private string _rulexml = "";

		private bool _bactive;

		/// <summary>
		/// Actions built by executeActions; it starts empty and grows by one for each action built.
		/// </summary>
		private Action[] _aaction = new Action[0];

		/// <summary>
		/// Set by Initialize or the request-information constructor; loading by id, saving,
		/// IsAllowed and GetMessage all use it.
		/// </summary>
		private EkRequestInformation m_RequestInfo;

		private string m_strSite = "";

		private string m_strXmlPath = "";

		private long m_iCallerId ;

		private Jallavik.Cms.Common.EkMessageHelper m_refMsg;

		public long RuleID
		{
			get{ 
				return _ruleid;
			}
		}

		public string RuleName
		{
			get{
				return _rulename;
			}
		}
		
		public string RuleXML
		{
			get{
				return _rulexml;
			}
		}

		public bool Active
		{
			get{
				return _bactive;
			}
		}


		public Action[] Actions{
			get{
				return _aaction;
			}
		}
	
		public void load(string rules){
			__Rules_load(rules);
		}

		public void load(long ruleid){
			__Rules_load(ruleid);
		}

		public bool execute(){
			return __RulesEngine_execute();
		}

		public void executeActions(bool bcondition){
			__RulesEngine_executeActions(bcondition);
		}

		public string evaluatePredicate(System.Xml.XmlNode xnpredicate){
			return __RulesEngine_evaluatePredicate(xnpredicate);
		}

		/// <summary>
		/// Removing first avoids the exception Hashtable.Add throws for an existing key. Token
		/// lookups lowercase the scope, so register scopes in lower case.
		/// </summary>
		public void AddEnvironment(string scope,System.Collections.Specialized.NameValueCollection dictionary){
	
			if(htEnv.ContainsKey(scope)){
				htEnv.Remove(scope);
			}
			htEnv.Add(scope,dictionary);
		}

		/// <summary>
		/// Fetches the permission table for the object through EkSite and returns the flag named by
		/// PermissionType, compared without regard to case, so "Edit" and "EDIT" both read the Edit
		/// entry. An unlisted name gives false, and a missing table entry converts to false.
		/// Exceptions are passed to EkException.ThrowException.
		/// </summary>
		public bool IsAllowed(long ObjectId, int ObjectLanguage, string RequestType, string PermissionType, long CallerId)  
		{
			bool IsAllowed = false;
			EkSite site;
			System.Collections.Hashtable permissionData;
			
			try
			{

				site = new EkSite(m_RequestInfo);
				Microsoft.VisualBasic.Collection oUsed = null;
				permissionData = site.GetPermissions(ObjectId, ObjectLanguage, RequestType, ref oUsed);
				if (PermissionType.ToLower() == "add"){
					IsAllowed = Convert.ToBoolean(permissionData["Add"]);
				}else if (PermissionType.ToLower() == "edit"){
					IsAllowed = Convert.ToBoolean(permissionData["Edit"]);
				}else if (PermissionType.ToLower() == "delete"){
					IsAllowed = Convert.ToBoolean(permissionData["Delete"]);
				}else if (PermissionType.ToLower() == "restore"){
					IsAllowed = Convert.ToBoolean(permissionData["Restore"]);
				}else if (PermissionType.ToLower() == "readonly"){
					IsAllowed = Convert.ToBoolean(permissionData["ReadOnly"]);
				}else if (PermissionType.ToLower() == "readonlylib"){
					IsAllowed = Convert.ToBoolean(permissionData["ReadOnlyLib"]);
				}else if (PermissionType.ToLower() == "addtoimagelib"){
					IsAllowed = Convert.ToBoolean(permissionData["AddToImageLib"]);
				}else if (PermissionType.ToLower() == "addtofilelib"){
					IsAllowed = Convert.ToBoolean(permissionData["AddToFileLib"]);
				}else if (PermissionType.ToLower() == "addtohyperlinklib"){
					IsAllowed = Convert.ToBoolean(permissionData["AddToHyperlinkLib"]);
				}else if (PermissionType.ToLower() == "addtoquicklinklib"){
					IsAllowed = Convert.ToBoolean(permissionData["AddToQuicklinkLib"]);
				}else if (PermissionType.ToLowerInvariant() == "isloggedin"){
					IsAllowed = Convert.ToBoolean(permissionData["IsLoggedIn"]);
				}else if (PermissionType.ToLowerInvariant() == "isadmin"){
					IsAllowed = Convert.ToBoolean(permissionData["IsAdmin"]);
				}else if (PermissionType.ToLower() == "overwritelib"){
					IsAllowed = Convert.ToBoolean(permissionData["OverwriteLib"]);
				}else if (PermissionType.ToLower() == "addfolders"){
					IsAllowed = Convert.ToBoolean(permissionData["AddFolders"]);
				}else if (PermissionType.ToLower() == "editfolders"){
					IsAllowed = Convert.ToBoolean(permissionData["EditFolders"]);
				}else if (PermissionType.ToLower() == "deletefolders"){
					IsAllowed = Convert.ToBoolean(permissionData["DeleteFolders"]);
				}else if (PermissionType.ToLower() == "hashtables"){
					IsAllowed = Convert.ToBoolean(permissionData["HashTables"]);
				}else if (PermissionType.ToLower() == "transversefolder"){
					IsAllowed = Convert.ToBoolean(permissionData["TransverseFolder"]);
				}else if (PermissionType.ToLower() == "createtask"){
					IsAllowed = Convert.ToBoolean(permissionData["CreateTask"]);
				}else if (PermissionType.ToLower() == "redirecttask"){
					IsAllowed = Convert.ToBoolean(permissionData["RedirectTask"]);
				}else if (PermissionType.ToLower() == "destructtask"){
					IsAllowed = Convert.ToBoolean(permissionData["DestructTask"]);
				}else if (PermissionType.ToLower() == "collections"){
					IsAllowed = Convert.ToBoolean(permissionData["Collections"]);
				}else if (PermissionType.ToLower() == "editapprovals"){
					IsAllowed = Convert.ToBoolean(permissionData["EditApprovals"]);
				}else{
					IsAllowed = false;
				}
			}
			catch(Exception exc)
			{
				EkException.ThrowException(exc);
			}
			finally
			{
				site=null;
				permissionData=null;
			}
			return (IsAllowed);
		}

		public void SetActive(bool Active){
			__Rule_SetActive(Active);
		}

		public void SetName(string sRulename){
			__Rule_SetName( sRulename);
		}

		public void Initialize(EkRequestInformation RI){
			__Rule_updateRI(RI);
		}

		public void AddAndAssociate(long rulesetid){
			__Rule_AddAndAssociate( rulesetid);
		}

		public void UpdateXML(string sXML){
			__Rule_UpdateXML(sXML);
		}

		public void SetXML(string sXML){
			__Rule_SetXML(sXML);
		}

		#region Constructor

		public Rule(string rules)
		{
			__Rules_load(rules);
		}

		public Rule(string name,string rules)
		{
			_rulename = name;
			__Rules_load(rules);
		}
	
		/// <summary>
		/// With AddBlank true nothing is parsed, so the rule has no document until SetXML or
		/// UpdateXML loads one, and execute needs that document.
		/// </summary>
		public Rule(string name,string rules,bool AddBlank)
		{
			_rulename = name;
			if(!AddBlank)
				__Rules_load(rules);
		}

		public Rule(long ID,string name,string rules)
		{
			_rulename = name;
			_ruleid = ID;
			__Rules_load(rules);
		}

		public Rule()
		{
		}
		/// <summary>
		/// For rules that will be loaded by id or saved, since those calls need request
		/// information.
		/// </summary>
		public Rule(EkRequestInformation RI)
		{
			__Rule_updateRI(RI);
		}
		#endregion
		
		#region Property Implementation
		
		/// <summary>
		/// Parses first, so text that is not well-formed XML throws before RuleXML changes.
		/// </summary>
		private void __Rules_load(string rules){
			_xdRuleDoc.LoadXml(rules);
			_xnRuleDoc = _xdRuleDoc.SelectSingleNode("/");
			_rulexml = rules;
		}

		/// <summary>
		/// Reads the stored rule by id. The first entry of the returned list is a string array
		/// holding id, name and XML in that order, and these replace this rule's id, name and
		/// document.
		/// </summary>
		private void __Rules_load(long ruleid){
	
			string xmlDoc = "";

			System.Collections.ArrayList alOut;
			string[] arPublish;
			
			EkModuleRW oModuleRW = new EkModuleRW(m_RequestInfo);
			alOut = oModuleRW.GetRule(ruleid);
			arPublish = (string[] )(alOut[0]);
			xmlDoc =  arPublish[2].ToString();
			_ruleid = Convert.ToInt64(arPublish[0]);
			_rulename = arPublish[1];

			_xdRuleDoc.LoadXml(xmlDoc);
			_xnRuleDoc = _xdRuleDoc.SelectSingleNode("/");
			_rulexml = xmlDoc;

		}

		/// <summary>
		/// Evaluates the condition, builds the actions for the branch it selects and returns the
		/// condition. Convert.ToBoolean accepts the "True"/"False" and "true"/"false" strings that
		/// evaluatePredicate returns, but throws on other text such as a number from an arithmetic
		/// predicate.
		/// </summary>
		private bool __RulesEngine_execute(){
	
			System.Xml.XmlNode xcondition = _xnRuleDoc.SelectSingleNode("/rule/condition/predicate");
			bool mcondition = Convert.ToBoolean(evaluatePredicate(xcondition));

			executeActions(mcondition);

			return mcondition;
		}

		/// <summary>
		/// Takes the first /rule/actions element when the condition holds and the second when it
		/// does not, then turns each child action element into an Action by its type attribute.
		/// Types not listed are skipped, as are actions whose child count does not match. New
		/// actions are appended to what _aaction already holds, so a second call keeps the earlier
		/// ones.
		/// </summary>
		private void __RulesEngine_executeActions(bool bcondition){

			System.Xml.XmlNode oaction;
			System.Xml.XmlNodeList oactions = _xnRuleDoc.SelectNodes("/rule/actions");
			System.Xml.XmlNodeList oactions1,oactions2;

			Action[] aactions = new Action[0];

			if(bcondition){
				oactions1 = oactions[0].ChildNodes;
			} else{
				oactions1 =oactions[1].ChildNodes;
			} 
			for(int i=0;i<oactions1.Count;i++){
				

				oaction = oactions1[i];

				// Each action needs a type attribute; its children are parameter elements
				// identified by their name attribute.
				switch(oaction.Attributes.GetNamedItem("type").Value){
					case "show-content":
					{
						oactions2 = oaction.ChildNodes;
						if(oactions2!= null && oactions2.Count == 1){
							long id = 0;
							// If the single parameter is not named id, the action is still added,
							// with id 0.
							if(oactions2[0].Attributes.GetNamedItem("name").Value.ToLowerInvariant() == "id"){
								id = Convert.ToInt64(oactions2[0].InnerText);
							}
							
							// Arrays cannot grow, so the list is copied into one a slot longer and
							// the new action goes in the last slot; with two actions held, the new
							// one lands at index 2 and the length becomes 3.
							aactions = new Action[_aaction.Length + 1];
							_aaction.CopyTo(aactions,0);

							aactions[_aaction.Length] = new Action("show-content","","show-content");
							aactions[_aaction.Length].Parameters.Add("id",id.ToString());
							this._aaction = new Action[aactions.Length];
							aactions.CopyTo(this._aaction,0);
						}
					}
						break;
					case "set-cookie":
					{
						oactions2 = oaction.ChildNodes;
						// Expects exactly two parameters, cookie first and value second; a
						// misnamed one leaves its value empty but the action is still added.
						if(oactions2!= null && oactions2.Count == 2){
							string cookie = "";
							string value = "";
							if(oactions2[0].Attributes.GetNamedItem("name").Value.ToLower() == "cookie"){
								cookie = oactions2[0].InnerText;
							}
							if(oactions2[1].Attributes.GetNamedItem("name").Value.ToLower() == "value"){
								value = oactions2[1].InnerText;
							}

							aactions = new Action[_aaction.Length + 1];
							_aaction.CopyTo(aactions,0);

							aactions[_aaction.Length] = new Action("set-cookie","","set-cookie");
							aactions[_aaction.Length].Parameters.Add("cookie",cookie);
							aactions[_aaction.Length].Parameters.Add("value",value);

							_aaction = new Action[aactions.Length];
							aactions.CopyTo(_aaction,0);

						}
					}
						break;

					case "show-calendar":
					{
						oactions2 = oaction.ChildNodes;
						if(oactions2!= null && oactions2.Count == 1){
							long id = 0;
							if(oactions2[0].Attributes.GetNamedItem("name").Value.ToLowerInvariant() == "id"){
								id = Convert.ToInt64(oactions2[0].InnerText);
							}
							
							aactions = new Action[_aaction.Length + 1];
							_aaction.CopyTo(aactions,0);

							aactions[_aaction.Length] = new Action("show-calendar","","show-calendar");
							aactions[_aaction.Length].Parameters.Add("id",id.ToString());
							this._aaction = new Action[aactions.Length];
							aactions.CopyTo(this._aaction,0);
						}
					}
						break;

					case "popup-message":
					{
						oactions2 = oaction.ChildNodes;
						if(oactions2 != null && oactions2.Count == 1){
							string message = "";
							if(oactions2[0].Attributes.GetNamedItem("name").Value.ToLower() == "message"){
								message = oactions2[0].InnerText;
							}

							aactions = new Action[_aaction.Length + 1];
							_aaction.CopyTo(aactions,0);

							// Output is a script that shows the message in an alert, with the text
							// escaped by EncodeScriptString so it stays inside the quoted literal;
							// Parameters keeps the raw message.
							aactions[_aaction.Length] = new Action("popup-message","<script>alert('" + EncodeScriptString(message) + "');</script>","alert");
							aactions[_aaction.Length].Parameters.Add("message",message);

							_aaction = new Action[aactions.Length];
							aactions.CopyTo(_aaction,0);

						}
					}
						break;
					case "display-message":
					{
						oactions2 = oaction.ChildNodes;
						if(oactions2 != null && oactions2.Count == 1){
							string message = "";
							if(oactions2[0].Attributes.GetNamedItem("name").Value.ToLower() == "message"){
								message = oactions2[0].InnerText;
							}

							aactions = new Action[_aaction.Length + 1];
							_aaction.CopyTo(aactions,0);

							// Output here is the message text itself, with no script wrapper.
							aactions[_aaction.Length] = new Action("display-message",message,"display-message");
							aactions[_aaction.Length].Parameters.Add("message",message);

							_aaction = new Action[aactions.Length];
							aactions.CopyTo(_aaction,0);

						}
					}
						break;
					case "redirect-window":
					{
						oactions2 = oaction.ChildNodes;
						if(oactions2 != null && oactions2.Count == 1){
							string message = "";
							// The address is read from a parameter named message and stored under
							// the url key.
							if(oactions2[0].Attributes.GetNamedItem("name").Value.ToLower() == "message"){
								message = oactions2[0].InnerText;
							}

							aactions = new Action[_aaction.Length + 1];
							_aaction.CopyTo(aactions,0);

							// Output is a script that sets window.location.href to the escaped
							// address.
							aactions[_aaction.Length] = new Action("redirect-window","<script>window.location.href = '" + EncodeScriptString(message) + "';</script>","redirect-window");
							aactions[_aaction.Length].Parameters.Add("url",message);

							_aaction = new Action[aactions.Length];
							aactions.CopyTo(_aaction,0);

						}
					}
						break;
					case "popup-window":
					{
						oactions2 = oaction.ChildNodes;
						if(oactions2 != null && oactions2.Count == 1){
							string url = "";
							if(oactions2[0].Attributes.GetNamedItem("name").Value.ToLower() == "url"){
								url = oactions2[0].InnerText;
							}

							aactions = new Action[_aaction.Length + 1];
							_aaction.CopyTo(aactions,0);

							// Output opens the escaped URL with window.open, passing empty window
							// name and features.
							aactions[_aaction.Length] = new Action("popup-window","<script>window.open( '" + EncodeScriptString(url) + "', '', '' );</script>","popup-window");
							aactions[_aaction.Length].Parameters.Add("url",url);

							_aaction = new Action[aactions.Length];
							aactions.CopyTo(_aaction,0);

						}
					}
						break;
				}
			}
		}

		/// <summary>
		/// Evaluates one predicate node recursively and returns its result as a string: comparisons
		/// and logical operators yield boolean text, arithmetic yields decimal text, and value
		/// yields the node's inner XML with tokens replaced. Binary operators use children 0 and 1
		/// and ignore any more. An unknown type throws.
		/// </summary>
		private string __RulesEngine_evaluatePredicate(System.Xml.XmlNode xnpredicate){
	
			int i,j;
			decimal resultant,divisible=0;
			string result;
			bool mbool;
			string sValue;
			
			Predicate opredicate = new Predicate(xnpredicate);

			string type = opredicate.getType();
			System.Xml.XmlNodeList args = opredicate.getArguments();
			System.Xml.XmlNode warg,arg1,arg2,arg;

			switch(type)
			{
				// neq and eq compare the operand strings exactly, so "2" and "2.0" differ here,
				// while gt through lte convert both to decimal, where they are equal.
				case "neq":
					arg1 = opredicate.getArgument(0);
					arg2 = opredicate.getArgument(1);
					mbool = (evaluatePredicate(arg1) != evaluatePredicate(arg2));
					return mbool.ToString();
					
				case "eq":
					arg1 = opredicate.getArgument(0);
					arg2 = opredicate.getArgument(1);
					mbool = (evaluatePredicate(arg1) == evaluatePredicate(arg2));
					return mbool.ToString();

				case "gt":
					arg1 = opredicate.getArgument(0);
					arg2 = opredicate.getArgument(1);
					// Convert.ToDecimal parses with the current culture and throws on text that is
					// not a number, such as "True" from a nested comparison.
					mbool = (Convert.ToDecimal(evaluatePredicate(arg1)) > Convert.ToDecimal(evaluatePredicate(arg2)));
					return mbool.ToString();

				case "gte":
					arg1 = opredicate.getArgument(0);
					arg2 = opredicate.getArgument(1);
					mbool = (Convert.ToDecimal(evaluatePredicate(arg1)) >= Convert.ToDecimal(evaluatePredicate(arg2)));
					return mbool.ToString();

				case "lt":
					arg1 = opredicate.getArgument(0);
					arg2 = opredicate.getArgument(1);
					mbool = (Convert.ToDecimal(evaluatePredicate(arg1)) < Convert.ToDecimal(evaluatePredicate(arg2)));
					return mbool.ToString();

				case "lte":
					arg1 = opredicate.getArgument(0);
					arg2 = opredicate.getArgument(1);
					mbool = (Convert.ToDecimal(evaluatePredicate(arg1)) <= Convert.ToDecimal(evaluatePredicate(arg2)));
					return mbool.ToString();

				// Decimal arithmetic on the two operands: mod of 7 and 3 gives "1", plu of 2 and 3
				// gives "5".
				case "mod":
					arg1 = opredicate.getArgument(0);
					arg2 = opredicate.getArgument(1);
					resultant = (Convert.ToDecimal(evaluatePredicate(arg1)) % (Convert.ToDecimal(evaluatePredicate(arg2))));
					return resultant.ToString();

				case "plu":
					arg1 = opredicate.getArgument(0);
					arg2 = opredicate.getArgument(1);
					resultant = (Convert.ToDecimal(evaluatePredicate(arg1)) + (Convert.ToDecimal(evaluatePredicate(arg2))));
					return resultant.ToString();

				case "sub":
					arg1 = opredicate.getArgument(0);
					arg2 = opredicate.getArgument(1);
					resultant = (Convert.ToDecimal(evaluatePredicate(arg1)) - (Convert.ToDecimal(evaluatePredicate(arg2))));
					return resultant.ToString();

				case "div":
					arg1 = opredicate.getArgument(0);
					arg2 = opredicate.getArgument(1);
					resultant = Convert.ToDecimal(evaluatePredicate(arg1));
					divisible = Convert.ToDecimal(evaluatePredicate(arg2));
					// A zero divisor returns "0" instead of throwing DivideByZeroException; div of
					// 5 and 0 gives "0", div of 1 and 4 gives "0.25".
					if(divisible == 0)
						return "0";
					result = (resultant / divisible).ToString();
					return result;

				case "mul":
					arg1 = opredicate.getArgument(0);
					arg2 = opredicate.getArgument(1);
					resultant = (Convert.ToDecimal(evaluatePredicate(arg1)) * (Convert.ToDecimal(evaluatePredicate(arg2))));
					return resultant.ToString();

				// Stops at the first false operand and returns "true" only when every child is
				// true; no children gives "false". Each child must evaluate to boolean text.
				case "and":

					if(args.Count > 0){
						for(i = 0; i < args.Count; i++){
							warg = opredicate.getArgument(i);
							mbool = Convert.ToBoolean(evaluatePredicate(warg));
							if(mbool == false)
								return "false";
						}
						return "true";
					}
					else
						return "false";

				// Stops at the first true operand; with none true, or no children, it returns
				// "false".
				case "or":
					
					if(args.Count > 0){
						for(j = 0; j < args.Count; j++){
							warg = opredicate.getArgument(j);
							mbool = Convert.ToBoolean(evaluatePredicate(warg));
							if(mbool == true)
								return "true";
						}
						return "false";
					}
					else
						return "false";

				// Needs exactly one child; any other count returns "false" rather than negating.
				case "not":

					if(args.Count == 1){
						arg = opredicate.getArgument(0);
						mbool = Convert.ToBoolean(evaluatePredicate(arg));
						mbool= !mbool;
						return mbool.ToString();
					}
					else
						return "false";

				// Needs exactly one child node, usually its text. The inner XML is returned as is,
				// entity escapes included, or with tokens replaced when it has any: a value node
				// holding $form.age$, with form holding age=30, returns "30".
				case "value":
					if(args.Count == 1){
						sValue = opredicate.getValue();
						ParamProcessor pproc = new ParamProcessor(this.htEnv);
						if(pproc.isComplexValue(sValue)){
							sValue = pproc.interpolate(sValue);
						}
						return sValue;
					}
					else
						return "false";
				default:
					throw new System.Exception("");
			}
		}
		#endregion

		private void __Rule_SetActive(bool Active)
		{
			_bactive = Active;
		}

		private void __Rule_SetName(string sRulename)
		{
			_rulename = sRulename;
		}
		
		/// <summary>
		/// Passes the request information by reference to ValidateRI before caching its caller id,
		/// site path and XML path; the XML path gets a trailing slash when it lacks one, so "xml"
		/// becomes "xml/".
		/// </summary>
		private void __Rule_updateRI(EkRequestInformation RI)
		{
			m_RequestInfo = RI;
			EkRequestInformation.ValidateRI(ref m_RequestInfo);
			m_iCallerId = m_RequestInfo.CallerId;
			m_strSite = m_RequestInfo.SitePath;
			if (m_RequestInfo.XmlPath.Trim().EndsWith("/")){
				m_strXmlPath = m_RequestInfo.XmlPath;
			}else{
				m_strXmlPath = m_RequestInfo.XmlPath + "/";
			}
		}

		#region Workarea functions

		/// <summary>
		/// Throws with the "err rule exists" message when GetRuleByName reports a match for this
		/// name and id; otherwise stores the rule under the rule set and keeps the id the data
		/// layer returns.
		/// </summary>
		private void __Rule_AddAndAssociate(long rulesetid)
		{
			long lngResult =0;
			bool bRule = false;

			EkModuleRW oRuleRW = new EkModuleRW(this.m_RequestInfo);

			bRule = oRuleRW.GetRuleByName(this._rulename,this._ruleid);
			if(bRule){
				throw (new Exception(this.GetMessage("err rule exists")));
			}

			lngResult = oRuleRW.AddAndAssociateRule(rulesetid,this._rulename,this._rulexml);
			this._ruleid = lngResult;

			oRuleRW = null;
		}

		/// <summary>
		/// Reparses locally only; nothing is written to the data layer.
		/// </summary>
		private void __Rule_SetXML(string sXML){

			this.__Rules_load(sXML);
		}

		/// <summary>
		/// Runs the same name check as AddAndAssociate, writes the new XML for this id, then
		/// reparses it so RuleXML and the document match what was stored.
		/// </summary>
		private void __Rule_UpdateXML(string sXML)
		{
			EkModuleRW oModuleRW = new EkModuleRW(this.m_RequestInfo);
			
			bool bRuleExists = false;

			bRuleExists = oModuleRW.GetRuleByName(this._rulename,this._ruleid);
			if(bRuleExists){
				throw (new Exception(this.GetMessage("err rule exists")));
			}

			oModuleRW.UpdateRule(this._ruleid,this._rulename,sXML);
			this.__Rules_load(sXML);
			oModuleRW = null;
		}

		/// <summary>
		/// Creates the message helper on first use, so request information must be set before any
		/// message is needed.
		/// </summary>
		private string GetMessage(string strText)
		{
			if (this.m_refMsg == null){
				this.m_refMsg = new Jallavik.Cms.Common.EkMessageHelper(this.m_RequestInfo);
			}
			return this.m_refMsg.GetMessage(strText);
		}

		private static string EncodeScriptString(string value)
		{
			System.Text.StringBuilder sb = new System.Text.StringBuilder(value.Length);
			foreach(char c in value){
				switch(c){
					case '\\': sb.Append("\\\\"); break;
					case '\'': sb.Append("\\'"); break;
					case '"': sb.Append("\\\""); break;
					default:
						if(c < 0x20 || c == '<' || c == '>' || c == '&' || c == '\u2028' || c == '\u2029')
							sb.Append("\\u").Append(((int)c).ToString("x4"));
						else
							sb.Append(c);
						break;
				}
			}
			return sb.ToString();
		}

		#endregion
	}
}
