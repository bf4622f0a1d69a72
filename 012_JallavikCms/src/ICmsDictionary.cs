namespace Jallavik.Cms
{

    /// <summary>
    /// Represents Jallavik.Cms.ICmsDictionary
    /// </summary>
    public interface ICmsDictionary : IBaseCMSAPI<CmsDictionaryData, CmsDictionaryProperty>, ICmsObject
    {
        /// <summary>
        /// Returns the value of the specified dictionary key.
        /// </summary>
        /// <param name="CmsDictionary">The dictionary associated to the key.</param>
        /// <param name="name">The name of the key for which the value is to be retrieved.</param>
        /// <returns>Returns a string specifying the value of the specified dictionary key.</returns>
        string GetValue(string CmsDictionary, string name);

        /// <summary>
        /// Sets the value of the specified dictionary key.
        /// </summary>
        /// <param name="CmsDictionary">The dictionary associated to the key.</param>
        /// <param name="name">The name of the key for which the value is to be set.</param>
        /// <param name="value">The value to which dictionary key is to be set.</param>
        void SetValue(string CmsDictionary, string name, string value);

        /// <summary>
        /// Puts the system dictionary data in memory.
        /// </summary>
        /// <returns>Returns a list of CmsDictionaryData.</returns>
        System.Collections.Generic.List<CmsDictionaryData> Load();

        /// <summary>
        /// Refreshes the dictionary data in memory i.e. removes the current dictionary data in memory and replaces it with the new list.
        /// </summary>
        /// <returns>Returns a list of CmsDictionaryData.</returns>
        System.Collections.Generic.List<CmsDictionaryData> Reload();

        /// <summary>
        /// Replaces the variables inside specified text with their respective values. Variables should not contain the braces i.e. the variables should be specified as ab and not {ab}.
        /// </summary>
        /// <param name="text">Contents of text to undergo the variable substitution.</param>
        /// <returns>Returns a string containing the input text passed to this method after replacing all the variables present in this text with their respective values.</returns>
        string Format(string text);

    }

}
