/*
 * Sets a profile's conflict policy from its sync direction, for either the ordinary or the
 * load-balanced policy: Up makes site A win and Down makes site B win. A null profile leaves
 * nothing changed.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.Cms.Sync.Client
{
	public static class ConflictResolutionResolver
	{
		#region Public Methods

		public static void SetConflictResolutionPolicy(Profile profile)
		{
			if (profile == null)
			{
				return;
			}

			switch (profile.Direction)
			{
				case SyncClientSyncDirection.Up:
					profile.ConflictResolution = CmsConflictResolutionPolicy.SiteAWins;
					break;
				case SyncClientSyncDirection.Down:
					profile.ConflictResolution = CmsConflictResolutionPolicy.SiteBWins;
					break;
				// Other directions, such as PassiveDown, keep whatever policy the profile already
				// has.
				default:
					break;
			}
		}

		public static void SetLoadBalancedConflictResolutionValue(Profile profile)
		{
			if (profile == null)
			{
				return;
			}

			switch (profile.Direction)
			{
				case SyncClientSyncDirection.Up:
					profile.LoadBalancedConflictResolution = CmsConflictResolutionPolicy.SiteAWins;
					break;
				case SyncClientSyncDirection.Down:
					profile.LoadBalancedConflictResolution = CmsConflictResolutionPolicy.SiteBWins;
					break;
				default:
					break;
			}
		}

		#endregion
	}
}
