/*
 * Holds one action produced by a rule: its name, a method string, ready output text such as a
 * script tag, and a table of named parameters. Rule.executeActions fills all four when it turns
 * action elements into Action objects.
 */
using System;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
namespace Jallavik.Cms.RulesEngine
{
	public class Action
	{
		private string _sactionname = "";
		
		private System.Collections.Hashtable _htParameters = new System.Collections.Hashtable();
		
		private string _soutput = "";

		private string _smethod = "";



		#region Properties

		public Action()
		{

		}
		public Action(string Action,string Output,string Method)
		{
			_sactionname = Action;
			_soutput = Output;
			_smethod = Method;
		}
		public string ActionName
		{
			get{ 
				return _sactionname;
			}
			set{
				_sactionname = value;
			}
		}
		
		public string Output
		{
			get{ 
				return _soutput;
			}
			set{
				_soutput = value;
			}
		}
		
		public string Method
		{
			get{ 
				return _smethod;
			}
			set{
				_smethod = value;
			}
		}
		
		/// <summary>
		/// Keys are parameter names such as id, cookie, message or url, and the values are strings.
		/// </summary>
		public System.Collections.Hashtable Parameters
		{
			get{
				return _htParameters;
			}
			set{
				_htParameters = value;
			}
		}


		#endregion

	}
}
