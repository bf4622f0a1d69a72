/*
 * A taxonomy node record with string values and two boolean flags, handed to the host through
 * SetTreeViewData.
 */
namespace Jallavik.Profile
{
    public class TaxonomyTree
    {
        public string Id { get; set; }

        public string FolderId { get; set; }

        public string LanguageId { get; set; }

        public string Path { get; set; }

        public string Depth { get; set; }

        public string Title { get; set; }

        public bool HasChildren { get; set; }

        public bool HasItems { get; set; }

        public string Share { get; set; }
    }
}
