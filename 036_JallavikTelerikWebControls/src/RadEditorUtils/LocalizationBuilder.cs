/*
 * Builds a script that defines a localization object of texts read from XML files, and keeps the
 * same texts in its hashtable for server-side lookup. The constructor does all the work. It
 * normalizes the language and picks the object's name, then writes the script prologue and loads
 * the editor's or dialog's files through a cache keyed by file path. Last, it writes a line that
 * restores any earlier window.loc. ToString returns the bare script, and ToScriptString wraps it
 * in a script element.
 */
using System;
using System.Xml;
using System.Collections;
using System.Web;
using System.Text;
using System.Collections.Generic;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	internal class LocalizationBuilder : DictionaryBase
	{
		string _language;
		string _path = ".";
		string _localizationObjectId;
		LocalizationType _type;
		HttpRequest _request;
		RadEditor _editor;
		StringBuilder _jsBuilder = new StringBuilder();
		string _dialogName;

		public string LocalizationObjectId
		{
			get { return _localizationObjectId; }
		}

		private LocalizationBuilder(string language, LocalizationType type, string dialogName, string path, HttpRequest request, RadEditor editor)
		{
			// Folders use hyphens and the object name uses underscores. For example, "en_US" is
			// looked up in folder en-US and produces the object localization_en_US.
			_language = language.Replace("_", "-");
			_type = type;
			_dialogName = dialogName;
			_path = path;
			_editor = editor;
			_request = request;
			// Both calls read the fields set above, so they must stay last.
			_localizationObjectId = CreateLocalizationName();
			CreateLocalizationObject();
		}

		/// <summary>
		/// Dialog constructor. Paths are mapped through the request, so the request must not be
		/// null, and the base path is ".".
		/// </summary>
		public LocalizationBuilder(string language, LocalizationType type, string dialogName, HttpRequest request) : this(language, type, dialogName, ".", request, null){}
		/// <summary>
		/// Editor constructor. Paths are mapped through the editor, so the editor must not be null,
		/// and no dialog file is used.
		/// </summary>
		public LocalizationBuilder(string language, string path, RadEditor editor) : this(language, LocalizationType.Editor, string.Empty, path, null, editor){}

		public override string ToString()
		{
			return _jsBuilder.ToString();
		}

		public string ToScriptString()
		{
			return string.Format(@"<script type=""text/javascript"">/*<![CDATA[*/{0}/*]]>*/</script>", _jsBuilder.ToString());
		}

		/// <summary>
		/// Returns null for an id that no loaded file contained.
		/// </summary>
		public string this[string key]
		{
			get { return InnerHashtable[key] as string; }
		}

		private void CreateLocalizationObject() 
		{
			string objectDefinition = 
@"{
	showText : function(textName)
    {
        document.write(this[textName]);
    }

    , showSpacedText : function(textName)
    {
        document.write(this[textName].replace(/([^ ])/g, ""$1 ""));
    }

    , getText : function(textName)
    {
        return this[textName];
    }

    , setAttribute : function(id, attr, textName)
    {
        var str = this[textName];
        var elem = document.getElementById(id);
        if (elem)
        {
            elem.setAttribute(attr, str);
        }
    }
};";
			// Each entry line assigns through the global loc, so any earlier window.loc is held in
			// RadELoc while the entries are written. The final line puts the earlier object back,
			// leaving the new object reachable by its own global name.
			_jsBuilder.Append("window.RadELoc = null;\n");
			_jsBuilder.Append("if (window.loc) { RadELoc = window.loc; }\n");
			_jsBuilder.AppendFormat("window.loc = {0} = {1}", _localizationObjectId, objectDefinition);

			if (_type == LocalizationType.Editor)
			{
				// Main.xml loads before Modules.xml, so an id found in both ends with the
				// Modules.xml text, both in the hashtable and in the script.
				ProcessLocalizationFiles(new string[] {"Main.xml", "Modules.xml"});
			}
			else if (_type == LocalizationType.Dialog)
			{
				ProcessLocalizationFiles(new string[] {"DialogMain.xml", _dialogName});
			}
			_jsBuilder.Append("if (RadELoc) { window.loc = RadELoc; }");
		}

		private void ProcessLocalizationFiles(string[] fileNames)
		{
			if (fileNames == null)
			{
				return;
			}

			for (int i = 0; i < fileNames.Length; i++)
			{
				string jsPath = getMappedFileName(fileNames[i]);
                // The cache key holds the mapped file path, so each language and path is cached
                // separately.
                Dictionary<string, string> storedValues = Jallavik.Cms.Context.Cache.Get("urn:Jallavik.LocalizationEditor:" + jsPath) as Dictionary<string, string>;
				if (null == storedValues)
				{
					// A missing file or malformed XML yields null, and null is not cached, so the
					// file is read again on the next build.
					XmlDocument xmlLocalization = CreateLocalizationFromFile(jsPath);
					storedValues = ProcessLocalizationXml(xmlLocalization);
					if (null != storedValues)
                        Jallavik.Cms.Context.Cache.Put("urn:Jallavik.LocalizationEditor:" + jsPath, storedValues);
				}
				LoadFromDictionary(storedValues);
			}
		}

		private string getMappedFileName(string fileName)
		{
			// The .xml check ignores case. With path "." and language en-US, "Dialog1" maps to
			// ./Localization/en-US/Dialog1.xml.
			if ((fileName ?? "").Length == 0) 
			{
				return null;
			}
			if (!fileName.ToLower().EndsWith(".xml"))
			{
				fileName += ".xml";
			}
			string localizationFile = String.Format("{0}/Localization/{1}/{2}", _path, _language, fileName);
			return MapPath(localizationFile);
		}

		private XmlDocument CreateLocalizationFromFile(string fileName)
		{
			if ((fileName ?? "").Length == 0)
			{
				return null;
			}
			XmlDocument xmlLocalization = new XmlDocument();
			try
			{
				xmlLocalization.Load(fileName);
				return xmlLocalization;
			}
			catch (Exception)
			{
				return null;
			}
		}

		private string MapPath(string url)
		{
			if (_editor != null)
			{
				return _editor.MapPath(url);
			}
			else
			{
				return _request.MapPath(url);
			}
		}

		private Dictionary<string, string> ProcessLocalizationXml(XmlDocument xmlLocalization)
		{
			if (xmlLocalization == null)
			{
				return null;
			}
			XmlNodeList nodeList = xmlLocalization.DocumentElement.ChildNodes;
			XmlNode node;
			string id;
			Dictionary<string, string> values = new Dictionary<string, string>();
			for (int i = 0; i < nodeList.Count; i++)
			{
				node = nodeList[i];
				id = string.Empty;
				// Child nodes with no attributes, such as comments or text, make Attributes null,
				// so they are skipped.
				XmlAttribute attr = node.Attributes == null ? null : node.Attributes["id"];
				if (attr != null)
				{
					id = attr.Value;
				}
				if (string.Empty != id)
				{
					// Dictionary.Add throws ArgumentException on a repeated id, so a file with
					// duplicate ids fails here.
					values.Add(id, node.InnerText);
				}
			}
			return values;
		}

		private void LoadFromDictionary(Dictionary<string, string> storedValues)
		{
			if (storedValues == null)
			{
				return;
			}
			foreach (KeyValuePair<string, string> value in storedValues)
			{
				// The indexer overwrites, so a key repeated in a later file replaces the earlier
				// value instead of throwing.
				InnerHashtable[value.Key] = value.Value;
				// Keys and values are written inside double quotes, escaped for a script string.
				_jsBuilder.AppendFormat(@"loc[""{0}""] = ""{1}"";", EscapeScriptString(value.Key), EscapeScriptString(value.Value));
			}
		}

		/// <summary>
		/// U+2028 and U+2029 are escaped because JavaScript treats them as line terminators.
		/// Backslashes are replaced first so the added ones are not doubled. A null stays null and
		/// is then formatted as an empty string.
		/// </summary>
		private static string EscapeScriptString(string text)
		{
			if (text == null)
			{
				return text;
			}
			return text.Replace("\\", "\\\\").Replace("\"", "\\\"").Replace("\r", "\\r").Replace("\n", "\\n").Replace("\u2028", "\\u2028").Replace("\u2029", "\\u2029");
		}

		private string CreateLocalizationName()
		{
			if (_type == LocalizationType.Editor)
			{
				return string.Format("localization_{0}", _language.Replace("-", "_"));
			}
			else
			{
				return "localization";
			}
		}
	}
}
