namespace Jallavik.Cms.Content.Targeting.Rules
{
    /// <summary>
    /// A list of constants for checking the value of an Operator in a rule template.
    /// Can be used if the developer wants to return the unique string for an operator.
    /// </summary>
    public static class RuleOperatorValueConstants
    {
        /// <summary>
        /// (Equals) operator string constant.
        /// </summary>
        public const string Equals = "Equals";

        /// <summary>
        /// (NotEquals) operator string constant.
        /// </summary>
        public const string NotEquals = "NE";

        /// <summary>
        /// (Contains) operator string constant.
        /// </summary>
        public const string Contains = "Contains";

        /// <summary>
        /// (StartsWith) operator string constant.
        /// </summary>
        public const string StartsWith = "StartsWith";

        /// <summary>
        /// (EndsWith) operator string constant.
        /// </summary>
        public const string EndsWith = "EndsWith";
    }
}
