/*
 * Holds a rule template. Assigning XML splits the text into the template body returned by
 * TemplateString and an optional predicate or action element returned by Predicate.
 */
using System;

using Jallavik.Cms;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Common;
using System.Xml;

namespace Jallavik.Cms.RulesEngine
{
	public class Template
	{
		private XmlDocument _xtemplate;
		private string _sname = "";
		private string _sxml = "";
		private string _stemp = "";
		private string _spredicate = "";
		private long _iID;
		private EkEnumeration.RuleTemplateType _eruletype;

		public long ID 
		{ 
			get{
				return _iID;
			}
			set{
				_iID = value;
			}
		}
		public string Name 
		{
			get{
				return _sname;
			}
			set{
				_sname = value;
			}
		}

		public string XML 
		{
			get{
				return _sxml;
			}
			set{
				_sxml = value;
				_sxml = _sxml.Replace(Environment.NewLine," ");
				_sxml = _sxml.Replace("\n"," ");
				// Newlines become spaces first. Text starting with <template> is wrapped in a root
				// element so the template and a sibling predicate or action element parse as one
				// document, with a predicate taken over an action when both appear; any other text
				// is kept whole as the template.
				if(_sxml.Trim().ToLower().IndexOf("<template>") == 0){
					_xtemplate = new XmlDocument();
					_xtemplate.LoadXml(("<root>" + _sxml) + "</root>");
					_stemp = _xtemplate.SelectSingleNode("/root/template").InnerXml.Trim();
					if(_sxml.Trim().ToLower().IndexOf("<predicate type=") > 0){
						_spredicate = _xtemplate.SelectSingleNode("/root/predicate").OuterXml.Trim();
					}
					else if(_sxml.Trim().ToLower().IndexOf("<action type=") > 0){
						_spredicate = _xtemplate.SelectSingleNode("root/action").OuterXml.Trim();
					}
				}
				else{
					_stemp = _sxml;
				}
			}
		}

		public EkEnumeration.RuleTemplateType TemplateType
		{
			get{
				return _eruletype;
			}
			set{
				_eruletype = value;
			}

		}

		public string TemplateString 
		{
			get{
				return _stemp;
			}
		}

		public string Predicate
		{
			get{
				return _spredicate;
			}
		}

	}
}
