/*
 * Shows a sync profile's synchronizable files, starting at the local site path, and loads further
 * paths on request. GetFiles reads the profile that InitializeView stored in the view's Data, so
 * InitializeView must succeed first.
 */
using Jallavik.Cms.Sync.Client;

namespace Jallavik.Cms.Sync.Presenters
{
    public class SyncFilesPresenter
    {
        private ISyncFilesView _view;

        public SyncFilesPresenter(ISyncFilesView view)
        {
            _view = view;
        }

        public void InitializeView(long id)
        {
            try
            {
                var profile = Profile.GetProfile(id);
                // An unknown id leaves the view unbound and shows no error.
                if (profile != null)
                {
                    _view.Data = profile;
                    _view.Files = profile.GetSynchronizableFiles(
                        profile.Parent.LocalSite.SitePath, false);
                    _view.Bind();
                }
            }
            catch
            {
                // Every failure, including a missing parent or local site, ends in this one
                // generic message.
                _view.DisplayError("Unknown error");
            }
        }

        public FileSyncNode GetFiles(string path)
        {
            return _view.Data.GetSynchronizableFiles(path, false);
        }
    }
}
