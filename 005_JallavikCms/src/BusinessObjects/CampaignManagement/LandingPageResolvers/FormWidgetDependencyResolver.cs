/*
 * Packs and unpacks the form that a form widget on a page refers to, so the page can be exported
 * with its form and rebuilt in another place. On pack, the FormId value in the widget's settings
 * XML is swapped for the Guid of a serialized PackedForm, and each form is stored only once in the
 * shared DependencyState list. On unpack, that Guid is turned back into a local form id, either by
 * finding a form with a matching title or by creating a new one, and the widget's settings and
 * associations are rewritten. When the unpack call carries campaign values, the new form is built
 * from a template form instead of the packed copy, with its title, button text and tracking
 * placeholders filled in. The LocalId on each dependency entry works as the cache that lets
 * several widgets share one form within a run.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPageResolvers
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Linq;
    using Jallavik.Cms;
    using Jallavik.Cms.CampaignManagement;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Contracts.CampaignManagement;
    using Jallavik.Cms.Interfaces.PageBuilder.DependencyResolvers;
    using Jallavik.Cms.Organization;
    using Jallavik.Cms.PageBuilder;
    using Jallavik.Cms.Widget.Serialization;
    using System.Text;
    using System.IO;
    using System.Globalization;

    /// <summary>
    /// Pack acts only on widgets whose ControlURL equals WidgetTypeName. Unpack has no such check
    /// and acts on any settings that contain a FormId dataStore.
    /// </summary>
    public class FormWidgetDependencyResolver : CmsBusinessObject, IDependencyResolver
    {
        #region Fields

        /// <summary>
        /// These manager fields start null under the public constructor and are created on first
        /// use by the properties below. The internal constructor fills them in up front.
        /// </summary>
        private IContentManager _contentManager;
        private IFormManager _formManager;
        private IDXHFormManager _DXHFormManager;
        private IFolderManager _folderManager;
        /// <summary>
        /// Teaser template used on unpack: it replaces the form summary with a redirect link whose
        /// href is the campaign's result page URL.
        /// </summary>
        private const string FormTeaserRedirectLink = "<root><RedirectionLink><a href=\"{0}\">resultpage</a></RedirectionLink></root>";
        /// <summary>
        /// Marks the point just before the form title text in template HTML. The second constant
        /// holds the other attribute order, because a plain string Replace only matches the exact
        /// text.
        /// </summary>
        private const string FormTitleInHtml = "<a href=\"#\" class=\"design_view_button\"></a>";
        private const string FormTitleInHtmlAlt = "<a class=\"design_view_button\" href=\"#\"></a>";
        /// <summary>
        /// Opening parts of the submit button tag, formatted first with the old label and then with
        /// the campaign label. The tag is left open so that any attributes after value still match.
        /// </summary>
        private const string FormSubmitBtnHtml = "<input type=\"submit\" value=\"{0}\"";
        private const string FormSubmitBtnHtmlAlt = "<input type=\"submit\" class=\"btn\" value=\"{0}\"";
        private const string FormSubmitBtnHtmlAltText = "<input type=\"submit\" name=\"btnsubmit\" value=\"{0}\"";
        #endregion
        /// <summary>
        /// The serialized shape of one form carried inside a dependency entry. Id is a new Guid on
        /// every pack and is reused as the entry's DependencyId. IsLocal records whether the form
        /// was in the same folder as the packed page.
        /// </summary>
        public class PackedForm
        {
            public Guid Id;
            public string Title;
            public string Html;
            public string StoreDataTo;
            public bool Autofill;
            public string Summary;
            public string MailTo;
            public string MailFrom;
            public string MailCc;
            public string MailPreamble;
            public string MailSubject;
            public bool LimitSubmissions;
            public int? AllowedNumberOfSubmissions;
            public string Description;
            public bool IsLocal;
        }

        /// <summary>
        /// Compared with each widget's ControlURL, and written as the DependencyType of every entry
        /// this resolver creates or looks up.
        /// </summary>
        public string WidgetTypeName
        {
            get { return "FormControl.ascx"; }
        }

        private IContentManager ContentManager
        {
            // Uses RequestInformation, which both constructors set before any manager can be
            // requested, so the lazily created manager gets the current request's context.
            get { return _contentManager ?? (_contentManager = ObjectFactory.GetContent(RequestInformation)); }
        }

        private IFormManager FormManager
        {
            get { return _formManager ?? (_formManager = ObjectFactory.GetForm(RequestInformation)); }
        }

        private IDXHFormManager DXHFormManager
        {
            get { return _DXHFormManager ?? (_DXHFormManager = new DXHFormManager()); }
        }

        private IFolderManager FolderManager
        {
            get { return _folderManager ?? (_folderManager = ObjectFactory.GetFolder()); }
        }  

        /// <summary>
        /// Takes request information from the global provider so the lazily created managers can be
        /// built with it.
        /// </summary>
        public FormWidgetDependencyResolver()
        {
            RequestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
        }

        /// <summary>
        /// Injects every collaborator. A null argument leaves that field empty, and the matching
        /// property then creates the manager through ObjectFactory on first use.
        /// </summary>
        internal FormWidgetDependencyResolver(IRequestInfoProvider requestInfo, IFormManager formManager,
            IContentManager contentManager, IDXHFormManager mockDxhFormManager, IFolderManager mockFolderManager)
        {
            _formManager = formManager;
            _contentManager = contentManager;
            RequestInformation = requestInfo.GetRequestInformation();
            _DXHFormManager = mockDxhFormManager;
            _folderManager = mockFolderManager;
        }

        /// <summary>
        /// Rewrites one widget's settings for export. For example, settings holding FormId 42 with
        /// no entry whose LocalId is "42" cause form 42 to be loaded, an entry with a fresh Guid to
        /// be added, and that Guid to replace 42. A second widget that uses form 42 then reuses the
        /// same entry and gets the same Guid.
        /// </summary>
        public DependencyResolverData PackWidgetDependencies(ContentBase pageBeingPacked, DependencyResolverData dependencyData)
        {
            // A null argument, or a missing widget or state list, is rejected before any XML is
            // parsed.
            if (dependencyData == null || dependencyData.CurrentWidget == null || dependencyData.DependencyState == null)
            {
                throw new ArgumentNullException();
            }

            // Check if the widget's ControlURL is of type form widget
            if (dependencyData.CurrentWidget.ControlURL != WidgetTypeName)
            {
                // Widgets that are not form widgets are returned untouched, including their
                // settings.
                return dependencyData;
            }

            var dependencyState = dependencyData.DependencyState;

            // The settings must be well-formed XML, because XElement.Load throws otherwise.
            XElement root = XElement.Load(new StringReader(dependencyData.CurrentWidget.Settings));

            // Finds the first dataStore whose Property child reads FormId. The Value descendant of
            // that dataStore holds the form id.
            var formIdElement = root.Descendants("dataStore").FirstOrDefault(a =>
            {
                var element = a.Element("Property");
                return element != null && element.Value == "FormId";
            });

            if (formIdElement != null)
            {
                // First throws if the dataStore has no Value element, and long.Parse throws if the
                // value is not numeric.
                var formIdElementValue = formIdElement.Descendants("Value").First();

                var formId = long.Parse(formIdElementValue.Value);

                // Looks the form up by its invariant-culture id string, the same format written
                // into LocalId below, so repeated references to one form find the same entry.
                var existingDependency = dependencyData.DependencyState.Find(d =>
                     d.DependencyType == WidgetTypeName &&
                     d.LocalId == formId.ToString(CultureInfo.InvariantCulture));

                if (existingDependency == null)
                {
                    // Create packed content
                    FormData formdata;
                    ContentData formContent;

                    try
                    {
                        var currentLanguageId = RequestInformation.DefaultContentLanguage; // getting the FormData in the default content language since we need the titles.
                        formdata = FormManager.GetItem(formId, currentLanguageId);
                        formContent = ContentManager.GetItem(formId, false);
                    }
                    catch (Exception)
                    {
                        // Any failure in either lookup is rethrown as a general exception naming
                        // the form id, and the original exception is not attached.
                        throw new Exception("Could not retrieve referenced form: " + formId);
                    }

                    // A lookup that returns nothing is treated the same way as a lookup that
                    // throws.
                    if (formdata == null || formContent == null)
                    {
                        throw new Exception("Could not retrieve referenced form: " + formId);
                    }

                    // IsLocal is true only when the form and the page being packed sit in the same
                    // folder id. Unpack uses this flag to choose the title and the target folder.
                    var packedForm = new PackedForm
                    {
                        Id = Guid.NewGuid(),
                        Title = formdata.Title,
                        Html = formContent.Html,
                        StoreDataTo = formdata.StoreDataTo,
                        MailTo = formdata.MailTo,
                        MailFrom = formdata.MailFrom,
                        MailCc = formdata.MailCc,
                        MailPreamble = formdata.MailPreamble,
                        MailSubject = formdata.MailSubject,
                        Autofill = formdata.Autofill,
                        Summary = formdata.Teaser,
                        LimitSubmissions = formdata.LimitSubmissions,
                        AllowedNumberOfSubmissions = formdata.AllowedNumberOfSubmissions,
                        Description = formdata.Description,
                        IsLocal = (formdata.FolderId == pageBeingPacked.FolderId)
                    };

                    var dependencyGuid = packedForm.Id;
                    // The serialized XML is stored as the entry's DependencyData and is read back
                    // by DeserializeObject during unpack.
                    var formXmlState = PBXmlSerializer.SerializeObject<PackedForm>(packedForm);
                    
                    existingDependency = new WidgetDependency
                     {
                         DependencyData = formXmlState,
                         DependencyType = WidgetTypeName,
                         DependencyId = dependencyGuid,
                         LocalId = formId.ToString(CultureInfo.InvariantCulture)
                    };

                    // Adding the entry to the shared list lets later widgets in the same run find
                    // it through the lookup above.
                    dependencyState.Add(existingDependency);
                }

                // Repack the page widget by replacing the form Id with the dependency data guid
                // this guid will be used to retrieve embedded form data xml on restore
                formIdElementValue.Value = existingDependency.DependencyId.ToString();
            }

            // The settings are reserialized even when no FormId was found, so an unchanged widget
            // may still have its formatting normalized.
            var sb = new StringBuilder();
            var textWriter = new StringWriter(sb);
            // Saving without formatting keeps the settings on one line. The utf-16 declaration
            // that Save writes to a string writer is then removed, so only the root element is
            // stored.
            root.Save(textWriter, SaveOptions.DisableFormatting);
            dependencyData.CurrentWidget.Settings = sb.ToString().Replace("<?xml version=\"1.0\" encoding=\"utf-16\"?>", "");
            return dependencyData;
        }

        /// <summary>
        /// Rewrites one widget's settings on import. The packed Guid is mapped to a local form,
        /// which is looked up, reused from the cache, or created, and the widget is then tied to
        /// that form through its associations.
        /// </summary>
        public DependencyResolverData UnpackWidgetDependencies(long containerFolderId, DependencyResolverData dependencyData)
        {
            if (dependencyData == null || dependencyData.CurrentWidget == null || dependencyData.DependencyState == null)
            {
                throw new ArgumentNullException();
            }
            // These four values stay zero unless a campaign template is found and a new form is
            // added in this call. The mapping transfer at the end runs only when all four are
            // above zero.
            var formTemplateId = default(long);
            var formTemplateLanguage = default(int);
            var newformId = default(long);
            var newformLanguage = default(int);
            // Holds the template content's metadata, which is later filtered to what the target
            // folder defines.
            ContentMetaData[] formTitleMetaData = null;

            XElement root = XElement.Load(new StringReader(dependencyData.CurrentWidget.Settings));

            var formIdElement = root.Descendants("dataStore").FirstOrDefault(a =>
            {
                var element = a.Element("Property");
                return element != null && element.Value == "FormId";
            });

            if (formIdElement != null)
            {
                var formIdElementValue = formIdElement.Descendants("Value").First();

                // Guid.Parse throws if the value is not a Guid, for example if the settings still
                // hold a numeric form id.
                var formGuid = Guid.Parse(formIdElementValue.Value);

                var formDependencyElement = dependencyData.DependencyState.FirstOrDefault(d =>
                        d.DependencyType == WidgetTypeName &&
                        d.DependencyId == formGuid);

                if (formDependencyElement == null)
                {
                    // Every packed Guid must have a matching entry in the manifest state. Without
                    // one, the form cannot be restored.
                    throw new Exception("Missing data from manifest - FormData: " + formGuid);
                }
                
                // If this is the first time we see this dependency element, restore 
                // orCreate the referenced content (ContentData) form the dependency data
                // node. Set the LocalId to the contentId for further use and cache until the end
                if (string.IsNullOrEmpty(formDependencyElement.LocalId))
                {
                    // Deserialize packed state information for restoration
                    var packedForm = PBXmlSerializer.DeserializeObject<PackedForm>(formDependencyElement.DependencyData);
                    // A form that is not local is created with its packed Guid as its title, so
                    // searching by that title finds a form made by an earlier unpack and reuses it
                    // instead of making a duplicate.
                    if (packedForm.IsLocal == false)
                    {
                        var title = packedForm.Id.ToString();
                        var formCriteria = new FormCriteria();
                        formCriteria.AddFilter(FormProperty.Title, CriteriaFilterOperator.EqualTo, title);
                        var matchingForms = FormManager.GetList(formCriteria);
                        if (matchingForms.Count > 0)
                        {
                            // The first matching form is used if more than one has the same title.
                            formDependencyElement.LocalId = matchingForms[0].Id.ToString(CultureInfo.InvariantCulture);
                        }
                    }
                    
                    // LocalId is still empty here either for a local form or when the title search
                    // found nothing, so a new form is built.
                    if (string.IsNullOrEmpty(formDependencyElement.LocalId))
                    {
                        // Create the referenced FormData with form
                        var newFormdata = new FormData
                        {
                            Html = packedForm.Html,
                            Title = packedForm.IsLocal ? packedForm.Title : packedForm.Id.ToString(),
                            FolderId = packedForm.IsLocal ? containerFolderId : 2147483645L,
                            StoreDataTo = GetStoreToInfo(packedForm.StoreDataTo),
                            Autofill = packedForm.Autofill,
                            Teaser = packedForm.Summary,
                            MailTo = packedForm.MailTo,
                            MailFrom = packedForm.MailFrom,
                            MailCc = packedForm.MailCc,
                            MailSubject = packedForm.MailSubject,
                            MailPreamble = packedForm.MailPreamble,
                            LimitSubmissions = packedForm.LimitSubmissions,
                            AllowedNumberOfSubmissions = packedForm.AllowedNumberOfSubmissions,
                            Description = packedForm.Description
                        };

                        // The campaign branch runs only when at least one formtemplateid value is
                        // present. Otherwise the form is created from the packed data alone.
                        if (dependencyData.DependentDataList != null && dependencyData.DependentDataList.Any())
                        {
                            var campaignValues = dependencyData.DependentDataList.Where(dependentData => dependentData.ObjectName.ToLowerInvariant() == "formtemplateid" && dependentData.ObjectValue != null && dependentData.ObjectValue != (object)default(long)).Select(dependentData => dependentData.ObjectValue).ToList();
                            if (campaignValues.Any())
                            {
                                var sourceTenplateId = string.Empty;
                                // Each campaign value is taken from the first item with the
                                // matching ObjectName (compared in lower case) and a non-empty
                                // value. Here that is the formtitle value, stored in
                                // sourceTenplateId.
                                var campaignFormTitleColumnValue = dependencyData.DependentDataList.Where(dependentData => dependentData.ObjectName.ToLower() == "formtitle" && dependentData.ObjectValue != null && !string.IsNullOrEmpty(dependentData.ObjectValue.ToString())).Select(dependentData => dependentData.ObjectValue).ToList();
                                if (campaignFormTitleColumnValue.Any())
                                {
                                    sourceTenplateId = campaignFormTitleColumnValue[0].ToString();
                                }

                                var campaignFormButtonTextValue = string.Empty;
                                var campaignFormButtonTextColumnValue = dependencyData.DependentDataList.Where(dependentData => dependentData.ObjectName.ToLower() == "formbuttontext" 
                                        && dependentData.ObjectValue != null && !string.IsNullOrEmpty(dependentData.ObjectValue.ToString()))
                                    .Select(dependentData => dependentData.ObjectValue).ToList();
                                if (campaignFormButtonTextColumnValue.Any())
                                {
                                    campaignFormButtonTextValue = campaignFormButtonTextColumnValue[0].ToString();
                                }

                                var campaignIdColumnValue = string.Empty;
                                var campaignIdResult = dependencyData.DependentDataList.Where(dependentData => dependentData.ObjectName.ToLowerInvariant() == "campaignid" && dependentData.ObjectValue != null && !string.IsNullOrEmpty(dependentData.ObjectValue.ToString())).Select(dependentData => dependentData.ObjectValue).ToList();
                                if (campaignIdResult.Any())
                                {
                                    campaignIdColumnValue = campaignIdResult[0].ToString();
                                }
                                
                                // campaign custom parameters stored data
                                var campaignCustomParameterValues = dependencyData.DependentDataList.Where(dependentData => dependentData.ObjectName.ToLower() == "campaignparameters" && dependentData.ObjectValue != null && !string.IsNullOrEmpty(dependentData.ObjectValue.ToString())).Select(dependentData => dependentData.ObjectValue).ToList();
                                
                                CustomCampaignData campaignCustomParameters = null;

                                if (campaignCustomParameterValues.Any())
                                {
                                    try
                                    {
                                        // The as cast yields null when the value is not
                                        // CustomCampaignData, and in that case the utm source,
                                        // term, content and campaign placeholders are left in the
                                        // HTML.
                                        campaignCustomParameters = campaignCustomParameterValues[0] as CustomCampaignData;
                                    }
                                    catch (Exception ex)
                                    {
                                        // if fails, the campaign parameters valiue is not from campaign, maybe it was changed with a bug or adding an invalid column line.
                                        EkException.LogException("Form Widget Resolver -> Custom Campaign attributes fails: " + ex.Message);
                                    }
                                }

                                // Loads the template content together with its metadata. Only the
                                // first returned item supplies the template id, language, metadata
                                // and HTML.
                                var contentCriteria = new ContentCriteria();
                                contentCriteria.ReturnMetadata = true;

                                contentCriteria.AddFilter(ContentProperty.Id, CriteriaFilterOperator.In, campaignValues);
                                var result = ContentManager.GetList(contentCriteria);

                                if (result != null && result.Any())
                                {
                                    formTemplateId = result[0].Id;
                                    formTemplateLanguage = result[0].LanguageId;
                                    if (result[0].MetaData != null)
                                    {
                                        formTitleMetaData = result[0].MetaData;
                                    }

                                    // template html
                                    newFormdata.Html = result[0].Html;

                                    // sets the template title
                                    if (!string.IsNullOrEmpty(sourceTenplateId))
                                    {
                                        // For example, the marker followed by "Form Title" becomes
                                        // the marker followed by the campaign formtitle value. Any
                                        // other title text after the marker is left as it is.
                                        newFormdata.Html = newFormdata.Html.Replace(FormTitleInHtml + "Form Title", FormTitleInHtml + sourceTenplateId);
                                        newFormdata.Html = newFormdata.Html.Replace(FormTitleInHtmlAlt + "Form Title", FormTitleInHtmlAlt + sourceTenplateId);
                                    }

                                    // apply campaign button text value: Replace button control label text to Campaign configuration value
                                    if (!string.IsNullOrEmpty(campaignFormButtonTextValue))
                                    {
                                        // For example, with button text "Register", <input
                                        // type="submit" value="Submit" becomes <input
                                        // type="submit" value="Register". Each of the three tag
                                        // shapes is tried, and for the btn class "Submit Form" is
                                        // tried as well.
                                        newFormdata.Html = newFormdata.Html.Replace(string.Format(FormSubmitBtnHtml, "Submit"), string.Format(FormSubmitBtnHtml, campaignFormButtonTextValue));
                                        newFormdata.Html = newFormdata.Html.Replace(string.Format(FormSubmitBtnHtmlAlt, "Submit"), string.Format(FormSubmitBtnHtmlAlt, campaignFormButtonTextValue));
                                        newFormdata.Html = newFormdata.Html.Replace(string.Format(FormSubmitBtnHtmlAlt, "Submit Form"), string.Format(FormSubmitBtnHtmlAlt, campaignFormButtonTextValue));
                                        newFormdata.Html = newFormdata.Html.Replace(string.Format(FormSubmitBtnHtmlAltText, "Submit"), string.Format(FormSubmitBtnHtmlAltText, campaignFormButtonTextValue));
                                    }

                                    // Apply campaign Id to Hidden field value
                                    if (!string.IsNullOrEmpty(campaignIdColumnValue))
                                    {
                                        // The hidden-field placeholders are filled only when a
                                        // campaign id is present. utm_medium is always set to
                                        // website, and any missing custom parameter becomes an
                                        // empty string.
                                        newFormdata.Html = newFormdata.Html.Replace("[CampaignIdA1]", campaignIdColumnValue);
                                        newFormdata.Html = newFormdata.Html.Replace("[utm_medium]", "website");

                                        if (campaignCustomParameters != null)
                                        {
                                            newFormdata.Html = newFormdata.Html.Replace("[utm_source]", !string.IsNullOrEmpty(campaignCustomParameters.Source) ? campaignCustomParameters.Source : string.Empty);
                                            newFormdata.Html = newFormdata.Html.Replace("[utm_term]", !string.IsNullOrEmpty(campaignCustomParameters.Term) ? campaignCustomParameters.Term : string.Empty);
                                            newFormdata.Html = newFormdata.Html.Replace("[utm_content]", !string.IsNullOrEmpty(campaignCustomParameters.Content) ? campaignCustomParameters.Content : string.Empty);
                                            newFormdata.Html = newFormdata.Html.Replace("[utm_campaign]", !string.IsNullOrEmpty(campaignCustomParameters.Name) ? campaignCustomParameters.Name: string.Empty);
                                        }
                                    }
                                }

                                // Look for the source template in contenttable
                                // We need it to retrieve the settings

                                var formCriteria = new FormCriteria();
                               
                                // The form settings query is narrowed to the template found above
                                // when there is one, and otherwise covers all formtemplateid
                                // values. The language filter is added only when a language was
                                // found.
                                if (formTemplateId > 0)
                                {
                                    formCriteria.AddFilter(FormProperty.Id, CriteriaFilterOperator.EqualTo, formTemplateId);
                                }
                                else
                                {
                                    formCriteria.AddFilter(FormProperty.Id, CriteriaFilterOperator.In, campaignValues);
                                }

                                if (formTemplateLanguage > 0)
                                {
                                    formCriteria.AddFilter(FormProperty.LanguageId, CriteriaFilterOperator.EqualTo, formTemplateLanguage);
                                }

                                var resultSettings = FormManager.GetList(formCriteria);

                                if (resultSettings != null && resultSettings.Any())
                                {
                                    var row = resultSettings[0];

                                    // replace the name for the campaign template field
                                    newFormdata.Title = !string.IsNullOrEmpty(sourceTenplateId) ? sourceTenplateId : row.Title;

                                    // The template row's settings overwrite the values copied from
                                    // the packed form. StoreDataTo is cut down to its first
                                    // comma-separated part.
                                    newFormdata.StoreDataTo = GetStoreToInfo(row.StoreDataTo);
                                    newFormdata.MailTo = row.MailTo;
                                    newFormdata.MailFrom = row.MailFrom;
                                    newFormdata.MailCc = row.MailCc;
                                    newFormdata.MailPreamble = row.MailPreamble;
                                    newFormdata.MailSubject = row.MailSubject;
                                    newFormdata.Autofill = row.Autofill;
                                    newFormdata.Teaser = row.Teaser;
                                    newFormdata.LimitSubmissions = row.LimitSubmissions;
                                    newFormdata.AllowedNumberOfSubmissions = row.AllowedNumberOfSubmissions;
                                    newFormdata.Description = row.Description;

                                    // set the campaign meta data for the form
                                    if (formTitleMetaData != null)
                                    {
                                        // keep only the metadata that the target folder defines
                                        var folderData = FolderManager.GetItem(newFormdata.FolderId, true);
                                        // Metadata is kept only when its id also appears in the
                                        // folder's metadata. For example, template metadata ids 5
                                        // and 9 against folder ids 5 and 7 keep only 5. If nothing
                                        // is left, MetaData is not set.
                                        if (folderData != null && folderData.FolderMetadata != null)
                                        {
                                            var metaDataToApply = formTitleMetaData.Where(meta => folderData.FolderMetadata.FirstOrDefault(x => x.Id == meta.Id) != null).ToList();
                                            if (metaDataToApply != null && metaDataToApply.Any())
                                            {
                                                newFormdata.MetaData = metaDataToApply.ToArray();
                                            }
                                        }
                                    }
                                }

                                var resultPageValues = dependencyData.DependentDataList.Where(dependentData => dependentData.ObjectName.ToLower() == "resultpageurl" && dependentData.ObjectValue != null && !String.IsNullOrEmpty(dependentData.ObjectValue.ToString())).Select(dependentData => dependentData.ObjectValue).ToList();
                                if (resultPageValues != null && resultPageValues.Any())
                                {
                                    // A result page URL overrides the teaser taken from the
                                    // template row with a redirect link to that page.
                                    newFormdata.Teaser = string.Format(FormTeaserRedirectLink, resultPageValues[0]);
                                }
                            }
                        }

                        try
                        {
                            // Add returns the stored form with its new id. The new form's language
                            // is read from the manager's request information and stays zero if
                            // there is none.
                            newFormdata = FormManager.Add(newFormdata);
                            newformId = newFormdata.Id;

                            if (FormManager.RequestInformation != null)
                            {
                                newformLanguage = FormManager.RequestInformation.ContentLanguage;
                            }

                        }
                        catch (Exception)
                        {
                            // Any failure while adding is rethrown with only the container folder
                            // id, and the original exception is not attached.
                            throw new Exception("Could not add form to folder " + containerFolderId);
                        }
                        if (newFormdata == null)
                        {
                            throw new Exception("Could not add form to folder " + containerFolderId);
                        }

                        // Caching the new id in LocalId lets other widgets that reference the same
                        // Guid skip creating the form again.
                        formDependencyElement.LocalId = newFormdata.Id.ToString(CultureInfo.InvariantCulture);
                    }
                }

                // LocalId now comes from the cache, from the title search, or from Add, and
                // long.Parse expects it to be numeric.
                var formId = long.Parse(formDependencyElement.LocalId);
                formIdElementValue.Value = formDependencyElement.LocalId.ToString(CultureInfo.InvariantCulture);

                var sb = new StringBuilder();
                var textWriter = new StringWriter(sb);
                root.Save(textWriter, SaveOptions.DisableFormatting);
                // The widget's settings are saved again with the XML declaration removed, the same
                // way as in pack.
                dependencyData.CurrentWidget.Settings = sb.ToString().Replace("<?xml version=\"1.0\" encoding=\"utf-16\"?>", "");

                // Any existing associations are replaced by a single link to the form, in the
                // current request's content language.
                dependencyData.CurrentWidget.Associations = new List<ObjectData>()
                        {
                            new ObjectData()
                            {
                                ObjectId = formId,
                                ObjectType = EkEnumeration.CMSObjectTypes.FormBlockForm,
                                ObjectLanguage = RequestInformation.ContentLanguage
                            }
                        };

                try
                {
                    // Mappings are transferred only when this call both found a template and added
                    // the new form. A widget that reuses a cached LocalId leaves these values at
                    // zero and skips the transfer.
                    if (formTemplateId > 0 && formTemplateLanguage > 0 && newformId > 0 && newformLanguage > 0)
                    {
                        TransferDxHFormMappingData item = new TransferDxHFormMappingData();
                        item.SourceFormId = formTemplateId;
                        item.SourceFormLanguageId = formTemplateLanguage;
                        item.TargetFormId = newformId;
                        item.TargetFormLanguageId = newformLanguage;
                        // A failure here is only logged, so the form and the widget settings
                        // already written are kept.
                        this.DXHFormManager.TransferFormMappings(item);
                    }
                }
                catch (Exception ex)
                {
                    // log the exception, is not vital to save the data
                    EkException.LogException("Form Widget Resolver -> Transfer DxhMappings fails: " + ex.Message);
                }
            }
            
            // When no FormId dataStore exists, the settings are returned exactly as given, without
            // being reserialized.
            return dependencyData;
        }

        /// <summary>
        /// Get the format from the EX2007 format, remove the alias,name or id from the field
        /// </summary>
        /// <param name="itemStoreToInfo"></param>
        /// <returns></returns>
        private string GetStoreToInfo(string itemStoreToInfo)
        {
            // A null or empty value, or one with no comma, is returned unchanged. For example,
            // "a,b,c" returns "a".
            var result = itemStoreToInfo;

            if (!string.IsNullOrEmpty(itemStoreToInfo))
            {
                if (itemStoreToInfo.Contains(","))
                {
                    result = itemStoreToInfo.Split(',')[0]; // the 1st property its the format
                }
            }

            return result;
        }
    }
}
