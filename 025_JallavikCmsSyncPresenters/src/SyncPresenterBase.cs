/*
 * Base for presenters that report failures through an ISyncView. The constructor rejects a null
 * view with ArgumentException. DeleteProfile asks the profile's parent relationship to delete it
 * by id, and it turns SQL errors and a missing parent into view messages instead of exceptions.
 */
using Jallavik.Cms.Sync.Client;
using System;

namespace Jallavik.Cms.Sync.Presenters
{
    public class SyncPresenterBase
    {
        private ISyncView _view;

        public SyncPresenterBase(ISyncView view)
        {
            if (null == view)
            {
                throw new System.ArgumentException("view");
            }

            this._view = view;
        }

        public void DeleteProfile(Profile profile)
        {
            if (profile.Parent != null)
            {
                try
                {
                    profile.Parent.DeleteProfile(profile.Id);
                }
                catch (System.Data.SqlClient.SqlException)
                {
                    _view.DisplayError("SQL error occurred.");
                }
            }
            else
            {
                _view.DisplayError("Cannot delete a profile without a parent relationship.");
            }
        }
    }
}
