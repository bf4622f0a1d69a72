using System;
using System.Web;
using System.Web.UI;

namespace Jallavik.Profile
{
    public abstract class ProfileUserControlBase : System.Web.UI.UserControl, IProfileUserControl
    {
        #region Constants

        // These are used to cache the various interfaces in the HttpContext.Current.Items
        // so the user control doesn't have to traverse the control tree to find the interfaces
        // more than once.
        //
        private const string CacheKeyProfileData = "urn:Jallavik.Profile.Control.Profile";
        private const string CacheKeyCookieData = "urn:Jallavik.Profile.Control.CookieData";
        private const string CacheKeyUserProfileData = "urn:Jallavik.Profile.Control.UserProfileData";
        private const string CacheKeyGroupProfileData = "urn:Jallavik.Profile.Control.GroupProfileData";

        #endregion

        #region IProfileUserControl stub

        public abstract string Key { get; }

        public long ProfileId { get; set; }

        public ProfileType Mode { get; set; }

        public IProfile ProfileData
        {
            get 
            {
                IProfile result = HttpContext.Current.Items[CacheKeyProfileData] as IProfile;

                // If the interface hasn't been cached...
                //
                if (result == null)
                {
                    // Traverse the control tree to find the interface implementation.
                    //
                    for (Control currentControl = this.Parent; (result == null) & (currentControl != null); result = currentControl as IProfile, currentControl = currentControl.Parent)
                    {
                    };
                    
                    // If we found it, cache it for later.
                    //
                    if (result != null)
                    {
                        HttpContext.Current.Items[CacheKeyProfileData] = result;
                    }
                }

                return result; 
            }
        }

        public IProfileUser UserProfileData
        {
            get
            {
                IProfileUser result = HttpContext.Current.Items[CacheKeyCookieData] as IProfileUser;

                // If the interface hasn't been cached...
                //
                if (result == null)
                {
                    // Traverse the control tree to find the interface implementation.
                    //
                    for (Control currentControl = this.Parent; (result == null) & (currentControl != null); result = currentControl as IProfileUser, currentControl = currentControl.Parent)
                    {
                    };
                    
                    // If we found it, cache it for later.
                    //
                    if (result != null)
                    {
                        HttpContext.Current.Items[CacheKeyCookieData] = result;
                    }
                }

                return result; 
            }
        }

        public IProfileGroup GroupProfileData
        {
            get
            {
                IProfileGroup result = HttpContext.Current.Items[CacheKeyCookieData] as IProfileGroup;

                // If the interface hasn't been cached...
                //
                if (result == null)
                {
                    // Traverse the control tree to find the interface implementation.
                    //
                    for (Control currentControl = this.Parent; (result == null) & (currentControl != null); result = currentControl as IProfileGroup, currentControl = currentControl.Parent)
                    {
                    };

                    // If we found it, cache it for later.
                    //
                    if (result != null)
                    {
                        HttpContext.Current.Items[CacheKeyCookieData] = result;
                    }
                }

                return result;
            }
        }

        public IProfileCookieData<UserProfileData> UserCookieData
        {
            get
            {
                IProfileCookieData<UserProfileData> result = HttpContext.Current.Items[CacheKeyCookieData] as IProfileCookieData<UserProfileData>;

                // If the interface hasn't been cached...
                //
                if (result == null)
                {
                    // Traverse the control tree to find the interface implementation.
                    //
                    for (Control currentControl = this.Parent; (result == null) & (currentControl != null); result = currentControl as IProfileCookieData<UserProfileData>, currentControl = currentControl.Parent)
                    {
                    };
                    
                    // If we found it, cache it for later.
                    //
                    if (result != null)
                    {
                        HttpContext.Current.Items[CacheKeyCookieData] = result;
                    }
                }

                return result;
            }
        }

        public IProfileCookieData<GroupProfileData> GroupCookieData
        {
            get
            {
                IProfileCookieData<GroupProfileData> result = HttpContext.Current.Items[CacheKeyCookieData] as IProfileCookieData<GroupProfileData>;

                // If the interface hasn't been cached...
                //
                if (result == null)
                {
                    // Traverse the control tree to find the interface implementation.
                    //
                    for (Control currentControl = this.Parent; (result == null) & (currentControl != null); result = currentControl as IProfileCookieData<GroupProfileData>, currentControl = currentControl.Parent)
                    {
                    };
                    
                    // If we found it, cache it for later.
                    //
                    if (result != null)
                    {
                        HttpContext.Current.Items[CacheKeyCookieData] = result;
                    }
                }

                return result;
            }
        }

        #endregion

        #region Event Handlers

        protected override void OnInit(EventArgs e)
        {
            IProfile profileData = this.ProfileData;
            if (profileData != null)
            {
                profileData.SelectedUserControl += new EventHandler<OnSelectedUserArgs>(this.OnSelectedUserControl);
                profileData.SelectedGroupControl += new EventHandler<OnSelectedGroupArgs>(this.OnSelectedGroupControl);
                profileData.ProfileRequest += new EventHandler(this.OnProfileRequest);
            }
            
            base.OnInit(e);
        }

        public virtual void OnSelectedUserControl(object sender, OnSelectedUserArgs e)
        {
        }

        public virtual void OnSelectedGroupControl(object sender, OnSelectedGroupArgs e)
        {
        }

        public abstract void OnProfileRequest(object sender, EventArgs e);

        #endregion
    }
}
