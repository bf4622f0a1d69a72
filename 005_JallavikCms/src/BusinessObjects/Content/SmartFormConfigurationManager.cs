/*
 * Business object for smart form configurations: adding, updating, deleting and reading them, and
 * keeping each configuration's XML search index settings in step with its field list. Writes go
 * through EkContent with the data packed into a keyed Microsoft.VisualBasic.Collection, reads go
 * through a lazily created SmartFormConfigurationDal, and index settings go through EkXmlIndexing.
 * Add and Update both end with UpdateXmlIndex, which parses the saved field list and stores or
 * clears the indexed fields under the configuration id. Reads through the DAL throw
 * InvalidObjectException if RequestInformation was never set.
 */
namespace Jallavik.Cms.BusinessObjects.Content
{
    using Jallavik.Cms;
    using Jallavik.Cms.BusinessObjects.Settings.DataIO;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Settings;
    using System;
    using System.Collections.Generic;
    using System.Xml;
    using System.Xml.XPath;

    internal class SmartFormConfigurationManager : CmsBusinessObject, ISmartFormConfigurationManager
    {
        /// <summary>
        /// Created on first use by the SmartFormConfigurationManagerDal property and then reused
        /// for the life of this object.
        /// </summary>
        private SmartFormConfigurationDal _smartFormConfigurationManagerDal;

        public SmartFormConfigurationManager() 
        {
        }

        public SmartFormConfigurationManager(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Checking RequestInformation here rather than in the constructor lets a manager built
        /// without it have it assigned before first use; once the DAL exists, a later change to
        /// RequestInformation does not reach it.
        /// </summary>
        private SmartFormConfigurationDal SmartFormConfigurationManagerDal
        {
            get
            {
                if (_smartFormConfigurationManagerDal == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }

                    _smartFormConfigurationManagerDal = new SmartFormConfigurationDal(RequestInformation);
                }
                return _smartFormConfigurationManagerDal;
            }
        }

        /// <summary>
        /// Adds smart form configuration item to database.
        /// </summary>
        /// <param name="smartFormConfigurationData">Smart form configuration data.</param>
        /// <returns>Updated smart form configuration data.</returns>
        public SmartFormConfigurationData Add(SmartFormConfigurationData smartFormConfigurationData)
        {
            Log.WriteStartMethod();
            try
            {
                ValidateDataObject(smartFormConfigurationData);
                var content = new EkContent(RequestInformation);
                // The id returned by AddXmlConfiguration is written back onto the passed object,
                // and UpdateXmlIndex keys the index settings by that id, so the index step must
                // follow the add.
                smartFormConfigurationData.Id = content.AddXmlConfiguration(CopySmartFormConfigurationDataToCollection(smartFormConfigurationData));
                UpdateXmlIndex(smartFormConfigurationData);
                // Returns the same instance it was given, now carrying its new id.
                return smartFormConfigurationData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Update the SmartForm configuration 
        /// </summary>
        /// <param name="smartFormConfigurationData">Data to update.</param>
        public SmartFormConfigurationData Update(SmartFormConfigurationData smartFormConfigurationData)
        {
            Log.WriteStartMethod();
            try
            {
                ValidateDataObject(smartFormConfigurationData);
                // The packed collection includes data.Id under CollectionID along with every other
                // configuration field.
                new EkContent(RequestInformation).UpdateXmlConfiguration(CopySmartFormConfigurationDataToCollection(smartFormConfigurationData));
                // The index is rewritten from the marked fields, and cleared when none are marked.
                UpdateXmlIndex(smartFormConfigurationData);
                return smartFormConfigurationData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Remove a SmartForm configuration item from the database.
        /// </summary>
        /// <param name="id">SmartForm configuration id to remove.</param>
        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                var content = new EkContent(RequestInformation);
                // Index settings are removed before the configuration itself, so if the index
                // deletion throws, the configuration is left in place.
                new EkXmlIndexing(RequestInformation).DeleteXmlIndexConfig(id);
                content.DeleteXmlConfiguration(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Returns a SmartForm configuration item by id.
        /// </summary>
        /// <param name="id">SmartForm configuration id.</param>
        /// <returns>Requested smart form configuration data.</returns>
        public SmartFormConfigurationData GetItem(long id)
        {
            Log.WriteStartMethod();
            try
            {
                // Builds an id-equality filter and reuses GetList, returning the first match or
                // null when none exists.
                SmartFormConfigurationCriteria criteria = new SmartFormConfigurationCriteria();
                criteria.AddFilter(SmartFormConfigurationProperty.Id, CriteriaFilterOperator.EqualTo, id);
                List<SmartFormConfigurationData> responseData = GetList(criteria);
                if (responseData.Count > 0)
                {
                    return responseData[0];
                }
                return null;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Returns a data list of smart form configurations.  Used to browse for available smart form configurations to use.
        /// </summary>
        /// <param name="criteria">Criteria used to sort, page and filer SmartForm.</param>
        /// <returns>Requested smart form configuration list.</returns>
        public List<SmartFormConfigurationData> GetList(SmartFormConfigurationCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                // Filtering, sorting and paging are left entirely to the DAL.
                List<SmartFormConfigurationData> responseData = SmartFormConfigurationManagerDal.GetList(criteria);
                return responseData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Returns a data list of smart form configurations.  Used to browse for available smart form configurations to use.
        /// </summary>
        /// <param name="criteria">Criteria used to sort, page and filer SmartForm.</param>
        /// <returns>Requested smart form configuration list.</returns>
        List<SmartFormConfigurationData> ISmartFormConfigurationManager.GetListRef(ref SmartFormConfigurationCriteria criteria)
        {
            // Explicit interface member for callers that pass criteria by reference; the reference
            // is never reassigned, so it behaves exactly like GetList.
            return GetList(criteria);
        }

        public List<SmartFormIndexFieldData> GetXmlSearchFieldData(long id)
        {
            Log.WriteStartMethod();
            // Starts as an empty list; if reading or converting throws, the exception still
            // propagates after the end-of-method log entry.
            var responseData = new List<SmartFormIndexFieldData>();
            try
            {
                var collection = new EkXmlIndexing(RequestInformation).GetXMLIndexConfig(id);
                responseData = ConvertCollectionToXmlSearchFieldData(collection);
            }
            finally
            {
                Log.WriteEndMethod();
            }
            return responseData;
        }

        /// <summary>
        /// Copies a smart form configuration data object to a collection to save.
        /// </summary>
        /// <param name="data">Data to convert to a collection.</param>
        /// <returns>A data collection.</returns>
        private Microsoft.VisualBasic.Collection CopySmartFormConfigurationDataToCollection(SmartFormConfigurationData data)
        {
            // Each pair is value then key, because Microsoft.VisualBasic.Collection.Add takes the
            // item first and the key second. EditXslt, SaveXslt, XmlNameSpace and XmlAdvConfig are
            // always sent as empty strings; every other key takes its value from the data object.
            return new Microsoft.VisualBasic.Collection
            { 
                { data.Id, "CollectionID" }, 
                { data.SmartformTitle, "CollectionTitle" }, 
                { data.SmartformDescription, "CollectionDescription" }, 
                { "", "EditXslt" }, 
                { "", "SaveXslt" }, 
                { data.Xslt1, "Xslt1" }, 
                { data.Xslt2, "Xslt2" }, 
                { data.Xslt3, "Xslt3" }, 
                { data.Xslt4, "Xslt4" }, 
                { data.Xslt5, "Xslt5" }, 
                { data.DefaultXslt, "DefaultXslt" }, 
                { data.XmlSchema, "XmlSchema" }, 
                { "", "XmlNameSpace" }, 
                { "", "XmlAdvConfig" }, 
                { data.PhysicalPath, "PhysicalPath" }, 
                { data.LogicalPath, "LogicalPath" },
                { data.Type, "Type" }, 
                { data.SecondType, "SecondType" },
                { data.FieldList, "FieldList" }, 
                { data.PackageXslt, "PackageXslt" }
            };
        }

        /// <summary>
        /// Converts a collection of data to SmartFormIndexFieldData.
        /// </summary>
        /// <param name="collection">Data to convert.</param>
        /// <returns>List of SmartFormIndexFieldData.</returns>
        private List<SmartFormIndexFieldData> ConvertCollectionToXmlSearchFieldData(Microsoft.VisualBasic.Collection collection)
        {
            // Each element of the collection is itself a keyed Collection describing one indexed
            // field, read through the keys ID, xpath, type, style and a nested labels collection.
            List<SmartFormIndexFieldData> xmlIndexFieldData = new List<SmartFormIndexFieldData>();
            foreach (Microsoft.VisualBasic.Collection col in collection)
            {
                SmartFormIndexFieldData indexData = new SmartFormIndexFieldData();
                long id = 0;
                // TryParse leaves the id at 0 when the stored value is not a number, so a value
                // such as "abc" gives 0.
                long.TryParse(col["ID"].ToString(), out id);
                indexData.Id = id;
                indexData.XPath = col["xpath"].ToString();
                indexData.DataType = col["type"].ToString();
                int style = 0;
                // Style falls back to 0 the same way and becomes the search display type.
                int.TryParse(col["style"].ToString(), out style);
                indexData.XmlSearchDisplayType = style;
                indexData.Labels = new List<SmartFormIndexFieldLabel>();
                Microsoft.VisualBasic.Collection labels = (Microsoft.VisualBasic.Collection)col["labels"];
                List<SmartFormIndexFieldLabel> indexLabels = new List<SmartFormIndexFieldLabel>();
                // A missing or empty labels collection leaves the field with an empty label list
                // rather than null.
                if (labels != null && labels.Count > 0)
                {
                    foreach (Microsoft.VisualBasic.Collection lab in labels)
                    {
                        SmartFormIndexFieldLabel itemLabel = new SmartFormIndexFieldLabel();
                        int language = 0;
                        // Each label carries a language id, parsed with 0 as the fallback, and its
                        // text.
                        int.TryParse(lab["ContentLanguage"].ToString(), out language);
                        itemLabel.Language = language;
                        itemLabel.Label = lab["label"].ToString();
                        indexLabels.Add(itemLabel);
                    }
                }
                indexData.Labels = indexLabels;
                xmlIndexFieldData.Add(indexData);
            }
            return xmlIndexFieldData;
        }

        /// <summary>
        /// Go through field list from the SmartForm configuration and find the Xml search fields
        /// Once found save them to the jallavikXmlIndex table
        /// </summary>
        /// <param name="data"></param>
        private void UpdateXmlIndex(SmartFormConfigurationData data)
        {
            // An empty or null field list clears the index configuration.
            if (!string.IsNullOrEmpty(data.FieldList))
            {
                XmlDocument doc = new XmlDocument();
                // A null XmlResolver stops the parser from fetching external entities or DTDs
                // referenced by the field list.
                doc.XmlResolver = null;
                // LoadXml throws XmlException for a malformed field list; when called from Add,
                // the configuration has already been saved by then.
                doc.LoadXml(data.FieldList);
                // Only field elements directly under a root fieldlist element are considered, each
                // one a candidate index entry.
                XPathNodeIterator nodeIterator = doc.CreateNavigator().Select("/fieldlist/field");
                if (nodeIterator != null)
                {
                    Microsoft.VisualBasic.Collection collection = new Microsoft.VisualBasic.Collection();
                    while (nodeIterator.MoveNext())
                    {
                        bool indexed = false;
                        // A field is indexed only if its indexed attribute parses as true;
                        // bool.TryParse ignores case, so "True" counts while a missing attribute
                        // or "yes" does not.
                        if (bool.TryParse(nodeIterator.Current.GetAttribute("indexed", string.Empty), out indexed) && indexed)
                        {
                            string xPath = nodeIterator.Current.GetAttribute("xpath", string.Empty);
                            // Types are lower-cased so the switch below matches regardless of the
                            // case used in the field list.
                            string dataType = nodeIterator.Current.GetAttribute("datatype", string.Empty).ToLower();
                            string baseType = nodeIterator.Current.GetAttribute("basetype", string.Empty).ToLower();
                            // The label is the text content of the field element.
                            string label = nodeIterator.Current.Value;
                            string type = string.Empty;
                            // Maps the data type to one of the index types string, boolean, date,
                            // selection, decimal, integer or nonnegativeinteger, or clears indexed
                            // for types kept out of the index. For example "decnum2" gives
                            // decimal, "choice" gives selection, and an unlisted type gives
                            // decimal when its basetype is number and string otherwise.
                            switch (dataType)
                            {
                                // anytype is indexed as string only for HTML content; any other
                                // base type drops the field.
                                case "anytype":
                                    if (baseType == "html")
                                    {
                                        type = "string";
                                    }
                                    else
                                    {
                                        indexed = false;
                                    }
                                    break;
                                // Untyped and binary content is never indexed.
                                case "anysimpletype":
                                case "base64binary":
                                case "hexbinary":
                                    indexed = false;
                                    break;
                                case "anyuri":
                                    type = "string";
                                    break;
                                case "string":
                                case "boolean":
                                case "date":
                                case "selection":
                                    type = dataType;
                                    break;
                                case "choice":
                                    type = "selection";
                                    break;
                                case "decimal":
                                case "float":
                                case "decnum2":
                                case "decnum":
                                case "double":
                                    type = "decimal";
                                    break;
                                case "byte":
                                case "int":
                                case "integer":
                                case "long":
                                case "negativeinteger":
                                case "nonpositiveinteger":
                                case "positiveinteger":
                                case "short":
                                case "unsignedbyte":
                                case "unsignedint":
                                case "unsignedlong":
                                case "unsignedshort":
                                case "percent":
                                    type = "integer";
                                    break;
                                case "nonnegativeinteger":
                                case "nonnegint":
                                case "nonneg":
                                    type = "nonnegativeinteger";
                                    break;
                                case "password":
                                case "textarea":
                                    type = "string";
                                    break;
                                case "custom":
                                    if (baseType == "number")
                                    {
                                        type = "decimal";
                                    }
                                    else
                                    {
                                        type = "string";
                                    }
                                    break;
                                default:
                                    if (baseType == "number")
                                    {
                                        type = "decimal";
                                    }
                                    else
                                    {
                                        type = "string";
                                    }
                                    break;
                            }
                            if (indexed == true)
                            {
                                // Each entry records the field's xpath, mapped type, a style of 0,
                                // the label and the request's content language.
                                Microsoft.VisualBasic.Collection collCount = new Microsoft.VisualBasic.Collection();
                                collCount.Add(xPath, "xpath");
                                collCount.Add(type, "type");
                                collCount.Add("0", "style");
                                collCount.Add(label, "label");
                                collCount.Add(RequestInformation.ContentLanguage, "ContentLanguage");
                                // Entries are keyed by xpath, so when two fields share an xpath
                                // only the first is kept; Collection keys ignore case and a second
                                // Add with the same key would throw.
                                if (!collection.Contains(xPath))
                                {
                                    collection.Add(collCount, xPath);
                                }
                            }
                        }
                    }
                    // SetXmlIndexConfig receives the whole collected set at once, keyed by the
                    // configuration id assigned earlier.
                    if (collection.Count > 0)
                    {
                        new EkXmlIndexing(RequestInformation).SetXmlIndexConfig(data.Id, collection);
                    }
                    else
                    {
                        new EkXmlIndexing(RequestInformation).DeleteXmlIndexConfig(data.Id);
                    }
                }
            }
            else
            {
                new EkXmlIndexing(RequestInformation).DeleteXmlIndexConfig(data.Id);
            }
        }
    }
}
