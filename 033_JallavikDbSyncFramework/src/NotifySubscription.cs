/*
 * Tells the content web service on one or both sites about newly synchronized content. Local and
 * remote URLs that are equal after trimming trailing slashes, ignoring case, are rejected first.
 * The direction then picks which sites to notify, each paired with its own version. For each site
 * it builds a SOAP client, with the binding chosen by the URL scheme. It calls either the general
 * notify operation or the one that takes a type, depending on the provider.
 */
using System;
using System.Net;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;
using System.ServiceModel;
using Jallavik.Sync.Entities;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using System.Collections.Generic;

namespace Jallavik.DbSync.Framework {
	internal class NotifySubscription {

		internal const string ServiceUrl = "/workarea/webservices/webserviceapi/content/content.asmx";

		internal static void Notify(string localWebUri, string remoteWebUri, SyncScopeProvider provider, Direction direction, long localVersion, long remoteVersion)
		{
			string url = localWebUri.TrimEnd('/');
			if (String.Compare(url, remoteWebUri.TrimEnd('/'), true) == 0)
			{
                throw new InvalidCmsConfigurationException(string.Format("Local Web URL '{0}' cannot be the same as remote Web URL '{1}'. Please verify the databases, IIS Sites, the Web.config and ServerInfo files on both servers.", localWebUri.TrimEnd('/'), remoteWebUri.TrimEnd('/')));
			}

			Dictionary<string, long> sites = new Dictionary<string, long>();

			// Pull notifies only the remote site, with remoteVersion, and Push notifies only the
			// local site. Any other direction notifies both, remote first.
			switch (direction)
			{
				case Direction.Pull:
					sites.Add(remoteWebUri.TrimEnd('/') + ServiceUrl, remoteVersion);
					break;
				case Direction.Push:
					sites.Add(localWebUri.TrimEnd('/') + ServiceUrl, localVersion);
					break;
				// The URL check above guarantees that these two keys differ, so the second Add
				// cannot hit a duplicate key.
				default:
					sites.Add(remoteWebUri.TrimEnd('/') + ServiceUrl, remoteVersion);
					sites.Add(localWebUri.TrimEnd('/') + ServiceUrl, localVersion);
					break;
			}

			if (sites.Count > 0)
			{
				foreach (KeyValuePair<string, long> site in sites)
				{
					// The callback is process-wide and accepts a certificate only when no SSL
					// policy error is reported. It is reset to null at the end of each pass.
					ServicePointManager.ServerCertificateValidationCallback = new RemoteCertificateValidationCallback((sender, certificate, chain, sslPolicyErrors) => sslPolicyErrors == SslPolicyErrors.None);

                    string bindingName = "ContentSoap";
                    if (site.Key.StartsWith("https"))
                    {
                        bindingName += "Secure";
                    }
                    ContentWebService.ContentSoapClient contentClient = new ContentWebService.ContentSoapClient(bindingName, new EndpointAddress(site.Key));

					if (provider == SyncScopeProvider.MultipleSync)
					{
						contentClient.NotifySubscriptionForSynchronizedContentAsync(null, null, site.Value);
					}
					else
					{
						// The provider's enum value, converted to Int16, tells the service which
						// type of content was synchronized.
						contentClient.NotifySubscriptionForSynchronizedContentByTypeAsync(null, null, site.Value, Convert.ToInt16(provider));
					}

					contentClient.Close();
					ServicePointManager.ServerCertificateValidationCallback = null;
				}
			}
		}
	}
}
