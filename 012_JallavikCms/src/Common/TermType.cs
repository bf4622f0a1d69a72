namespace Jallavik.Cms.Common
{
    /// <summary>
    /// Defines whether a term is a single term or a set of terms.
    /// </summary>
    public enum TermType
    {
        /// <summary>
        /// SingleTerm is 0 and therefore the default for an unset value.
        /// </summary>
        SingleTerm,
        SetTerm
    }
}
