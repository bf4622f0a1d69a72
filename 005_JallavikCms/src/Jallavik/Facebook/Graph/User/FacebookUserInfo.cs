/*
 * Holds a Facebook Graph user profile, filled by FacebookUserManager.GetUser through
 * Utilities.GetJsonData. Nested types describe named references, work history and education. The
 * property names mirror the Graph JSON keys, which is how the deserializer matches them. Photo has
 * no setter and is computed from the id, so deserialization does not fill it.
 */
using System;

namespace Jallavik.Facebook.Graph.User
{
    //http://developers.facebook.com/docs/reference/api/user/

    public class FacebookUserInfo
    {
        public long id { get; set; }
        public string name { get; set; }
        public string first_name { get; set; }
        public string last_name { get; set; }
        public string link { get; set; }
        public string about { get; set; }
        public DateTime birthday { get; set; }
        public FacebookPropertyInfo hometown { get; set; }
        public WorkInfo[] work { get; set; }
        public AdvancedEducationInfo[] education { get; set; }
        public string gender { get; set; }
        public string relationship_status { get; set; }
        public FacebookPropertyInfo significant_other { get; set; }
        public string political { get; set; }
        public string religion { get; set; }
        public string website { get; set; }
        public string timezone { get; set; }
        public string locale { get; set; }
        public bool verified { get; set; }
        public string[] interested_in { get; set; }
        public string[] meeting_for { get; set; }
        public string bio { get; set; }
        public string quotes { get; set; }
        public DateTime updated_time { get; set; }
        
        /// <summary>
        /// Id and name pair used for every referenced object: hometown, significant other,
        /// employer, position, school, year and concentration.
        /// </summary>
        public class FacebookPropertyInfo
        {
            public long id { get; set; }
            public string name { get; set; }
        }

        public class WorkInfo
        {
            public FacebookPropertyInfo employer { get; set; }
            public FacebookPropertyInfo position { get; set; }
            public string start_date { get; set; }
        }

        public class BasicEducationInfo
        {
            public FacebookPropertyInfo school { get; set; }
            public FacebookPropertyInfo year { get; set; }
        }

        /// <summary>
        /// Education entries in the user profile use this derived type, which adds the list of
        /// concentrations to the school and year.
        /// </summary>
        public class AdvancedEducationInfo : BasicEducationInfo
        {
            public FacebookPropertyInfo[] concentration { get; set; }
        }

        public string Photo
        {
            get
            {
                return string.Format(FacebookUserManager.PhotoUrl, this.id, "large");
            }
        }
    }
}
