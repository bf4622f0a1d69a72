namespace Jallavik.Cms.Framework.UI
{
    using System.ComponentModel;

    /// <summary>
    ///     Provides logic for handling files.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public abstract class File : AggregatableComponent
    {
        #region Fields

        /// <summary>
        ///     The unique identifier of the file.
        /// </summary>
        public string ID;

        /// <summary>
        /// The path to the file.
        /// </summary>
        public string Path;

        #endregion
    }
}
