/*
 * Narrows a users preference select to rows of the requested users that also pass the timestamp
 * filter for alias t. It reads users_tracking when the site version is compatible with Approval,
 * and users otherwise.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
	[System.Serializable]
	[QueryBuilderClass]
	public class UsersPrefTblQueryBuilder : BaseTableQueryBuilder, IUsersSyncQueryBuilder
	{
		public UsersPrefTblQueryBuilder(VersionDetail siteVersion)
			: base(siteVersion)
		{

		}

		/// <summary>
		/// userIdFilter is placed verbatim into the in (...) list, so "7" gives usr.user_id in (7).
		/// A listed id that is absent from the chosen users table matches no preference rows.
		/// </summary>
		public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
		{
			if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
			{
                return selectStatement + @" where exists (select 'x' from users_tracking usr  
                                                         WHERE t.User_Id = usr.user_id  and
                                                         usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t"); 
			}
            return selectStatement + @" where exists (select 'x' from users usr  
                                                         WHERE c.User_Id = usr.user_id  and
                                                         usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t"); 
		}
	}
}
