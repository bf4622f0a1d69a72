/*
 * Fills a dialog view with local details: connection info from the site's connection string, the
 * host name, the sites with a positive id, and an IPv4 address of the host. Initialize runs the
 * three loaders in that order, and each one writes straight to the view.
 */
using Jallavik.Cms.Sync.Client;

namespace Jallavik.Cms.Sync.Presenters
{
    public class SyncDialogsPresenter
    {
        private readonly SiteAPI _siteApi;
        private readonly ISyncDialogsView _view;

        public SyncDialogsPresenter(ISyncDialogsView view)
        {
            _view = view;
            _siteApi = new SiteAPI();
        }

        public void Initialize()
        {
            LoadLocalConnection();
            LoadMultiSites();
            LoadServerIP();
        }

        private void LoadLocalConnection()
        {
            _view.LocalConnection = new ConnectionInfo(_siteApi.RequestInformationRef.ConnectionString);
            _view.ServerName = System.Net.Dns.GetHostName();
        }

        private void LoadMultiSites()
        {
            var sites = _siteApi.EkSiteRef.GetSites();
            if (sites == null)
                return;

            // An existing list is added to rather than replaced, so a second Initialize adds the
            // sites again.
            if (_view.MultiSites == null)
            {
                _view.MultiSites = new System.Collections.Generic.List<Jallavik.Cms.FolderData>();
            }

            foreach (var item in sites)
            {
                if (item.Id <= 0) continue;
                _view.MultiSites.Add(item);
            }
        }

        private void LoadServerIP()
        {
            var hostEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName());
            foreach (var ip in hostEntry.AddressList)
            {
                // Each IPv4 address overwrites the one before it, so the view keeps the last IPv4
                // entry; if there is none, the property is left unchanged.
                if (ip.AddressFamily == System.Net.Sockets.AddressFamily.InterNetwork)
                    _view.LocalServerIPAddress = ip;
            }
        }
    }
}
