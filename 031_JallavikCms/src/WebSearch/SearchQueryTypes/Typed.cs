namespace Jallavik.Cms.WebSearch.SearchQueryTypes
{
    using System;

    /// <summary>
    /// The document type that a search text names with a "type:" suffix, as the providers append
    /// it (" type:html", " type:documents", ...).
    /// </summary>
    public class Typed
    {
        private const string TypePrefix = "type:";

        private readonly string text;

        public Typed(string text)
        {
            this.text = text ?? string.Empty;
        }

        /// <summary>
        /// Whether the text names a document type.
        /// </summary>
        public bool IsTyped()
        {
            return this.text.IndexOf(TypePrefix, StringComparison.OrdinalIgnoreCase) >= 0;
        }

        /// <summary>
        /// The document type named after "type:" (all when it names none), which is taken out of
        /// the given text: "cats type:images" gives images and leaves "cats ".
        /// </summary>
        public SearchDocumentType GetDocumentType(ref string text)
        {
            int index = text.IndexOf(TypePrefix, StringComparison.OrdinalIgnoreCase);
            if (index < 0)
            {
                return SearchDocumentType.all;
            }

            int end = index + TypePrefix.Length;
            while (end < text.Length && !char.IsWhiteSpace(text[end]))
            {
                end++;
            }

            string name = text.Substring(index + TypePrefix.Length, end - index - TypePrefix.Length);
            text = text.Remove(index, end - index);
            object type = Utils.StringToEnum(typeof(SearchDocumentType), name);
            return type == null ? SearchDocumentType.all : (SearchDocumentType)type;
        }
    }
}
