namespace Jallavik.Cms
{
    /// <summary>
    /// An interface to allow a class implementing this interface to be
    /// serialized to an xml string.
    /// </summary>
    public interface IXML
    {
        /// <summary>
        /// Serializes this object into an XML string.
        /// </summary>
        /// <returns>
        /// A string containing XML.
        /// </returns>
        string SerializeToXML();
    }
}
