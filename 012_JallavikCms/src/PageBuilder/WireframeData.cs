/*
 * Holds a wireframe's id, path and template in public fields and renders them as text.
 */
using System;


namespace Jallavik.Cms.PageBuilder
{
    [Serializable]
    public class WireframeData
    {

        public long ID;
        public string Path;
        public TemplateData Template;

        /// <summary>
        /// ID = 5 and Path "a/b" give "&lt;WireframeData&gt; { ID = 5, Path = "a/b", Template = ...
        /// }", with the Template part coming from Template.ToString(); a null Path prints as empty
        /// quotes.
        /// </summary>
        public override string ToString()
        {
            return "<WireframeData> { "
                + "ID = "
                + this.ID.ToString()
                + ", "
                + "Path = \""
                + this.Path
                + "\", "
                + "Template = "
                + this.Template.ToString()
                + " }";

        }
    }
}
