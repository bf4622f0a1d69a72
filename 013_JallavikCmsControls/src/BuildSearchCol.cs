namespace Jallavik.Cms.Controls
{
    using System;
    using System.Collections;

    /// <summary>
    /// Design-time builder of an index search's parameters (IndexSearch's SearchParmXML): the
    /// fields of a smart form configuration, one per line as "XPath" (each keeps its data and
    /// search type); OK gives back the fields still listed.
    /// </summary>
    public class BuildSearchCol : ValueDialog
    {
        private Hashtable _fields = new Hashtable();

        public BuildSearchCol()
            : base("Index search fields", string.Empty, 0)
        {
            ValueBox.Multiline = true;
        }

        /// <summary>False when no smart form configuration is named.</summary>
        public bool Init(long xmlConfigId, int languageId)
        {
            LanguageBox.Value = Math.Max(0, languageId);
            return xmlConfigId > 0;
        }

        public void LoadXPaths(Hashtable fields)
        {
            _fields = fields ?? new Hashtable();
            ArrayList paths = new ArrayList();
            foreach (DictionaryEntry entry in _fields)
            {
                Hashtable field = entry.Value as Hashtable;
                paths.Add(field != null ? Convert.ToString(field["XPath"]) : Convert.ToString(entry.Key));
            }
            ValueBox.Text = string.Join(Environment.NewLine, (string[])paths.ToArray(typeof(string)));
        }

        public Hashtable GetXPath()
        {
            Hashtable kept = new Hashtable();
            ArrayList listed = new ArrayList(ValueBox.Text.Split(new string[] { Environment.NewLine, "\n" }, StringSplitOptions.RemoveEmptyEntries));
            foreach (DictionaryEntry entry in _fields)
            {
                Hashtable field = entry.Value as Hashtable;
                if (listed.Contains(field != null ? Convert.ToString(field["XPath"]) : Convert.ToString(entry.Key)))
                {
                    kept.Add(entry.Key, entry.Value);
                }
            }
            return kept;
        }
    }
}
