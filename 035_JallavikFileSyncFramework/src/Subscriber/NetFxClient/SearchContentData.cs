using System;

namespace Jallavik.FileSync.Framework.Subscriber.NetFxClient
{
    /// <summary>
    /// What the publishing service reads of a content item (or asset) to index it: its row of
    /// get_publishwork_docs / get_publishassetwork_docs, the published file and the summary it
    /// derives. Text values start empty, not null, as the service compares them with "".
    /// </summary>
    [Serializable]
    public class SearchContentData
    {
        public long ID { get; set; }
        public int Language { get; set; }
        public int Type { get; set; }
        public int ContentSubType { get; set; }
        public long FolderID { get; set; }
        public string FolderPath { get; set; } = "";
        public string SearchFolderPath { get; set; } = "";
        public string Title { get; set; } = "";
        public string Html { get; set; } = "";
        public string Summary { get; set; } = "";
        public string Comments { get; set; } = "";
        public string QuickLink { get; set; } = "";
        public string AssetPubFile { get; set; } = "";
        public long FileSize { get; set; }
        public string Author { get; set; } = "";
        public string LastAuthor { get; set; } = "";
        public bool IsPrivate { get; set; }
        public int MetaCount { get; set; }
        public string TaxonomyCategory { get; set; } = "";
        public string DisabledTaxonomyCategory { get; set; } = "";
        public string Tags { get; set; } = "";
        public DateTime GoLiveDate { get; set; }
        public int ExpiryAction { get; set; }
        public DateTime ExpiryDate { get; set; }
        public DateTime DateCreated { get; set; }
        public DateTime DateModified { get; set; }
        public long InheritPermissionsFrom { get; set; }
        public int Searchable { get; set; }
        public long XmlConfigID { get; set; }
        public string XmlConfigName { get; set; } = "";
    }
}
