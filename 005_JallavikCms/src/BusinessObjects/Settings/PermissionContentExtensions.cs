namespace Jallavik.Cms.BusinessObjects.Settings
{
    using System.Collections;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.DataIO;
    using Collection = Microsoft.VisualBasic.Collection;

    /// <summary>
    /// The permission calls PermissionManager makes on EkContent with a UserPermissionData. They
    /// build the keyed permission row (item, holder, one flag per right) that the content layer's
    /// permission functions read: read-only and library read-only are set when any write right of
    /// their kind is given, and a read-only holder is sent no write rights.
    /// </summary>
    internal static class PermissionContentExtensions
    {
        /// <summary>Adds the permission row of <paramref name="data"/>.</summary>
        public static void AddPermission(this EkContent content, UserPermissionData data)
        {
            var row = new Hashtable();
            Collection keyed = ToRow(data);
            row["FolderId"] = data.FolderId;
            row["ContentId"] = data.ContentId;
            foreach (string key in new[] { "UserID", "UserGroupID", "ReadOnly", "TransverseFolder", "Add", "Edit", "Delete", "Restore", "AddFolders", "EditFolders", "DeleteFolders", "EditApprovals", "Collections", "ReadOnlyLib", "AddToHyperlinkLib", "AddToImageLib", "AddToFileLib", "OverwriteLib" })
            {
                row[key] = keyed[key];
            }
            new EkContentRW(content.RequestInformation).AddItemPermission(row);
        }

        /// <summary>Writes the rights of <paramref name="data"/> to its existing permission row.</summary>
        public static void UpdatePermission(this EkContent content, UserPermissionData data)
        {
            content.UpdateItemPermissionv2_0(ToRow(data));
        }

        private static Collection ToRow(UserPermissionData data)
        {
            bool anyRight = data.CanAdd || data.CanAddFolders || data.CanDelete || data.CanApprove || data.CanDeleteFolders || data.CanEdit
                || data.CanEditApprovals || data.CanEditCollections || data.CanEditFolders || data.CanRestore;
            bool anyLibraryRight = data.CanAddToHyperlinkLib || data.CanAddToImageLib || data.CanAddToFileLib || data.CanOverwriteLib;
            bool rights = !data.IsReadOnly;
            bool libraryRights = !data.IsReadOnlyLib;

            var row = new Collection();
            row.Add(data.FolderId, "FolderID");
            row.Add(data.ContentId, "ContentID");
            row.Add(data.UserId, "UserID");
            row.Add(data.GroupId, "UserGroupID");
            row.Add(Flag(data.IsReadOnly || anyRight), "ReadOnly");
            row.Add(Flag(data.CanTraverseFolders), "TransverseFolder");
            row.Add(Flag(rights && data.CanAdd), "Add");
            row.Add(Flag(rights && data.CanEdit), "Edit");
            row.Add(Flag(rights && data.CanDelete), "Delete");
            row.Add(Flag(rights && data.CanRestore), "Restore");
            row.Add(Flag(rights && data.CanAddFolders), "AddFolders");
            row.Add(Flag(rights && data.CanEditFolders), "EditFolders");
            row.Add(Flag(rights && data.CanDeleteFolders), "DeleteFolders");
            row.Add(Flag(rights && data.CanEditApprovals), "EditApprovals");
            row.Add(Flag(rights && data.CanEditCollections), "Collections");
            row.Add(Flag(data.IsReadOnlyLib || anyLibraryRight), "ReadOnlyLib");
            row.Add(Flag(libraryRights && data.CanAddToHyperlinkLib), "AddToHyperlinkLib");
            row.Add(Flag(libraryRights && data.CanAddToImageLib), "AddToImageLib");
            row.Add(Flag(libraryRights && data.CanAddToFileLib), "AddToFileLib");
            row.Add(Flag(libraryRights && data.CanOverwriteLib), "OverwriteLib");
            return row;
        }

        private static int Flag(bool value)
        {
            return EkFunctions.ConvertToInt(value);
        }
    }
}
