/*
 * Loads the embedded Script.xml resource once, in the static constructor, and serves named SQL
 * script templates from it. Every ScriptLogic script starts here.
 */
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;

namespace Jallavik.DbSync.Core.Script.Template
{
    internal static class SQLTemplate
    {
        private static readonly XElement _xelement;
        private static readonly string _loadedTemplate;

        static SQLTemplate()
        {
            _xelement = default(XElement);
            _loadedTemplate = string.Empty;
            Assembly assembly = Assembly.GetExecutingAssembly();
            using (StreamReader sr = new StreamReader(assembly.GetManifestResourceStream("Jallavik.DbSync.Core.Script.Template.Script.xml")))
            {
                _loadedTemplate = sr.ReadToEnd();
            }
            _xelement = XElement.Parse(_loadedTemplate);
        }

        internal static string Get(string templateName)
        {
            // Returns the CDATA text of the first Script element whose Name attribute matches. An
            // unknown name yields null, so .Value throws, and a first child that is not CDATA
            // makes the cast throw.
            return ((XCData)(from node in _xelement.Elements("Script") where (string)node.Attribute("Name") == templateName select node.FirstNode).FirstOrDefault<XNode>()).Value;
        }
    }
}
