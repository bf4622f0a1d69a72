/*
 * Enumerates 23 permission request kinds with implicit values from Add = 0 to EditApprovals = 22,
 * so inserting a member renumbers every one after it.
 */
namespace Jallavik.Cms.Settings
{
    using System.ServiceModel;
    using System.ServiceModel.Activation;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.User;

    public enum PermissionRequestType
    {
        Add,
        Edit,
        Delete,
        Restore,
        Readonly,
        ReadonlyLib,
        AddToImageLib,
        AddToFileLib,
        AddToHyperlinkLib,
        AddToQuicklinkLib,
        IsLoggedIn,
        IsAdmin,
        OverwriteLib,
        AddFolders,
        EditFolders,
        DeleteFolders,
        HashTables,
        TransverseFolder,
        CreateTask,
        RedirectTask,
        DestructTask,
        Collections,
        EditApprovals
    }
}
