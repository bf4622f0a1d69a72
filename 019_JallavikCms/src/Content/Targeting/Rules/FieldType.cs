namespace Jallavik.Cms.Content.Targeting.Rules
{
    /// <summary>
    /// Defines the different types of Fields.
    /// </summary>
    public enum FieldType
    {
        /// <summary>
        /// Kind of value a rule template field holds; drives which operators and input the field
        /// takes.
        /// </summary>
        String,
        Enum,
        Bool,
        Numeric,
        Date
    }
}
