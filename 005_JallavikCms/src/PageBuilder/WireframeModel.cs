/*
 * Keeps wireframe rows, each a path tied to one template, and their links to widget types in step
 * with the template store. Create and Update write through TemplateModel first and then to the
 * wireframes table, where new ids are drawn from cms_getnexttableid in the same SQL batch as the
 * insert. Remove demotes the template to subtype None, clears widget type links and deletes the
 * row. The Find methods read wireframe rows and attach each template via TemplateModel.FindByID.
 * Linked widget types get localized names and descriptions from per-widget .resources files, with
 * the file check and the loaded ResourceManager both cached per widget type and language.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Data.SqlClient;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using static Jallavik.Cms.Common.EkEnumeration;
using Jallavik.Cms.Content;
using Jallavik.Cms.Widget;
using System.Resources;
using Jallavik.Cms.BusinessObjects.Localization;
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.PageBuilder
{
    /// <summary>
    /// Manipulate Wireframe data in the database.
    /// </summary>
	public class WireframeModel : BaseDataModel, IWireframeModel
    {
		#region Private Properties

		/// <summary>
		/// This table name is concatenated into the Find queries; the Create, Update and Remove
		/// statements spell the table out themselves.
		/// </summary>
		private const string _table = "wireframes";

		/// <summary>
		/// Created on first use by EkContentInstance; here it is used only for the folder template
		/// lookup.
		/// </summary>
		private EkContent _ekContentInstance;

        /// <summary>
        /// Requires RequestInformation before first access and throws InvalidObjectException
        /// otherwise; afterwards the same instance is returned on every access.
        /// </summary>
        private EkContent EkContentInstance
        {
            get
            {
                if (_ekContentInstance == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new Jallavik.Cms.Common.InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _ekContentInstance = new EkContent(RequestInformation);
                }
                return _ekContentInstance;
            }
        }

        private string widgetPath = string.Empty;
        /// <summary>
        /// Maps the configured widgets path to a physical folder once. An empty result is not kept,
        /// so the mapping is retried on the next access.
        /// </summary>
        private string WidgetPath
        {
            get
            {
                if (string.IsNullOrEmpty(this.widgetPath))
                {
                    this.widgetPath = Jallavik.Cms.Common.EkFunctions.TellaraMapPath(RequestInformation.WidgetsPath);
                }
                return this.widgetPath;
            }
        }

        #endregion // Private Properties

        #region Methods

        #region Create

        /// <summary>
        /// Creates new instance in database.
        /// </summary>
        public WireframeData Create(string path, string thumbnailfile, string description, long masterlayoutid)
        {
            // Master layout variant: creates a Page template with subtype MasterLayout linked to
            // masterlayoutid, then a wireframe row pointing at it. Returns the filled
            // WireframeData, or an empty one when the template id comes back as 0.
            var dataItem = new WireframeData();
            var model = new TemplateModel();
            // With no thumbnail given, one is rendered from the master layout page and its file
            // name, such as MasterLayout_42.jpg for id 42, is stored on the template. An empty
            // name comes back when no image directory is set.
            if (string.IsNullOrEmpty(thumbnailfile))
            {
                thumbnailfile = model.GenerateThumbnail(masterlayoutid);
            }

            var template = model.Create(path, TemplateType.Page, TemplateSubType.MasterLayout, 
                thumbnailfile, description, masterlayoutid);

            // An id of 0 from the template store is treated as a duplicate: a warning goes to the
            // event log and the caller gets a WireframeData with unset fields, and no row is
            // inserted.
            if(template.Id == 0)
            {
                EkException.WriteToEventLog("Template already exists. " + template.ToString(), 
                    System.Diagnostics.EventLogEntryType.Warning);

                return dataItem;
            }
		    
            using (CreateConnection())
            {
                using (var command = CreateDbCommand())
                {
                    // One batch first runs cms_getnexttableid to draw the next id for the
                    // wireframes table into @rowid, then inserts using that id, so the id and the
                    // row come from a single round trip.
                    command.CommandText = "EXEC cms_getnexttableid 'wireframes', @newvalue = @rowid output;";
                    command.CommandText += "INSERT INTO wireframes (id, path, template_id) VALUES (@rowid, @path, @template_id);";
                    command.Parameters.Add("@path", System.Data.SqlDbType.NVarChar, 256).Value = path;
                    command.Parameters.Add("@template_id", System.Data.SqlDbType.BigInt).Value = template.Id;
                    // @rowid must be an output parameter, because its value is read back after
                    // execution as the new wireframe id.
                    command.Parameters.Add("@rowid", System.Data.SqlDbType.BigInt).Direction = System.Data.ParameterDirection.Output;
                    command.ExecuteNonQuery();
                    dataItem.ID = (long)command.Parameters["@rowid"].Value;
                    dataItem.Path = path;
                    dataItem.Template = template;
                }
            }
            return dataItem;
            
        }

        /// <summary>
        /// Defaults the template name to empty and creates a plain wireframe template.
        /// </summary>
        public WireframeData Create(string path, string thumbnailfile, string description)
        {
            return this.Create(path, thumbnailfile, description, string.Empty);
        }

        public WireframeData Create(string path, string thumbnailfile, string description, 
                                    string templatename)
        {
            // Wireframe variant: the template gets subtype Wireframe and no master layout, and no
            // thumbnail is generated when thumbnailfile is empty.
            var dataItem = new WireframeData();

            var model = new TemplateModel();
            var template = model.Create(path, TemplateType.Page, TemplateSubType.Wireframe, 
                thumbnailfile, description, templatename);

            if (template.Id == 0)
            {
                EkException.WriteToEventLog("Template already exists. " + template.ToString(),
                    System.Diagnostics.EventLogEntryType.Warning);

                return dataItem;
            }

            using (CreateConnection())
            {
                using (var command = CreateDbCommand())
                {
                    // Unlike the master layout variant, this batch inserts only when no row
                    // already pairs this path with this template. Otherwise @rowid is set to the
                    // existing row's id, so repeating the call returns the same wireframe id.
                    command.CommandText = "IF NOT EXISTS(SELECT * FROM wireframes WHERE path=@path and template_id=@template_id) BEGIN ";
                    command.CommandText += " EXEC cms_getnexttableid 'wireframes', @newvalue = @rowid output;";
                    command.CommandText += " INSERT INTO wireframes (id, path, template_id) VALUES (@rowid, @path, @template_id);";
                    command.CommandText += " END ";
                    command.CommandText += " ELSE ";
                    command.CommandText += " Select @rowid = id from wireframes where path=@path and template_id=@template_id;";
                    command.Parameters.Add("@path", System.Data.SqlDbType.NVarChar, 256).Value = path;
                    command.Parameters.Add("@template_id", System.Data.SqlDbType.BigInt).Value = template.Id;
                    command.Parameters.Add("@rowid", System.Data.SqlDbType.BigInt).Direction = System.Data.ParameterDirection.Output;
                    command.ExecuteNonQuery();
                    dataItem.ID = (long)command.Parameters["@rowid"].Value;
                    dataItem.Path = path;
                    dataItem.Template = template;
                }
            }
            return dataItem;
        }

        /// <summary>
        /// Supplies an empty template name and defers to the next overload.
        /// </summary>
        public WireframeData Create(string path, long templateId, string thumbnailfile, string description)
        {
            return this.Create(path, templateId, thumbnailfile, description, string.Empty);
        }

        public WireframeData Create(string path, long templateId, string thumbnailfile, 
                                    string description, string templatename)
        {
            // Turns an existing template into a wireframe. The template found by templateId gets
            // the new file name, description, thumbnail and name, is forced to Page and Wireframe,
            // and is saved before the wireframe row is inserted.
            var model = new TemplateModel();
            var dataItem = new WireframeData();

            var template = model.FindByID(templateId);
            template.FileName = path;
            template.Description = description;
            template.Thumbnail = thumbnailfile;
            template.TemplateName = templatename;

            template.SubType = TemplateSubType.Wireframe;
            template.Type = TemplateType.Page;

            // The template is saved first, so a failure in the insert below leaves an updated
            // template with no wireframe row.
            model.Update(template);

            using (CreateConnection())
            {
                using (var command = CreateDbCommand())
                {
                    // No existence check is made here, so each call inserts a new row for the
                    // template.
                    command.CommandText = "EXEC cms_getnexttableid 'wireframes', @newvalue = @rowid output;";
                    command.CommandText += "INSERT INTO wireframes (id, path, template_id) VALUES (@rowid, @path, @template_id);";
                    command.Parameters.Add("@path", System.Data.SqlDbType.NVarChar, 256).Value = path;
                    command.Parameters.Add("@template_id", System.Data.SqlDbType.BigInt).Value = template.Id;
                    command.Parameters.Add("@rowid", System.Data.SqlDbType.BigInt).Direction = System.Data.ParameterDirection.Output;
                    command.ExecuteNonQuery();
                    dataItem.ID = (long)command.Parameters["@rowid"].Value;
                    dataItem.Path = path;
                    dataItem.Template = template;
                }
            }
            return dataItem;
        }
        #endregion  //Create

        /// <summary>
        /// Updates records in database.
        /// </summary>
        /// <param name="wireframe"></param>
        public void Update(WireframeData wireframe)
        {
            // Only the path column of the wireframe row changes and its template id stays. The
            // attached TemplateData is then saved as a whole through TemplateModel.
            using (CreateConnection())
            {
                using (var command = CreateDbCommand())
                {
                    command.CommandText = "UPDATE wireframes SET path = @path WHERE id = @id";
                    command.Parameters.Add("@id", System.Data.SqlDbType.BigInt).Value = wireframe.ID;
                    command.Parameters.Add("@path", System.Data.SqlDbType.NVarChar, 255).Value = wireframe.Path;
                    command.ExecuteNonQuery();
                }
            }
            var model = new TemplateModel();
            model.Update(wireframe.Template);
        }

		/// <summary>
		/// Deletes records that have the passed in id.
		/// </summary>
		/// <param name="id"></param>
		public bool Remove(long id) 
        {
            // Removal runs in this order. First the template is kept but its subtype is set to
            // None, so FindByFolderID no longer lists it. Then the widget type links are deleted,
            // and finally the row itself. Returns true only when the delete touched a row.
            var model = new TemplateModel();
            var wireframe = FindByID(id);
            wireframe.Template.SubType = TemplateSubType.None;
            model.Update(wireframe.Template);

            // remove all widget type associations
            RemoveAllWidgetTypeAssociations(id);

			using (CreateConnection())
			{
				using (var command = CreateDbCommand())
				{
					command.CommandText = "DELETE FROM wireframes WHERE id = @id;";
					command.Parameters.Add("@id", System.Data.SqlDbType.BigInt).Value = id;
                    var returnValue = (command.ExecuteNonQuery() > 0); 
					return returnValue;
				}
			}
		}

        /// <summary>
        /// Retrieve WireframeData instance that contains the wireframe with the given id.
        /// </summary>
        /// <param name="id">Id of the desired WireframeData.</param>
        /// <returns>WireframeData with the given Id.</returns>
        public WireframeData FindByID(long id)
        {
            // Null when no row has this id; otherwise the row's path is read and its template is
            // resolved through TemplateModel.
            WireframeData returnValue = null;

            using (CreateConnection())
            {
                using (var command = CreateDbCommand())
                {
                    command.CommandText = "SELECT path, template_id FROM " + _table + " WHERE id = @id;";
                    command.Parameters.Add("@id", System.Data.SqlDbType.BigInt).Value = id;

                    var resultReader = command.ExecuteReader();
                    try
                    {
                        if (resultReader.Read())
                        {
                            returnValue = new WireframeData();
                            returnValue.ID = id;
                            returnValue.Path = resultReader.GetString(resultReader.GetOrdinal("path"));
                            returnValue.Template = new TemplateModel().FindByID(resultReader.GetInt64(resultReader.GetOrdinal("template_id")));
                        }
                    }
                    finally
                    {
                        resultReader.Close();
                    }
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Retrieve WireframeData instance that contains the wireframe belonging to a specific page.
        /// </summary>
        /// <param name="pageId">Id of the desired page.</param>
        /// <returns>WireframeData with the given Id.</returns>
        public WireframeData FindByPageID(long pageId)
        {
            // Joins content to wireframes on template_id, so a page maps to the wireframe of the
            // template it is assigned. Only the first match is returned, or null when that
            // template has no wireframe.
            WireframeData returnValue = null;

            using (CreateConnection())
            {
                using (var command = CreateDbCommand())
                {
                    command.CommandText = "SELECT path, id, " + _table + ".template_id FROM " + _table + ", content WHERE content.content_id = @pageId AND content.template_id = " + _table + ".template_id;";
                    command.Parameters.Add("@pageId", System.Data.SqlDbType.BigInt).Value = pageId;

                    var resultReader = command.ExecuteReader();
                    try
                    {
                        if (resultReader.Read())
                        {
                            returnValue = new WireframeData();
                            returnValue.ID = resultReader.GetInt64(resultReader.GetOrdinal("id"));
                            returnValue.Path = resultReader.GetString(resultReader.GetOrdinal("path"));
                            returnValue.Template = new TemplateModel().FindByID(resultReader.GetInt64(resultReader.GetOrdinal("template_id")));
                        }
                    }
                    finally
                    {
                        resultReader.Close();
                    }
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Retrieve WireframeData instance that uses the given templateId.
        /// </summary>
        /// <param name="templateId">Id of the desired WireframeData.</param>
        /// <returns>WireframeData with the given templateId.</returns>
        public WireframeData FindByTemplateID(long templateId)
        {
            // Only the first row is used if several wireframes share the template. The template is
            // looked up by the given id rather than read from the row.
            WireframeData returnValue = null;

            using (CreateConnection())
            {
                using (var command = CreateDbCommand())
                {
                    command.CommandText = "SELECT path, id FROM " + _table + " WHERE template_id = @templateId;";
                    command.Parameters.Add("@templateId", System.Data.SqlDbType.BigInt).Value = templateId;

                    var resultReader = command.ExecuteReader();
                    try
                    {
                        if (resultReader.Read())
                        {
                            returnValue = new WireframeData();
                            returnValue.ID = resultReader.GetInt64(resultReader.GetOrdinal("id"));
                            returnValue.Path = resultReader.GetString(resultReader.GetOrdinal("path"));
                            returnValue.Template = new TemplateModel().FindByID(templateId);
                        }
                    }
                    finally
                    {
                        resultReader.Close();
                    }
                }
            }

            return returnValue;
        }

        /// <summary>
        /// All wireframes.
        /// </summary>
        /// <returns>All wireframes.</returns>
        public WireframeData[] FindAll()
        {
            // Each row triggers a separate TemplateModel.FindByID while the reader is open; an
            // empty table yields an empty array.
            var workingList = new List<WireframeData>();
            using (CreateConnection())
            {
                using (var command = CreateDbCommand())
                {
                    command.CommandText = "SELECT id, path, template_id FROM " + _table + ";";

                    var resultReader = command.ExecuteReader();
                    try
                    {
                        while (resultReader.Read())
                        {
                            var dataItem = new WireframeData();
                            dataItem.ID = resultReader.GetInt64(resultReader.GetOrdinal("id"));
                            dataItem.Path = resultReader.GetString(resultReader.GetOrdinal("path"));
                            dataItem.Template = new TemplateModel().FindByID(resultReader.GetInt64(resultReader.GetOrdinal("template_id")));
                            workingList.Add(dataItem);
                        }
                    }
                    finally
                    {
                        resultReader.Close();
                    }
                }
            }
            return workingList.ToArray();
        }

        /// <summary>
        /// All wireframes within a folder.
        /// </summary>
        /// <param name="folderId"></param>
        public WireframeData[] FindByFolderID(long folderId)
        {
            // Only the folder's enabled templates are considered, and of those only the Wireframe
            // and MasterLayout subtypes. A qualifying template with no wireframe row adds a null
            // entry, since FindByTemplateID returns null for it.
            var allTemplates = EkContentInstance.GetEnabledTemplatesByFolder(folderId);
            var workingList = new List<WireframeData>();
            foreach (var template in allTemplates)
            {
                if (template.SubType == TemplateSubType.Wireframe || template.SubType == TemplateSubType.MasterLayout)
                {
                    var wireframe = FindByTemplateID(template.Id);
                    workingList.Add(wireframe);
                }
            }
            return workingList.ToArray();
        }

        public void AddWidgetTypeAssociation(long wireframeId, long widgetTypeId)
        {
            using (CreateConnection())
            {
                using (var command = CreateDbCommand())
                {
                    // string.Format with an empty argument array leaves the text unchanged because
                    // it has no placeholders. No check for an existing pair is made, but
                    // GetAssociatedWidgetTypes uses DISTINCT, so a repeated pair is listed once.
                    command.CommandText = string.Format(
                        "INSERT INTO wireframe_to_widget_type (wireframe_id, widget_type_id) VALUES (@wireframeId, @widgetTypeId)", 
                        new object[0]);

                    command.Parameters.Add("@wireframeId", System.Data.SqlDbType.BigInt).Value = wireframeId;
                    command.Parameters.Add("@widgetTypeId", System.Data.SqlDbType.BigInt).Value = widgetTypeId;

                    command.ExecuteNonQuery();
                }
            }
        }

        public void RemoveWidgetTypeAssociation(long wireframeId, long widgetTypeId)
        {
            using (CreateConnection())
            {
                using (var command = CreateDbCommand())
                {
                    // Deletes the link for this exact pair, and does nothing when no such link
                    // exists.
                    command.CommandText = string.Format(
                        "DELETE FROM wireframe_to_widget_type WHERE wireframe_id = @wireframeId AND widget_type_id = @widgetTypeId;",
                        new object[0]);

                    command.Parameters.Add("@wireframeId", System.Data.SqlDbType.BigInt).Value = wireframeId;
                    command.Parameters.Add("@widgetTypeId", System.Data.SqlDbType.BigInt).Value = widgetTypeId;

                    command.ExecuteNonQuery();
                }
            }
        }

        public void RemoveAllWidgetTypeAssociations(long wireframeId)
        {
            using (CreateConnection())
            {
                using (var command = CreateDbCommand())
                {
                    // Deletes every widget type link of the wireframe; Remove calls this before
                    // deleting the wireframe row.
                    command.CommandText = string.Format(
                        "DELETE FROM wireframe_to_widget_type WHERE wireframe_id = @wireframeId;",
                        new object[0]);

                    command.Parameters.Add("@wireframeId", System.Data.SqlDbType.BigInt).Value = wireframeId;

                    command.ExecuteNonQuery();
                }
            }
        }

        public WidgetTypeData[] GetAssociatedWidgetTypes(long wireframeId)
        {
            // Returns the linked widget types ordered by title; an unknown or unlinked wireframe
            // yields an empty array.
            var workingList = new List<WidgetTypeData>();
            using (CreateConnection())
            {
                using (var command = CreateDbCommand())
                {
                    command.CommandText = 
                        "SELECT DISTINCT id, title, button_text, control_url, settings, active " +
                        "FROM widget_types " +
                        "JOIN wireframe_to_widget_type ON wireframe_to_widget_type.widget_type_id = widget_types.id " +
                        "WHERE wireframe_to_widget_type.wireframe_id = @wireframeId " +
                        "order by title";
                    command.Parameters.Add("@wireframeId", System.Data.SqlDbType.BigInt).Value = wireframeId;

                    var resultReader = command.ExecuteReader();
                    try
                    {
                        while (resultReader.Read())
                        {
                            var dataItem = new WidgetTypeData();
                            dataItem.ID = resultReader.GetInt64(resultReader.GetOrdinal("id"));
                            dataItem.Title = resultReader.GetString(resultReader.GetOrdinal("title"));
                            dataItem.ControlURL = resultReader.GetString(resultReader.GetOrdinal("control_url"));
                            dataItem.Settings = resultReader.GetString(resultReader.GetOrdinal("settings"));
                            dataItem.ButtonText = resultReader.GetString(resultReader.GetOrdinal("button_text"));
                            dataItem.Active = resultReader.GetBoolean(resultReader.GetOrdinal("active"));
                            // Localization runs once per row. The first call also resolves the
                            // current locale, which this model then keeps.
                            dataItem.LocalizedName = this.GetLocalizedName(dataItem);
                            dataItem.LocalizedDescription = this.GetLocalizedDescription(dataItem);
                            workingList.Add(dataItem);
                        }
                    }
                    finally
                    {
                        resultReader.Close();
                    }
                }
            }
            return workingList.ToArray();
        }

        #endregion // Methods

        #region Private Methods

        /// <summary>
        /// Uses the widget's name resource and falls back to ButtonText when it is missing or
        /// empty.
        /// </summary>
        private string GetLocalizedName(WidgetTypeData widgetType)
        {
            string localizedName = this.GetWidgetResourceString(widgetType, "name");
            if (string.IsNullOrEmpty(localizedName))
            {
                localizedName = widgetType.ButtonText;
            }
            return localizedName;
        }

        /// <summary>
        /// The description also falls back to ButtonText, not to any description field.
        /// </summary>
        private string GetLocalizedDescription(WidgetTypeData widgetType)
        {
            string localizedDescription = this.GetWidgetResourceString(widgetType, "description");
            if (string.IsNullOrEmpty(localizedDescription))
            {
                localizedDescription = widgetType.ButtonText;
            }
            return localizedDescription;
        }

        /// <summary>
        /// Returns an empty string when the widget has no resource file for the current language. A
        /// missing key makes GetString return null, which the callers' IsNullOrEmpty checks also
        /// catch.
        /// </summary>
        private string GetWidgetResourceString(WidgetTypeData widgetType, string resource)
        {
            string returnValue = "";
            var rm = this.GetWidgetResources(widgetType);
            if (rm != null)
            {
                returnValue = (string) rm.GetString(resource);   
            }
            return returnValue;
        }

        /// <summary>
        /// Unknown is the zero value, so a cache lookup that yields the enum's default is treated
        /// as not yet checked.
        /// </summary>
        private enum ResourceFileExistance
        {
            Unknown = 0, Exists = 1, DoesNotExist = 2
        }

        private ResourceManager GetWidgetResources(WidgetTypeData widgetType)
        {
            string currentXmlLang = this.CurrentLocale.XmlLang;
            const string resourceFileByNameCacheKey = "WidgetTypeResourceManager_ResourceFileByName_{0}_{1}";
            const string resourceManagerCacheKey = "WidgetTypeResourceManager_ResourceManagerByIdAndLocale_{0}_{1}";

            // A cached ResourceManager for this widget type and language is reused as is; only a
            // cache miss goes on to the file check.
            ResourceManager rm = Jallavik.Cms.Common.Cache.ApplicationCache.Get<ResourceManager>(string.Format(resourceManagerCacheKey, widgetType.ID, currentXmlLang));
            if (rm == null)
            {
                var resourceFileExists = Jallavik.Cms.Common.Cache.ApplicationCache.Get<ResourceFileExistance>(string.Format(resourceFileByNameCacheKey, widgetType.ID, currentXmlLang));
                bool fileExists = false;
                string directory = this.WidgetPath;
                // For ControlURL Blocks/Text.ascx and language en-US, the base name is
                // Blocks/Text.ascx.en-US and the file checked is that name plus .resources. The
                // directory and file name are joined without a separator, so WidgetPath has to end
                // with one.
                string widgetResourceFile = widgetType.ControlURL + "." + currentXmlLang;
                string resourceFile = widgetResourceFile + ".resources";
                // The existence result, found or not, is cached under its own key with 300d, so a
                // widget without a resource file does not hit the disk again while that entry
                // lasts.
                if (resourceFileExists == ResourceFileExistance.Unknown)
                {
                    fileExists = new FileInfo(directory + resourceFile).Exists;
                    if (fileExists)
                    {
                        resourceFileExists = ResourceFileExistance.Exists;
                    }
                    else
                    {
                        resourceFileExists = ResourceFileExistance.DoesNotExist;
                    }
                    Jallavik.Cms.Common.Cache.ApplicationCache.Insert(string.Format(resourceFileByNameCacheKey, widgetType.ID, currentXmlLang), resourceFileExists, 300d);
                }
                else
                {
                    fileExists = resourceFileExists == ResourceFileExistance.Exists;
                }
                // A missing file leaves rm null and nothing is cached under the manager key, so
                // the caller falls back to ButtonText.
                if (fileExists)
                {
                    // Loads the base name plus .resources from the widget directory; null selects
                    // the default resource set type.
                    rm = ResourceManager.CreateFileBasedResourceManager(widgetResourceFile, directory, null);
                    Jallavik.Cms.Common.Cache.ApplicationCache.Insert(string.Format(resourceManagerCacheKey, widgetType.ID, currentXmlLang), rm, 300d);
                }
            }
            return rm;
        }

        private ILocaleManager localeManager;
        /// <summary>
        /// Obtained once from ObjectFactory for this model's RequestInformation.
        /// </summary>
        private ILocaleManager LocaleManager
        {
            get
            {
                if (this.localeManager == null)
                {
                    this.localeManager = Jallavik.Cms.ObjectFactory.GetLocaleManager(this.RequestInformation);
                }
                return this.localeManager;
            }
        }

		private LocaleData currentLocale = null;
        /// <summary>
        /// Uses ContentLanguage when it is 1 or more, otherwise DefaultContentLanguage, so both 0
        /// and -1 fall back to the default. A null result from GetEnabledLocale is not cached, so
        /// the lookup repeats on the next access.
        /// </summary>
        private LocaleData CurrentLocale
        {
            get
            {
                if (this.currentLocale == null)
                {
                    int languageId = RequestInformation.ContentLanguage;
                    if (languageId < 1)
                    {
                        languageId = RequestInformation.DefaultContentLanguage;
                    }
					currentLocale = this.LocaleManager.GetEnabledLocale(languageId);
                }
				return currentLocale;
            }
        }
        #endregion
    }
}
