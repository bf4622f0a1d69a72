/*
 * Holds the core identity of a user (names, login name, password, email, avatar, address and
 * coordinates) as backing fields behind plain get/set properties, and checks them in Validate. The
 * string fields start empty, so a fresh instance fails Validate on all four required names until
 * they are set. Validate gathers every failure instead of stopping at the first, so a caller
 * receives one ValidationResults that lists each missing field.
 */
using System;
using System.ComponentModel;
using System.Web;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms
{
	/// <summary>
	/// Stores user information
	/// </summary>
	[Serializable]
	public class UserBaseData : CmsData<UserBaseData>
	{
		/// <summary>
		/// String fields start as "" rather than null, so getters on a fresh object return empty
		/// text until a setter assigns something else.
		/// </summary>
		private string m_strFirstName = "";
		private string m_strLastName = "";
		private string m_strDisplayName = "";
		private string m_strDomain = "";
		private string m_strUserName = "";
		private string m_strPassword = "";
		private string m_sAvatar = "";
		private string m_strEmail = "";
        /// <summary>
        /// Latitude and longitude have no initializer and start at 0, so an unset location reads
        /// the same as the point 0,0.
        /// </summary>
        private double m_dblLatitude;
        private double m_dblLongitude;
        private string m_strDisplayUserName = "";
		private string m_strAddress = String.Empty;


		// USER IDENTIFICATION

		/// <summary>
		/// Avatar
		/// </summary>
		public string Avatar
		{
			get { return (this.m_sAvatar); }
			set { this.m_sAvatar = value; }
		}
		/// <summary>
		/// Username
		/// </summary>
		public string Username
		{
			get { return (this.m_strUserName); }
			set { this.m_strUserName = value; }
		}
		/// <summary>
		/// First name
		/// </summary>
		public string FirstName
		{
			get { return (this.m_strFirstName); }
			set { this.m_strFirstName = value; }
		}
		/// <summary>
		/// Last name
		/// </summary>
		public string LastName
		{
			get { return (this.m_strLastName); }
			set { this.m_strLastName = value; }
		}
		/// <summary>
		/// User domain for AD domain
		/// </summary>
		public string Domain
		{
			get { return (this.m_strDomain); }
			set { this.m_strDomain = value; }
		}
		/// <summary>
		/// Formatted username for AD domain
		/// </summary>
		public string DisplayUserName
		{
			get { return (this.m_strDisplayUserName); }
			set { this.m_strDisplayUserName = value; }
		}
        /// <summary>
        /// Password for User object
        /// </summary>
		public string Password
		{
			get { return (this.m_strPassword); }
			set { this.m_strPassword = value; }
		}
		/// <summary>
		/// Display name
		/// </summary>
		public string DisplayName
		{
			get { return (this.m_strDisplayName); }
			set { this.m_strDisplayName = value; }
		}
		/// <summary>
		/// Email Address
		/// </summary>
		public string Email
		{
			get { return (this.m_strEmail); }
			set { this.m_strEmail = value; }
		}
        public string Address
        {
            get { return (this.m_strAddress); }
            set { this.m_strAddress = value; }
        }
        public double Latitude
        {
            get { return (this.m_dblLatitude); }
            set { this.m_dblLatitude = value; }
        }
        public double Longitude
        {
            get { return (this.m_dblLongitude); }
            set { this.m_dblLongitude = value; }
        }

        #region Methods

		/// <summary>
		/// Validate the class contents to ensure that it meets expectations
		/// </summary>
		/// <returns></returns>
        public override Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults Validate()
		{
            // Each failed check below appends one entry, so an object missing all four names
            // yields four results.
            Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults results = new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults();
			
			// IsNullOrEmpty treats null and "" alike, but a whitespace-only name such as " "
			// passes this check and the three below.
			if(string.IsNullOrEmpty(this.DisplayName))
			{
				// The text comes from GetMessage by key; the result names this object as its
				// target and leaves key, tag and validator null.
				results.AddResult(new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult(GetMessage("js err display name"), this, null, null, null)); 
			}

			if(string.IsNullOrEmpty(this.Username))
			{
                results.AddResult(new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult(GetMessage("js: alert username required"), this, null, null, null));
			}

			if(string.IsNullOrEmpty(this.FirstName))
			{
                results.AddResult(new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult(GetMessage("js: alert first name required"), this, null, null, null));
			}

			if(string.IsNullOrEmpty(this.LastName))
			{
                results.AddResult(new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult(GetMessage("js: alert last name required"), this, null, null, null));
			}

			// An empty collection means every check passed.
			return results;
		}
		#endregion
	}
}
