/*
 * Loads the list of custom entities and the stored "custom" scope configuration into an edit view,
 * then saves the edited configuration. InitializeView binds the view, falling back to an empty
 * configuration when none is stored, and shows any exception as an error message. Save gives an
 * unnamed configuration the "custom" name and enables sync before saving, and clears the profile
 * cache afterwards even when the save fails.
 */
using System;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Cache;
using Jallavik.Cms.Sync.Client;
using Jallavik.Cms.Site;
using System.Data.SqlClient;
using Jallavik.Cms;

namespace Jallavik.Cms.Sync.Presenters
{
    public class SyncCustomConfigPresenter : SyncPresenterBase
    {
        #region Fields

        private ISyncCustomConfigView _view;
        private SiteAPI _siteApi;
        private EkSite _EkSite;

        #endregion

        #region Constructors

        public SyncCustomConfigPresenter(ISyncCustomConfigView view): base(view)
        {
            _view = view;
            _siteApi = new SiteAPI();
            _EkSite = new EkSite(_siteApi.RequestInformationRef);
        }

        #endregion

        #region Methods

        public void InitializeView(CustomConfigPresentationMode mode)
        {
            try
            {
                _view.AvaillableEntities = _EkSite.GetAllCustomEntities();
                ScopeConfiguration configScope = ScopeConfiguration.GetScopeConfiguration("custom");
                if (configScope != null)
                {
                    _view.scopeConfig = configScope;
                }
                else
                {
                    // A new configuration gives the view something to bind to when no custom scope
                    // has been saved yet.
                    _view.scopeConfig = new ScopeConfiguration();
                }
                _view.Bind();
            }
            catch (Exception ex)
            {
                _view.DisplayError(string.Format("Error obtaining Custom Config Data: {0}", ex.Message));
            }
        }

        public void Save(ScopeConfiguration scopeconfig)
        {
            try
            {
                // An empty name is treated as a first save: naming it "custom" lets
                // InitializeView's lookup find it later, and sync is switched on only in this
                // case.
                if (string.IsNullOrEmpty(scopeconfig.Name))
                {
                    scopeconfig.Name = "custom";
                    scopeconfig.SyncEnabled = true;
                }
                scopeconfig.Save();
            }
            catch (SqlException)
            {
                 _view.DisplayError("Problem saving the data");
            }
            finally
            {
                // Only a SqlException is shown to the view; other exceptions still propagate,
                // after this cache entry has been cleared.
                ApplicationCache.Invalidate(SyncProfilePresenter.cacheKey);
            }

        }

        #endregion
    }

}
