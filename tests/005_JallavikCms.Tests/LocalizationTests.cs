/*
 * Tests the XLIFF round trip of a content item. The item is serialized with its aliases and read
 * back as a copy in the target language, and a hand-written XLIFF 1.1 header supplies the id,
 * folder and dates. Localization jobs are checked against the missing translation licence.
 * TestAliasManager answers the alias lookup the export makes with one fixed alias. The job check
 * runs in a separate AppDomain, and the static constructor fixes System.Web's encoder up front, so
 * that no test changes the configuration the others read.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Jallavik.Cms.BusinessObjects.Localization;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    /// <summary>
    /// The URL aliases in place of their SQL Server store (App.config registers this class for
    /// IAliasManager): content 12 has one user-defined alias.
    /// </summary>
    public class TestAliasManager : IAliasManager
    {
        /// <summary>
        /// Only stored for the caller; nothing in this class reads it.
        /// </summary>
        public EkRequestInformation RequestInformation { get; set; }
        public List<AliasData> GetList(AliasCriteria criteria)
        {
            // The criteria are ignored, so every lookup gets this one alias: Id 31 and
            // "spring/sale" reappear in the export as the group's resname and skeleton text, and
            // its target 12 and language 1033 match the exported content.
            return new List<AliasData> { new AliasData { Id = 31, Alias = "spring/sale", IsDefault = true, IsEnabled = true, TargetId = 12, LanguageId = 1033 } };
        }
        /// <summary>
        /// This and every member below throw NotSupportedException, so any code path that reaches
        /// one shows up as that exception in the test.
        /// </summary>
        public AliasData GetTarget(Uri url, long LanguageId) { throw new NotSupportedException(); }
        public AliasData Add(AliasData data) { throw new NotSupportedException(); }
        public AliasData Update(AliasData data) { throw new NotSupportedException(); }
        public void Delete(long AliasId) { throw new NotSupportedException(); }
        public void DeleteAll() { throw new NotSupportedException(); }
        public AliasData GetItem(long AliasId) { throw new NotSupportedException(); }
        public List<AliasData> GetListRef(ref AliasCriteria criteria) { throw new NotSupportedException(); }
        public AliasData GetAlias(long TargetId, int LanguageId, EkEnumeration.TargetType targetType) { throw new NotSupportedException(); }
        public void SetDefault(long TargetId, int LanguageId, EkEnumeration.TargetType targetType, long defaultAliasId) { throw new NotSupportedException(); }
        public bool IsValidJallavikAlias(string AliasName) { throw new NotSupportedException(); }
        public void UpdateAliasForContentExpire(long theTargetId, int theLanguageId, bool isRestored = false) { throw new NotSupportedException(); }
    }

    /// <summary>
    /// These tests reach ObjectFactory's container, which is built once for the process: they
    /// run apart from the tests of other collections.
    /// </summary>
    [CollectionDefinition("ObjectFactory container", DisableParallelization = true)]
    public class ObjectFactoryContainerCollection { }

    /// <summary>
    /// Joins the collection defined above, so these tests never run alongside tests of another
    /// collection.
    /// </summary>
    [Collection("ObjectFactory container")]
    public class LocalizationTests
    {
        /// <summary>
        /// A static constructor runs once, before the first test of the class, so the encoder is in
        /// place before the first serialization escapes markup.
        /// </summary>
        static LocalizationTests()
        {
            // Mono's System.Web reads its encoder from the web configuration the first time it
            // encodes markup, and so takes over the configuration of the whole process, which
            // ObjectFactory and the other tests read: it is given its default encoder first.
            System.Web.Util.HttpEncoder.Current = System.Web.Util.HttpEncoder.Default;
        }

        [Fact]
        public void AContentItemExportedToXliffIsImportedInTheTargetLanguage()
        {
            EkRequestInformation request = TestRequestInfo.Request();
            string folder = Path.Combine(Path.GetTempPath(), "LocalizationTests");
            // Content 12 in language 1033 is the alias's target and language, which is why the
            // alias group appears in the export.
            var source = new LocalizableContent(request, LocalizableCmsObjectType.Content, 12, 1033);
            source.contentData = new ContentData
            {
                Id = 12,
                LanguageId = 1033,
                FolderId = 5,
                Title = "Spring <sale>",
                Html = "<p>Hello &amp; <b>welcome</b></p>",
                Teaser = "<p>Short</p>",
                Status = "A",
                Type = 1,
            };

            // Serializes the source item, with its alias, into one XLIFF string; the same
            // temporary folder is given for both folder arguments.
            string xliff = new XliffSkeleton(request, folder, folder).Serialize(source, new DateTime(2024, 5, 1));

            // The alias's IsDefault and IsEnabled are written as "True", the string form of the
            // booleans.
            Assert.Contains("<xlf:group resname=\"31\" isdefault=\"True\" isenable=\"True\"><skeleton>spring/sale</skeleton></xlf:group>", xliff);

            var skeleton = new XliffSkeleton(request, folder, folder);
            // Only the header is read here; the body is read by the target's
            // DeserializeXliffSkeleton below.
            skeleton.DeserializeHeader(xliff);
            Assert.Equal(LocalizableCmsObjectType.Content, skeleton.TranslatableType);
            Assert.Equal(1033, skeleton.SourceLanguageID);

            // The -1 id is a placeholder: after deserializing, the id is 12, taken from the
            // skeleton, while the language stays the 1036 given here.
            var target = new LocalizableContent(request, skeleton.TranslatableType, -1, 1036);
            target.DeserializeXliffSkeleton(skeleton);

            Assert.Equal(12, target.Id);
            Assert.Equal(1036, target.LanguageId);
            Assert.Equal(5, target.contentData.FolderId);
            // The title comes back with its angle brackets entity-encoded, while the HTML body and
            // teaser come back exactly as written.
            Assert.Equal("Spring &lt;sale&gt;", target.Title);
            Assert.Equal("<p>Hello &amp; <b>welcome</b></p>", target.contentData.Html);
            Assert.Equal("<p>Short</p>", target.contentData.Teaser);
            Assert.Equal("A", target.contentData.Status);
        }

        [Fact]
        public void AVersion1XliffFileGivesTheContentItsDates()
        {
            EkRequestInformation request = TestRequestInfo.Request();
            string folder = Path.Combine(Path.GetTempPath(), "LocalizationTests");
            // The header carries the type, both languages, the id, the folder and three dates as
            // properties, and the body holds only a translated title.
            string xliff =
                "<xlf:xliff version=\"1.1\" xmlns:xlf=\"urn:oasis:names:tc:xliff:document:1.1\"><xlf:file original=\"cont12\" source-language=\"en-US\" target-language=\"fr-FR\" datatype=\"html\">" +
                "<xlf:header><xlf:prop-group name=\"Jallavik\">" +
                "<xlf:prop prop-type=\"CmsTranslatableType\">Content</xlf:prop><xlf:prop prop-type=\"SourceLanguageId\">1033</xlf:prop><xlf:prop prop-type=\"TargetLanguageId\">1036</xlf:prop>" +
                "<xlf:prop prop-type=\"Id\">12</xlf:prop><xlf:prop prop-type=\"FolderId\">5</xlf:prop>" +
                "<xlf:prop prop-type=\"DateModified\">2024-05-01T10:00:00</xlf:prop><xlf:prop prop-type=\"GoLiveDate\">2024-06-01T08:00:00</xlf:prop><xlf:prop prop-type=\"ExpireDate\">2025-06-01T08:00:00</xlf:prop>" +
                "</xlf:prop-group></xlf:header><xlf:body><xlf:group resname=\"Title\"><skeleton>Soldes</skeleton></xlf:group></xlf:body></xlf:file></xlf:xliff>";

            var skeleton = new XliffSkeleton(request, folder, folder);
            skeleton.DeserializeHeader(xliff);
            var target = new LocalizableContent(request, skeleton.TranslatableType, -1, 1036);
            target.DeserializeXliffSkeleton(skeleton);

            Assert.Equal(12, target.Id);
            Assert.Equal(5, target.contentData.FolderId);
            // The header's ISO strings parse to DateTimes with no time zone; Assert.Equal compares
            // ticks only, so these plain constructors match them.
            Assert.Equal(new DateTime(2024, 5, 1, 10, 0, 0), target.contentData.DateModified);
            Assert.Equal(new DateTime(2024, 6, 1, 8, 0, 0), target.contentData.GoLiveDate);
            Assert.Equal(new DateTime(2025, 6, 1, 8, 0, 0), target.contentData.ExpireDate);
        }

        /// <summary>
        /// Reads a localization job in an application domain of its own: the licence check reads
        /// its settings through System.Web, which under Mono takes over the configuration of the
        /// domain that the other tests read.
        /// </summary>
        public class JobReader : MarshalByRefObject
        {
            /// <summary>
            /// Runs inside the separate domain and returns only a string, either "read" or the
            /// exception's message, across the domain boundary.
            /// </summary>
            public string ReadAJob()
            {
                try
                {
                    new L10nManager(TestRequestInfo.Request()).GetJobByID(1);
                    return "read";
                }
                catch (Exception ex)
                {
                    return ex.Message;
                }
            }
        }

        [Fact]
        public void LocalizationJobsStayBehindTheTranslationLicence()
        {
            // The new domain reuses the current setup, so it loads the same configuration file and
            // assemblies as the test domain.
            AppDomain domain = AppDomain.CreateDomain("LocalizationTests", null, AppDomain.CurrentDomain.SetupInformation);
            try
            {
                // JobReader derives from MarshalByRefObject, so this returns a proxy and ReadAJob
                // runs in the new domain.
                var reader = (JobReader)domain.CreateInstanceAndUnwrap(typeof(JobReader).Assembly.FullName, typeof(JobReader).FullName);

                // No licence key is installed, so no job is read, started or cancelled.
                Assert.EndsWith("- Translation", reader.ReadAJob());
            }
            finally
            {
                // Unloaded in finally, so the domain and whatever configuration System.Web loaded
                // into it are discarded even when the assertion fails.
                AppDomain.Unload(domain);
            }
        }
    }
}
