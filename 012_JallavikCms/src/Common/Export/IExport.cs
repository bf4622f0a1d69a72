namespace Jallavik.Cms.Common.Export
{
    /// <summary>
    /// Jallavik content as XML 
    /// </summary>
    public interface IExport
    {
        /// <summary>
        /// Returns the exported content as bytes; the string overload below returns text.
        /// </summary>
        byte[] ExportToFile(object cmsObject);
        byte[] ExportToFile(object cmsObject, EkRequestInformation requestinfo);
        string ExportToString(object cmsObject);
    }
}
