namespace Jallavik.Cms.Content
{
    /// <summary>
    /// The properties of a Metadata type that can be evaluated or sorted against.
    /// </summary>
    public enum MetadataTypeProperty
    {
        /// <summary>
        /// Id
        /// </summary>
        Id,
        /// <summary>
        /// The metadata name
        /// </summary>
        Name,
        /// <summary>
        /// The language identifier
        /// </summary>
        Language,
        /// <summary>
        /// The metadata is a required field
        /// </summary>
        Requried,
        /// <summary>
        /// The type of object the metadata is applied to
        /// </summary>
        ObjectType,
        /// <summary>
        /// The names the metadata type DAL uses: the first ones name the members above, the others are columns of the metadata type view.
        /// </summary>
        Required = Requried,
        MetaDataObjectType = ObjectType,
        Title = ObjectType + 1,
        DefaultValue,
        TagType,
        IsEditable,
        Separator,
        CaseSensitive,
        RemoveDuplicate,
        IsSearchAllowed,
        IsDisplayable,
        IsSelectableOnly,
        AllowMultiple,
        SelectableText,
        MetaDataVisibility,

        // The landing page manager's names: the language, and the object type a definition is
        // constrained to (0: content).
        LanguageId = Language,
        ConstraintType = ObjectType
    }
}
