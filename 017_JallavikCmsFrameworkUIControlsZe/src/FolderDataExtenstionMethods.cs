namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using Jallavik.Cms;

    /// <summary>
    /// The folder data extenstion methods.
    /// </summary>
    public static class FolderDataExtenstionMethods
    {
        /// <summary>
        /// An extenstion method that calls the visitors visit method.
        /// </summary>
        /// <param name="folderData">
        /// The folder data.
        /// </param>
        /// <param name="visitor">
        /// The visitor.
        /// </param>
        public static void Accept(this FolderData folderData, IFolderDataVisitor visitor)
        {
            // A null folder is ignored; dynamic dispatch picks the visitor's Visit overload from
            // the runtime type of both objects.
            if (folderData != null)
            {
                ((dynamic)visitor).Visit((dynamic)folderData);
            }
        }
    }
}
