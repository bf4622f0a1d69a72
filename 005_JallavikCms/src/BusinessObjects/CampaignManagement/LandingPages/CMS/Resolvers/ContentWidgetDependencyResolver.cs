/*
 * Resolves content-block dependencies for widgets whose control URL is ContentBlock.ascx. Packing
 * reads the ContentBlockId from the widget's XML settings and loads that content. It serializes
 * the title, HTML and a same-folder flag into a WidgetDependency keyed by a new GUID, then writes
 * that GUID into the settings in place of the id. Unpacking reverses this. It finds the dependency
 * by GUID, reuses a known local id or a shared block with the same title, or else adds new
 * content. It then writes the local id back and links the widget to that content. Both directions
 * re-serialize the settings without the XML declaration and return a fresh DependencyResolverData.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Contracts.CampaignManagement;
using Jallavik.Cms.Interfaces.PageBuilder.DependencyResolvers;
using Jallavik.Cms.PageBuilder;
using Jallavik.Cms.Widget.Serialization;

namespace Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPages.CMS.Resolvers
{
    public class ContentWidgetDependencyResolver : CmsBusinessObject, IDependencyResolver
    {
        private IContentManager _contentManager;

        public ContentWidgetDependencyResolver() { }

        /// <summary>
        /// Lets the request information and content manager be supplied directly. The public
        /// constructor leaves the content manager to be built lazily from the request information.
        /// </summary>
        internal ContentWidgetDependencyResolver(IRequestInfoProvider requestInformation, IContentManager contentManager)
          : this()
        {
            RequestInformation = requestInformation.GetRequestInformation();
            _contentManager = contentManager;
        }

        private IContentManager ContentManager
        {
            // Built on first use from ObjectFactory with the current request information, unless
            // one was passed to the constructor.
            get { return _contentManager ?? (_contentManager = ObjectFactory.GetContent(RequestInformation)); }
        }

        #region IDependencyResolver implementation

        public string WidgetTypeName
        {
            // Compared by exact string equality with each widget's ControlURL when packing.
            get { return @"ContentBlock.ascx"; }
        }

        public DependencyResolverData PackWidgetDependencies(ContentBase pageBeingPacked, DependencyResolverData resolverData)
        {
            #region first round param check junk

            if (resolverData == null)
            {
                throw new ArgumentNullException("resolverData");
            }

            if (resolverData.CurrentWidget == null)
            {
                throw new ArgumentNullException("resolverData.CurrentWidget");
            }

            if (resolverData.DependencyState == null)
            {
                throw new ArgumentNullException("resolverData.DependencyState");
            }

            if (pageBeingPacked == null)
            {
                throw new ArgumentNullException("pageBeingPacked");
            }


            #endregion
            var currentWidget = resolverData.CurrentWidget;
            var currentState = resolverData.DependencyState;

            // A widget of another type passes through unchanged, with its settings untouched and
            // the same state list.
            if (currentWidget.ControlURL != WidgetTypeName)
                return new DependencyResolverData { DependencyState = currentState, CurrentWidget = currentWidget };

            // Copies the incoming list, so a dependency added below appears only in the returned
            // state and not in the caller's list.
            var newState = new List<WidgetDependency>(currentState);

            // Settings must be well-formed XML; XElement.Load throws otherwise.
            var contentWidgetSettings = XElement.Load(new StringReader(currentWidget.Settings));
            // Takes the first dataStore whose Property child reads ContentBlockId. When none
            // exists, no dependency is added, but the settings are still re-serialized below.
            var dataStoreNode = contentWidgetSettings.Descendants("dataStore").FirstOrDefault(a =>
            {
                var fwElement = a.Element("Property");
                return fwElement != null && fwElement.Value == "ContentBlockId";
            });
            if (dataStoreNode != null)
            {
                // First throws if the dataStore has no Value descendant, and long.Parse throws if
                // the value is not a whole number.
                var valueNode = dataStoreNode.Descendants("Value").First();

                var contentBlockId = long.Parse(valueNode.Value);

                // If the incoming state already holds a dependency for this id, its GUID is reused
                // and no second entry is added. For example, two widgets referencing content 42
                // share one entry whose LocalId is "42".
                var contentDependency = currentState.Find(d => d.DependencyType == WidgetTypeName && d.LocalId == contentBlockId.ToString(CultureInfo.InvariantCulture));
                if (contentDependency == null)
                {
                    ContentData referencedContent;
                    // Any failure from GetItem is replaced by a plain Exception that carries only
                    // the content id.
                    try
                    {
                        referencedContent = ContentManager.GetItem(contentBlockId, false);
                    }
                    catch (Exception)
                    {
                        throw new Exception("Could not retrieve referenced content: " + contentBlockId);
                    }
                    if (referencedContent == null)
                    {
                        throw new Exception("Could not retrieve referenced content: " + contentBlockId);
                    }

                    // IsLocal records whether the content sits in the same folder as the page
                    // being packed. Unpacking uses it to choose the folder that new content goes
                    // into.
                    var referencedContentSummary = new PackedContentBlock
                    {
                        Id = System.Guid.NewGuid(),
                        Title = referencedContent.Title,
                        Html = referencedContent.Html,
                        IsLocal = referencedContent.FolderId == pageBeingPacked.FolderId
                    };

                    var tempId = referencedContentSummary.Id;
                    // The GUID becomes DependencyId, and LocalId keeps the source id as
                    // invariant-culture text so the lookup above can match it.
                    var dependencyData = PBXmlSerializer.SerializeObject<PackedContentBlock>(referencedContentSummary);

                    contentDependency = new WidgetDependency
                    {
                        DependencyData = dependencyData
                        ,
                        DependencyType = WidgetTypeName
                        ,
                        DependencyId = tempId
                        ,
                        LocalId = contentBlockId.ToString(CultureInfo.InvariantCulture)
                    };
                    newState.Add(contentDependency);
                }
                //update the current state and packing process only depends on guids
                valueNode.Value = contentDependency.DependencyId.ToString();
            }

            //update the current widget
            var updatedSettings = new StringBuilder();
            // Saves the settings without indentation into a StringBuilder through a StringWriter,
            // which reports UTF-16.
            using (var writer = new StringWriter(updatedSettings))
            {
                contentWidgetSettings.Save(writer, SaveOptions.DisableFormatting);
            }

            // Strips the utf-16 declaration that saving adds, so the stored settings begin at the
            // root element; only that exact text is removed.
            currentWidget.Settings = updatedSettings.ToString().Replace(@"<?xml version=""1.0"" encoding=""utf-16""?>", @"");
            #region return object

            // Returns the copied state, plus any new dependency, and the widget whose settings now
            // hold a GUID.
            return new DependencyResolverData { DependencyState = newState, CurrentWidget = currentWidget };

            #endregion
        }

        /// <summary>
        /// Works on the entries of the given state in place. A LocalId set here stays on the shared
        /// WidgetDependency object, so a later widget with the same GUID reuses the content
        /// resolved for the first.
        /// </summary>
        public DependencyResolverData UnpackWidgetDependencies(long containerFolderId, DependencyResolverData resolverData)
        {
            #region first round param check junk

            if (resolverData == null)
            {
                throw new ArgumentNullException("resolverData");
            }

            if (resolverData.CurrentWidget == null)
            {
                throw new ArgumentNullException("resolverData.CurrentWidget");
            }

            if (resolverData.DependencyState == null)
            {
                throw new ArgumentNullException("resolverData.DependencyState");
            }

            #endregion

            var currentWidget = resolverData.CurrentWidget;
            var currentState = resolverData.DependencyState;

            // Same lookup as packing. Without a ContentBlockId dataStore, the widget's settings
            // and associations are returned as they came.
            var contentWidgetSettings = XElement.Load(new StringReader(currentWidget.Settings));
            var dataStoreNode = contentWidgetSettings.Descendants("dataStore").FirstOrDefault(a =>
            {
                var fwElement = a.Element("Property");
                return fwElement != null && fwElement.Value == "ContentBlockId";
            });
            if (dataStoreNode != null)
            {
                var valueNode = dataStoreNode.Descendants("Value").First();

                // Guid.Parse throws if the value is not a GUID, such as a plain numeric id.
                var previousContentBlockGuid = Guid.Parse(valueNode.Value);

                // Matches both type and GUID. An entry missing from the manifest state stops the
                // unpack with an exception.
                var contentDependency = currentState.FirstOrDefault(d => d.DependencyType == WidgetTypeName && d.DependencyId == previousContentBlockGuid);
                if (contentDependency == null)
                {
                    throw new Exception("Missing data from manifest - ContentData: " + previousContentBlockGuid);
                }

                // Only an entry with an empty LocalId is resolved here. A non-empty LocalId is
                // used directly as the content id.
                if (string.IsNullOrEmpty(contentDependency.LocalId))
                {
                    // Recovers the packed title, HTML and same-folder flag written during packing.
                    var contentBaseSummary = PBXmlSerializer.DeserializeObject<PackedContentBlock>(contentDependency.DependencyData);
                    if (!contentBaseSummary.IsLocal)
                    {
                        // if content shared then need to check if the shared destination already has 
                        // a content block with same name
                        // first check if there is one
                        var criteria = new ContentCriteria();
                        // Shared blocks are matched by title within the shared folder, and the first
                        // result wins when several content items share that title.
                        criteria.AddFilter(ContentProperty.Title, CriteriaFilterOperator.EqualTo, contentBaseSummary.Title);
                        // This fixed folder id is also where non-local content is added below, so
                        // a block created by an earlier unpack can be found here by title.
                        criteria.AddFilter(ContentProperty.FolderId, CriteriaFilterOperator.EqualTo, 2147483645L);
                        var results = ContentManager.GetList(criteria);
                        // The first match's id becomes LocalId as invariant-culture text, and no
                        // new content is created.
                        if (results.Count > 0)
                        {
                            //set it value
                            contentDependency.LocalId = results[0].Id.ToString(CultureInfo.InvariantCulture);
                        }
                    }

                    // Reached for a local block, or for a shared block with no title match.
                    if (string.IsNullOrEmpty(contentDependency.LocalId))
                    {

                        // Local blocks go into containerFolderId, and others go into the fixed
                        // folder searched above. New content is marked not searchable.
                        var contentData = new ContentData
                                              {
                                                  Html = contentBaseSummary.Html,
                                                  Title = contentBaseSummary.Title,
                                                  FolderId = contentBaseSummary.IsLocal ? containerFolderId : 2147483645L,
                                                  IsSearchable = false
                                              };

                        // The first dependent-data entry named headercontent, in any case, with a
                        // non-empty value becomes an h1. It replaces the HTML only of a block
                        // titled header in any case. For example, the value Spring Sale with the
                        // title Header gives Html "<h1>Spring Sale</h1>".
                        if (resolverData.DependentDataList != null)
                        {
                            string headerText = string.Empty;

                            List<object> headerList = (from dependentData in resolverData.DependentDataList
                                                       where
                                                           dependentData.ObjectName.ToLower() == "headercontent" &&
                                                           dependentData.ObjectValue != null &&
                                                           !string.IsNullOrEmpty(dependentData.ObjectValue.ToString())
                                                       select dependentData.ObjectValue).ToList();
                            if (headerList.Any())
                            {
                                headerText = "<h1>" + headerList[0] + "</h1>";
                            }

                            if (contentBaseSummary.Title.ToLower() == "header" && !string.IsNullOrEmpty(headerText))
                            {
                                contentData.Html = headerText;
                            }
                        }

                        try
                        {
                            // Any failure from Add is replaced by a plain Exception naming the
                            // container folder.
                            contentData = ContentManager.Add(contentData);
                        }
                        catch (Exception)
                        {
                            throw new Exception("Could not add content to folder " + containerFolderId);
                        }
                        if (contentData == null)
                        {
                            throw new Exception("Could not add content to folder " + containerFolderId);
                        }

                        // Storing the new id on the dependency makes later widgets with the same
                        // GUID reuse this content instead of adding a copy.
                        contentDependency.LocalId = contentData.Id.ToString(CultureInfo.InvariantCulture);
                    }
                }


                // long.Parse throws if the LocalId is not numeric.
                long contentId = long.Parse(contentDependency.LocalId);

                //update the current state
                valueNode.Value = contentDependency.LocalId.ToString(CultureInfo.InvariantCulture);

                //update the current widget
                var updatedSettings = new StringBuilder();
                using (var writer = new StringWriter(updatedSettings))
                {
                    contentWidgetSettings.Save(writer, SaveOptions.DisableFormatting);
                }

                // As in packing, the utf-16 declaration added by saving through a StringWriter is
                // removed.
                currentWidget.Settings = updatedSettings.ToString().Replace(@"<?xml version=""1.0"" encoding=""utf-16""?>", @"");


                // Replaces any existing associations with one link to the resolved content, in the
                // request's content language.
                currentWidget.Associations = new List<ObjectData>{ new ObjectData
                    {
                        ObjectId = contentId,
                        ObjectType = EkEnumeration.CMSObjectTypes.Content,
                        ObjectLanguage = RequestInformation.ContentLanguage
                    }};
            }

            // Returns the same state list passed in, whose entries may now carry LocalId values.
            return new DependencyResolverData { DependencyState = currentState, CurrentWidget = currentWidget };

        }
        #endregion

        /// <summary>
        /// The shape that PBXmlSerializer writes into DependencyData during packing and reads back
        /// during unpacking.
        /// </summary>
        public class PackedContentBlock
        {
            /// <summary>
            /// Set during packing to the same GUID as the dependency's DependencyId.
            /// </summary>
            public Guid Id;
            public string Title;
            public string Html;
            public bool IsLocal;
        }

    }
}
