/*
 * Loads page-builder settings from ~/PageBuilder.config and caches the parsed object. GetConfig
 * looks in the request's item bag, then the ASP.NET cache, then the CMS context cache. On a miss
 * it parses the XML into size types, field groups and CSS includes, then stores the result back.
 * Every error is swallowed, and when nothing with at least one size comes out, the built-in
 * defaults are returned. getVal and getAttr turn missing or unconvertible attributes into
 * caller-supplied defaults.
 */
using System;
using System.Web;
using System.Xml;
using System.Web.Caching;

namespace Jallavik.Cms.PageBuilder
{
    [Serializable]
    public class PageBuilderConfigReader
    {
        /// <summary>
        /// Fallback used by GetConfig: dragging enabled and three enabled sizes for pixels, em and
        /// percent, built fresh on every call.
        /// </summary>
        private static PageBuilderConfiguration defaults()
        {
            return new PageBuilderConfiguration() {
                                                ResizeDraggingEnabled = true,
                                                Sizes = 
                                                {                                                                                    
                                                    new SizeType()
                                                    {
                                                        Name = "Pixels",
                                                        Label = "New Width:",
                                                        UnitType = Units.pixels,
                                                        Enabled = true,
                                                        DropZoneClass = ""
                                                    },
                                                    new SizeType() 
                                                    {
                                                        Name = "Em",
                                                        Label = "New Width:",
                                                        UnitType = Units.em,
                                                        Enabled = true,
                                                        DropZoneClass = ""
                                                    },
                                                    new SizeType()
                                                    {
                                                        Name = "Percent",
                                                        Label = "New Width:",
                                                        UnitType = Units.percent,
                                                        Enabled = true,
                                                        DropZoneClass = ""
                                                    }
                                                }
                                                    
                                             };
        }
        public static PageBuilderConfiguration GetConfig()
        { 
            String configKey = "PBConfigOptions";
            PageBuilderConfiguration result = null;

            try
            {
                // This runs before the null checks below, so with no current HTTP context it
                // throws, the outer catch absorbs it and the defaults come back.
                String configPath = HttpContext.Current.Server.MapPath("~/PageBuilder.config");

                // Request items are checked first, so repeated calls within one request skip the
                // cache lookups.
                if (HttpContext.Current != null) result = HttpContext.Current.Items[configKey] as PageBuilderConfiguration;
                if (result == null && HttpContext.Current != null && HttpContext.Current.Cache != null) result = HttpContext.Current.Cache[configKey] as PageBuilderConfiguration;
                // Last lookup, matching the store used for saving when the ASP.NET cache is
                // unavailable.
                if (result == null) result = Jallavik.Cms.Context.Cache.Get(configKey) as PageBuilderConfiguration;

                if (result == null)
                {
                    XmlDocument config = new XmlDocument();
                    // With no resolver, external DTDs or entities that the file references are not
                    // fetched.
                    config.XmlResolver = null;
                    config.Load(configPath);
                    // Assigned before parsing, so if a later step throws, any sizes already added
                    // survive and are returned.
                    result = new PageBuilderConfiguration();
                    result.ResizeDraggingEnabled = getVal<Boolean>(config, "/PageBuilderConfiguration", "ResizeDraggingEnabled", true);


                    XmlNodeList sizeNodes = config.SelectNodes("/PageBuilderConfiguration/Sizes/SizeType");
                    foreach (XmlNode sizeNode in sizeNodes)
                    { 
                        SizeType psize = new SizeType();
                        psize.Enabled = getAttr<Boolean>(sizeNode, "Enabled", true);
                        // A missing or unconvertible EnumVal gives 3, which is cast to Units as
                        // is.
                        psize.UnitType = (Units)getAttr<int>(sizeNode, "EnumVal", 3);
                        psize.Label = getAttr<String>(sizeNode, "Label", "Custom");
                        psize.Name = getAttr<String>(sizeNode, "Name", "");
                        psize.DropZoneClass = getAttr<String>(sizeNode, "DropZoneClass", "");
                        psize.DropZoneOuterClass = getAttr<String>(sizeNode, "DropZoneOuterClass", "");
                        psize.ColumnClass = getAttr<String>(sizeNode, "ColumnClass", "");

                        // A size without a Name is dropped together with its groups and CSS
                        // includes.
                        if (!String.IsNullOrEmpty(psize.Name))
                        {
                            var groups = sizeNode.SelectNodes("Group");
                            foreach (XmlNode group in groups)
                            { 
                                var fGroup = new FieldGroup();
                                fGroup.Name = getAttr<String>(group, "Name", null);
                                fGroup.Label = getAttr<String>(group, "Label", null);
                                // A group is kept only if it has both a Name and a Label;
                                // otherwise its fields are never read.
                                if (!String.IsNullOrEmpty(fGroup.Name) && !String.IsNullOrEmpty(fGroup.Label))
                                {
                                    var fields = group.ChildNodes;
                                    // ChildNodes also yields text and comment nodes. Their names
                                    // never equal DropDown, so they, like any other element type,
                                    // produce no field.
                                    foreach (XmlNode fnode in fields)
                                    {
                                        IField f = null;
                                        if (fnode.Name == "DropDown")
                                        {
                                            var dd = new DropDown();
                                            var classes = fnode.ChildNodes;
                                            foreach (XmlNode cssClassNode in classes)
                                            {
                                                // Skips whitespace and comment nodes so each
                                                // CssClass comes from a real element.
                                                if (cssClassNode.NodeType != XmlNodeType.Element) continue;
                                                CssClass cssClass = new CssClass();
                                                cssClass.Class = getAttr<String>(cssClassNode, "ClassName", "");
                                                cssClass.Label = getAttr<String>(cssClassNode, "Label", "");
                                                dd.Classes.Add(cssClass);
                                            }
                                            f = dd;
                                        }

                                        if (f != null)
                                        {
                                            f.Name = getAttr<String>(fnode, "Name", "");
                                            f.Label = getAttr<String>(fnode, "Label", "");
                                            // If only one of Name and Label is given, it fills the
                                            // other: Label="Theme" with no Name gives both
                                            // "Theme". With neither, the field is still added with
                                            // empty strings.
                                            if (String.IsNullOrEmpty(f.Name) && !String.IsNullOrEmpty(f.Label)) f.Name = f.Label;
                                            if (!String.IsNullOrEmpty(f.Name) && String.IsNullOrEmpty(f.Label)) f.Label = f.Name;
                                            fGroup.Fields.Add(f);
                                        }
                                    }

                                    psize.Groups.Add(fGroup);
                                }
                            }

                            var cssIncludes = sizeNode.SelectNodes("CssInclude");
                            foreach (XmlNode cssInclude in cssIncludes)
                            {
                                String cssPath = getAttr<String>(cssInclude, "Path", null);
                                // Only non-empty Path values are kept, in document order.
                                if (!String.IsNullOrEmpty(cssPath)) psize.CssFiles.Add(cssPath);
                            }

                            result.Sizes.Add(psize);
                        }
                    }

                    // Failures while caching are ignored, so the parsed result is still returned
                    // even if it could not be stored.
                    try
                    {
                        if (HttpContext.Current != null) HttpContext.Current.Items[configKey] = result;
                        // The CacheDependency on the file evicts the entry when PageBuilder.config
                        // changes, forcing a re-parse; Cache.Add leaves any entry already under
                        // this key in place.
                        if (HttpContext.Current != null && HttpContext.Current.Cache != null)
                            HttpContext.Current.Cache.Add(configKey, result, new CacheDependency(configPath), System.Web.Caching.Cache.NoAbsoluteExpiration, System.Web.Caching.Cache.NoSlidingExpiration, CacheItemPriority.AboveNormal, null);
                        else
                            Jallavik.Cms.Context.Cache.Put(configKey, result, new CacheDependency(configPath));
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            catch (Exception)
            {
            }

            // Defaults replace a null result or one with no sizes, for example a file whose
            // SizeType elements all lack a Name.
            if (result == null || result.Sizes == null || result.Sizes.Count == 0) return defaults();
            return result;
        }

        /// <summary>
        /// Reads an attribute from the first node matching XPath; a null document or no match
        /// yields DefaultVal.
        /// </summary>
        private static T getVal<T>(XmlDocument doc, String XPath, String AttrName, T DefaultVal)
        {
            if (doc == null) return DefaultVal;
            XmlNode node = doc.SelectSingleNode(XPath);
            return getAttr<T>(node, AttrName, DefaultVal);
        }

        /// <summary>
        /// Converts with Convert.ChangeType under the current culture. A missing node or attribute,
        /// or a failed conversion such as Enabled="yes" to Boolean, returns DefaultVal; "true" or
        /// "False" parse.
        /// </summary>
        private static T getAttr<T>(XmlNode xnode, String AttrName, T DefaultVal)
        {
            T result = default(T);
            if (xnode == null) return DefaultVal;
            XmlAttribute attr = xnode.Attributes[AttrName];
            if (attr == null) return DefaultVal;
            String value = attr.Value;
            try
            {
                result = (T)Convert.ChangeType(value, typeof(T));
            }
            catch (Exception)
            {
                return DefaultVal;
            }
            return result;
        }
    }
}
