namespace Jallavik.Cms.Controls {
    /// <summary>
    /// Utility enumerator for specifying a configuration item or boolean value.
    /// <seealso cref="XsltOverride"/>
    /// </summary>
    public enum ConfigOrBool {
        /// <summary>
        /// Implies that a configuration item will specify the state.
        /// </summary>
        ConfigSpecified,
        /// <summary>
        /// Implies that the state is true.
        /// </summary>
        True,
        /// <summary>
        /// Implies that the state is false.
        /// </summary>
        False
    }
}
