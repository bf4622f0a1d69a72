/*
 * Narrows a user default preference select to rows whose UserId belongs to one of the requested
 * users and that pass the timestamp filter. It reads the users_tracking table when the site
 * version is compatible with the Approval functionality, and the users table otherwise.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
	[System.Serializable]
	[QueryBuilderClass]
	public class UserDefaultPreferenceTblQueryBuilder : BaseTableQueryBuilder, IUsersSyncQueryBuilder
	{
		public UserDefaultPreferenceTblQueryBuilder(VersionDetail siteVersion)
			: base(siteVersion)
		{

		}

		/// <summary>
		/// userIdFilter is placed verbatim into an in (...) list, so "3,8" yields usr.user_id in
		/// (3,8). The select statement must alias the synced table as t, because both the appended
		/// predicate and the timestamp clause refer to t.
		/// </summary>
		public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
		{
			if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
			{
                return selectStatement + @" where exists (select 'x' from users_tracking usr  
                                                        WHERE t.UserId = usr.user_id  and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
			}
            return selectStatement + @" where exists (select 'x' from users usr  
                                                        WHERE t.UserId = usr.user_id  and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
		}
	}
}
