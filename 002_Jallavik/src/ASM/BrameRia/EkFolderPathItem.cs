namespace Jallavik.ASM.BrameRia
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.IO;
    using Jallavik.ASM.EkDavProtocol.Server;
    using Jallavik.Cms.UI.CommonUI;

    /// <summary>
    /// The CMS's side of a DAV item, between the protocol's item (001) and the folders, resources
    /// and lock-null items of this assembly: the CMS APIs they act through, and the copy, move
    /// and delete of the item itself that their CopyTo, MoveTo and Delete run after checking
    /// locks and destinations.
    /// </summary>
    public abstract class EkFolderPathItem : Jallavik.ASM.EkDavProtocol.Server.EkFolderPathItem
    {
        private ApplicationAPI applicationApi;
        private Jallavik.Cms.API.Metadata metaDataApi;

        protected EkFolderPathItem(string id, string name, string path, DateTime created, DateTime modified, long userId, int loginToken,
                int contentLanguage, long taxonomyId, long contentId, bool isInWorkArea, string contentStatus)
            : base(id, name, path, created, modified, userId, loginToken, contentLanguage, taxonomyId, contentId, isInWorkArea, contentStatus)
        {
        }

        /// <summary>The site's API for this item, made when first used.</summary>
        public ApplicationAPI ApplicationAPI
        {
            get { return applicationApi ?? (applicationApi = new ApplicationAPI()); }
        }

        /// <summary>The metadata API, made when first used.</summary>
        public Jallavik.Cms.API.Metadata MetaDataAPI
        {
            get { return metaDataApi ?? (metaDataApi = new Jallavik.Cms.API.Metadata()); }
        }

        /// <summary>
        /// Copies this item to destName: a folder as a new, empty folder in destFolder (returned, so
        /// its children can follow); a resource's file as a new resource in destFolder or, with no
        /// destFolder, over the resource destItem. A lock-null item has nothing to copy.
        /// </summary>
        internal EkDavFolder CopyThisItem(EkDavFolder destFolder, IEkFolderPathItem item, EkFolderPathItem destItem, string destName)
        {
            if (this is EkDavFolder)
            {
                destFolder.CreateFolder(destName);
                return destFolder.FindChild(destName) as EkDavFolder;
            }

            EkDavResource resource = this as EkDavResource;
            if (resource != null)
            {
                string contentType = resource.ContentType;
                using (MemoryStream buffer = new MemoryStream())
                {
                    resource.WriteToStream(buffer, 0, -1);
                    buffer.Position = 0;
                    if (destFolder != null)
                    {
                        destFolder.CreateResource(destName, buffer, contentType);
                    }
                    else
                    {
                        ((EkDavResource)destItem).SaveFromStream(buffer, contentType);
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Moves this item from srcFolder into destFolder under destName: copied there, then
        /// deleted here.
        /// </summary>
        internal void MoveThisItem(EkDavFolder destFolder, string destName, EkDavFolder srcFolder)
        {
            CopyThisItem(destFolder, null, null, destName);
            DeleteThisItem();
        }

        /// <summary>
        /// Deletes this item from the CMS: a folder through the content API, a resource's content
        /// (found by its asset id), a lock-null item's placeholder row.
        /// </summary>
        internal void DeleteThisItem()
        {
            if (this is EkDavFolder)
            {
                ApplicationAPI.EkContentRef.DeleteFolderById(Convert.ToInt64(ID));
            }
            else if (this is EkDavResource)
            {
                ApplicationAPI.EkContentRef.DeleteContent(ApplicationAPI.EkContentRef.GetContentIDForAssetID(ID));
            }
            else
            {
                using (SqlConnection connection = new SqlConnection(ConnectionString))
                using (SqlCommand command = connection.CreateCommand())
                {
                    connection.Open();
                    command.CommandText = "DELETE FROM Dav_LockNull WHERE id = @ID";
                    command.Parameters.Add("@ID", SqlDbType.VarChar).Value = ID;
                    command.ExecuteNonQuery();
                }
            }
        }
    }
}
