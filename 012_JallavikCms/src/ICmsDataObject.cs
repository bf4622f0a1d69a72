namespace Jallavik.Cms
{
    /// <summary>
    /// Data objects identified by a long Id.
    /// </summary>
    public interface ICmsDataObject
    {
        /// <summary>
        /// The Id of the data object.
        /// </summary>
        long Id
        {
            get;
            set;
        }
    }
}
