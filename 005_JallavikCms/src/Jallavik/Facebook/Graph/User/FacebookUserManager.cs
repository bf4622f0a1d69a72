/*
 * Fetches a Facebook user's profile and likes from the Graph API, using the access token from
 * Utilities and deserializing the JSON through Utilities.GetJsonData. Every public method catches
 * and logs any exception, so a failed profile request returns null and a failed likes request
 * returns an empty list instead of throwing. The movie and book methods share one helper that puts
 * the category into the URL path.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Facebook.Graph.User
{
    public class FacebookUserManager
    {
        /// <summary>
        /// In UserUrl and UserLikeUrl, {0} is the user id and {1} is the access token. In PhotoUrl,
        /// {1} is the picture size.
        /// </summary>
        public const string UserUrl = "https://graph.facebook.com/{0}?access_token={1}";
        public const string PhotoUrl = "http://graph.facebook.com/{0}/picture?type={1}";

        public const string UserLikeUrl = "https://graph.facebook.com/{0}/likes?access_token={1}";
        public const string UserCategoryLikeUrl = "https://graph.facebook.com/{0}/{1}?access_token={2}";

        public static FacebookUserInfo GetUser(long id)
        {
            FacebookUserInfo ret = null;
            try
            {
                // Utilities.AccessToken, as shown, returns an empty string when the fbToken cookie
                // is absent. That empty string passes this check and ends up in the URL.
                if (Utilities.AccessToken == null)
                {
                    throw new InvalidOperationException("Current user's Facebook authentication token is null");
                }

                ret = Utilities.GetJsonData<FacebookUserInfo>(string.Format(FacebookUserManager.UserUrl, id, Utilities.AccessToken));
            }
            catch (Exception ex)
            {
                Jallavik.Cms.Instrumentation.Log.WriteError(ex);
            }
            return ret;
        }

        public static List<FacebookUserLikeInfo> GetUserLikes(long id)
        {
            List<FacebookUserLikeInfo> ret = new List<FacebookUserLikeInfo>();
            try
            {
                if (Utilities.AccessToken == null)
                {
                    throw new InvalidOperationException("Current user's Facebook authentication token is null");
                }

                FacebookUserLikeList list = Utilities.GetJsonData<FacebookUserLikeList>(string.Format(FacebookUserManager.UserLikeUrl, id, Utilities.AccessToken));
                // A response without a data array leaves the list empty rather than failing.
                // Entries are copied only after deserialization has fully succeeded.
                if (list != null && list.data != null)
                {
                    ret.AddRange(list.data);
                }
            }
            catch (Exception ex)
            {
                Jallavik.Cms.Instrumentation.Log.WriteError(ex);
            }
            return ret;
        }

        public static List<FacebookUserLikeInfo> GetUserMovieLikes(long id)
        {
            return FacebookUserManager.GetUserCategoryLikes(id, "movies");
        }

        public static List<FacebookUserLikeInfo> GetUserBookLikes(long id)
        {
            return FacebookUserManager.GetUserCategoryLikes(id, "books");
        }

        /// <summary>
        /// The category becomes a path segment of the request URL, so it must name a Graph
        /// connection such as "movies" or "books".
        /// </summary>
        private static List<FacebookUserLikeInfo> GetUserCategoryLikes(long id, string category)
        {
            List<FacebookUserLikeInfo> ret = new List<FacebookUserLikeInfo>();
            try
            {
                if (Utilities.AccessToken == null)
                {
                    throw new InvalidOperationException("Current user's Facebook authentication token is null");
                }

                FacebookUserLikeList list = Utilities.GetJsonData<FacebookUserLikeList>(string.Format(FacebookUserManager.UserCategoryLikeUrl, id, category, Utilities.AccessToken));
                if (list != null && list.data != null)
                {
                    ret.AddRange(list.data);
                }
            }
            catch (Exception ex)
            {
                Jallavik.Cms.Instrumentation.Log.WriteError(ex);
            }
            return ret;
        }
    }
}
