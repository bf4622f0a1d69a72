/*
 * Shows the files that can be restored for a relationship as a tree. InitializeView wraps the
 * relationship's restorable files under a root directory named "/" and binds it to the view. A
 * missing relationship, database errors and any other exception are reported as short messages.
 */
using Jallavik.Cms.Sync.Client;
using Jallavik.FileSync.Common;

namespace Jallavik.Cms.Sync.Presenters
{
    public class SyncRestorePresenter
    {
        private ISyncRestoreView _view;

        public SyncRestorePresenter(ISyncRestoreView view)
        {
            _view = view;
        }

        public void InitializeView(long relationshipId)
        {
            try
            {
                Relationship relationship = Relationship.GetRelationship(relationshipId);
                if (relationship != null)
                {
                    //Load sync files as a tree

                    FileSyncNode root = new FileSyncNode();
                    // The root is built here rather than loaded, so its Nodes are exactly the list
                    // returned by GetRestorableFiles.
                    root.IsDirectory = true;
                    root.Name = "/";
                    root.Path = "/";

                    root.Nodes = relationship.GetRestorableFiles();

                    _view.Files = root;

                    _view.Bind();
                }
                else
                {
                    _view.DisplayError("Relationship not found.");
                }
            }
            catch (System.Data.SqlClient.SqlException)
            {
                _view.DisplayError("Database error.");
            }
            catch (System.Exception)
            {
                _view.DisplayError("Unknown error.");
            }
        }

        public void RestoreFiles(FileSyncNode node)
        {
        }
    }
}
