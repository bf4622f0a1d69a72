using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using System.Xml.Serialization;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.User
{
	/// <summary>
	/// A contract that defines what methods and properties are available for UserManager
	/// </summary>
	[ServiceContract(SessionMode = SessionMode.Allowed)]
	[ServiceKnownType(typeof(UserData))]
	[ServiceKnownType(typeof(Criteria<UserProperty>))]
	[ServiceKnownType(typeof(UserCriteria))]
	[ServiceKnownType(typeof(UserCustomPropertyCriteria))]
	[ServiceKnownType(typeof(UserCustomPropertyFilterGroup))]
	[ServiceKnownType(typeof(UserCustomPropertyFilter))]
	public interface IUser : ICmsObject
	{
		/// <summary>
		/// This will add a user
		/// </summary>
		/// <param name="userData">UserData is used to pass in all the necessary parameters to add a user</param>
		[OperationContract(Action = "Add")]
		UserData Add(UserData userData);

		/// <summary>
		/// This will update a user
		/// </summary>
		/// <param name="userData">UserData is used to pass in all the necessary parameters to update a user</param>
		[OperationContract(Action = "Update")]
		UserData Update(UserData userData);

		/// <summary>
		/// This will delete a user
		/// </summary>
		/// <param name="id">Id of the user to be deleted</param>
		[OperationContract(Action = "Delete")]
		void Delete(long id);

		/// <summary>
		/// This will lock a user
		/// </summary>
		/// <param name="id">Id of user to be locked</param>
		[OperationContract(Action = "LockUser")]
		void LockUser(long id);

		/// <summary>
		/// This will unlock a user
		/// </summary>
		/// <param name="id">Id of the user to be unlocked</param>
		[OperationContract(Action = "UnlockUser")]
		void UnlockUser(long id);

		/// <summary>
		/// This will associate a user to a user taxonomy.
		/// </summary>
		/// <param name="userId">The Id of the user.</param>
		/// <param name="categoryId">The Id of the category.</param>
		[OperationContract(Action = "AssignTaxonomy")]
		void AssignTaxonomy(long userId, long categoryId);

		/// <summary>
		/// This will remove a user from a user taxonomy.
		/// </summary>
		/// <param name="userId">The Id of the user.</param>
		/// <param name="categoryId">The Id of the taxonomy.</param>
		[OperationContract(Action = "RemoveTaxonomy")]
		void RemoveTaxonomy(long userId, long categoryId);

		/// <summary>
		/// This method is used to get a specific user.
		/// </summary>
		/// <param name="id">This is the user id of the user to retrieve</param>
		/// <returns>UserData</returns>
		[OperationContract(Action = "GetItemById", Name = "GetItemById")]
		UserData GetItem(long id);

		/// <summary>
		/// This method is used to get the data for a user with custom properties.
		/// </summary>
		/// <param name="id">The id of the user.</param>
		/// <param name="includeCustomProperties">Include custom properties?</param>
		/// <returns>The user.</returns>
		[OperationContract(Action = "GetItemByIdWithCustomProperties", Name = "GetItemByIdWithCustomProperties")]
		UserData GetItem(long id, bool includeCustomProperties);

		/// <summary>
		/// This method is used to get a specific user.
		/// </summary>
		/// <param name="authenticationTypeId">This is the authentication type id of the user to retrieve</param>
		/// <param name="authenticationUserId">This is the authentication user id of the user to retrieve</param>
		/// <returns>UserData</returns>
		[OperationContract(Action = "GetItemByAuthId", Name = "GetItemByAuthId")]
		UserData GetItem(long authenticationTypeId, string authenticationUserId);

		/// <summary>
		/// This method is used to get a specific user.
		/// </summary>
		/// <param name="id">This is the user id of the user to retrieve</param>
		/// <param name="IncludeCustomProperties">This determines if you CustomProperties are attached to your return object</param>
		/// <param name="IncludeNonVerifiedUsers">This determines if you to include non-verified users.</param>
		/// <returns>UserData</returns>
		[OperationContract(Action = "GetItemIncludingCustomPropertiesAndNonVerifiedUsers", Name = "GetItemIncludingCustomPropertiesAndNonVerifiedUsers")]
		UserData GetItem(long id, bool includeCustomProperties, bool IncludeNonVerifiedUsers);

		/// <summary>
		/// This will retrieve a list of users that are assigned to a specific taxonomy
		/// </summary>
		/// <param name="criteria">The criteria is a way to query or filter the user list.</param>
		/// <returns>list of username</returns>
		/// <example>This example retrieves all users subscribed to the Daily Newsletter taxonomy, displays the user's User Name and Email along with the user's assigned member categories to a grid view.  
		/// The user's member categories are presented in the Custom Properties template. <br /><br />
		/// [C#]:<br />
		/// protected void Page_Load(object sender, EventArgs e) <br />
		/// { <br />
		///      if (!IsPostBack) <br />
		///      { <br />
		///           if (Jallavik.Cms.Framework.Context.ContextManager.Current.SiteApi.RequestInformationRef.UserId &gt; 0) <br />
		///           { <br />
		///               UserTaxonomyCriteria dailynewsletterCriteria = new UserTaxonomyCriteria(); <br />
		///               dailynewsletterCriteria.AddFilter(UserTaxonomyProperty.Path, CriteriaFilterOperator.StartsWith, @&quot;Site Topics\Subscribe Daily Newsletter&quot;); <br />
		///               dailynewsletterCriteria.UserCustomProperties.IncludeCustomProperties = true; <br />
		///               dailynewsletterCriteria.UserCustomProperties.PropertyFilter.Name = "MemberTaxonomies"; <br />
		///               UserManager userManager = new UserManager(); <br />
		///               UserData userData = userManager.GetItem(Jallavik.Cms.Framework.Context.ContextManager.Current.SiteApi.RequestInformationRef.UserId); <br />
		///               if (userData != null) <br />
		///               { <br />
		///                   if (userData.UserUiCustomAttributes != null) <br />
		///                   { <br />
		///                       Jallavik.Cms.CommonApi commonApi = new Jallavik.Cms.CommonApi(); <br />
		///                       foreach (CustomAttribute attr in userData.UserUiCustomAttributes) <br />
		///                       { <br />
		///                           if (attr.SelectedOptions != null &amp;&amp; attr.SelectedOptions.Count &gt; 0 &amp;&amp; attr.Name == "MemberTaxonomies") <br />
		///                           { <br />
		///                               TaxonomyManager taxManager = new TaxonomyManager(); <br />
		///                               for (int i = 0; i &lt; attr.SelectedOptions.Count; i++) <br />
		///                               { <br />
		///                                   TaxonomyData tax = taxManager.GetItem(attr.SelectedOptions[i].TaxonomyId);<br />
		///                                   if (i &gt; 0 ) <br />
		///                                   { <br />
		///                                       dailynewsletterCriteria.UserCustomProperties.PropertyFilter.FilterOperator = CriteriaFilterOperator.And; <br />
		///                                   } <br />
		///                                   if (tax.Path.Contains(@"Site Topics\MemberCategories")) <br />
		///                                   { <br />
		///                                        dailynewsletterCriteria.UserCustomProperties.PropertyFilter.AddFilter( <br />
		///                                        new UserCustomPropertyFilter( <br />
		///                                         UserCustomPropertyProperties.Value, <br />
		///                                         CriteriaFilterOperator.Like, <br />
		///                                         commonApi.RequestInformationRef.ApplicationPath + @"WorkArea/content.aspx?lang=" + commonApi.ContentLanguage.ToString()) <br />
		///                                         + "&action=ViewCategory&id=" + attr.SelectedOptions[i].TaxonomyId <br />
		///                                         ); <br />
		///                                   } <br />
		///                               } <br />
		///                           } <br />
		///                       } <br />
		///                   } <br />
		///               } <br />
		///               List&lt;UserData&gt; userList = userManager.GetList(dailynewsletterCriteria); <br />
		///               if (userList != null &amp;&amp; userList.Count &gt; 0) <br />
		///               { <br />
		///                   foreach (UserData user in userList) <br />
		///                   { <br />
		///                       user.EmailPublicFlag = "1"; <br />
		///                       userManager.Update(user);<br />
		///                   } <br />
		///               } <br />
		///               dailynewsletterCriteria.UserCustomProperties.IncludeCustomProperties = false; <br />
		///               GridView1.DataSource = userManager.GetList(dailynewsletterCriteria); <br />
		///               GridView1.DataBind(); <br />
		///           } <br />
		///      } <br />
		///  } <br /> <br />
		/// </example>
		[OperationContract(Action = "GetList")]
		List<UserData> GetList(Criteria<UserProperty> criteria);

		/// <summary>
		/// This will retrieve a list of users that are assigned to a specific taxonomy
		/// </summary>
		/// <param name="criteria">The criteria is a way to query or filter the user list.</param>
		/// <returns>list of username</returns>
		/// <example>This example gets all the subscribed users for the Blog site's newsletter 
		/// based on the user taxonomy associated to it. It first gets the item id of the Blog 
		/// taxonomy item, then find the newsletter subscription taxonomy item that is assigned to this blog.
		/// Then it looks for all users that are associated with this newsletter taxonomy item. The UserTaxonomyCriteria service 
		/// is used to execute the search for the users. The result is display in a grid view control. <br /><br />
		/// [C#]:<br />
		/// /* Javascript or Ajax based call will use the SiteAPI.ProductType=Jallavik.Cms.Common.EkEnumeration.CMSProductType.Content */ <br />
		/// protected void Page_Load(object sender, EventArgs e) <br />
		/// { <br />
		///     if (!IsPostBack) <br />
		///     { <br />
		///         UserTaxonomyCriteria dailynewsletterCriteria = new UserTaxonomyCriteria();<br />
		///         dailynewsletterCriteria.AddFilter(UserTaxonomyProperty.Path, CriteriaFilterOperator.StartsWith, @"Site Topics/Subscribe Daily Newsletter"); <br />
		///         UserManager userManager = new UserManager();<br />
		///         GridView1.DataSource = userManager.GetList(dailynewsletterCriteria); <br />
		///         GridView1.DataBind(); <br />
		///     } <br />
		///  } <br /><br />
		/// [Visual Basic .NET]:<br /> 
		/// If Not IsPostBack Then <br />
		///     Dim dailynewsletterCriteria As New UserTaxonomyCriteria <br />
		///     dailynewsletterCriteria.AddFilter(UserTaxonomyProperty.Path, CriteriaFilterOperator.StartsWith, "Site Topics/Subscribe Daily Newsletter") <br />
		///     Dim userManager As New UserManager <br />
		///     GridView1.DataSource = userManager.GetList(dailynewsletterCriteria) <br />
		///     GridView1.DataBind() <br />
		///  End If <br />
		/// </example>
		[OperationContract(Action = "GetListByUserTaxonomyCriteria", Name = "GetListByUserTaxonomyCriteria")]
		List<UserData> GetList(UserTaxonomyCriteria criteria);

		/// <summary>
		/// Its WCF operation name is "GetListInternal", so a client calls it under that name and
		/// not GetListRef. The criteria is passed by ref so that changes the service makes to it,
		/// such as paging results, come back to the caller.
		/// </summary>
		[OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
		List<UserData> GetListRef(ref UserCriteria criteria);

		/// <summary>
		/// Attempt to log in as a user.
		/// </summary>
		/// <param name="authenticationTypeId">The id of the authentication type.</param>
		/// <param name="authenticationUserId">The id of the user.</param>
		/// <returns>UserData of the user if successful login or null if not.</returns>
		[OperationContract(Action = "LoginByAuthId", Name = "LoginByAuthId")]
		UserData Login(long authenticationTypeId, string authenticationUserId);

		/// <summary>
		/// Sets the site user to the specified name and password.
		/// </summary>
		/// <remarks>Typically called on membership user login.</remarks>
		/// <param name="userName">The name of the user.</param>
		/// <param name="password">The password of the user.</param>
		/// <param name="domainName">An optional parameter to specify the AD domain. Defaults to string.Empty</param>
		/// <returns>UserData of the user if successful login or null if not.</returns>
		[OperationContract(Action = "Login")]
		UserData Login(string userName, string password, string domainName = "");

		/// <summary>
		/// Logs the user off.
		/// </summary>
		[OperationContract(Action = "Logout")]
		void Logout();

		/// <summary>
		/// Regenerates and returns a new user authentication token based on the username and password provided.
		/// </summary>
		/// <param name="userName">The username.</param>
		/// <param name="password">The password.</param>
		/// <returns>The new user authentication token.</returns> 
		[OperationContract(Action = "Authenticate")]
		string Authenticate(string userName, string password);

		/// <summary>
		/// Regenerates and returns a new user authentication token based on the username, password, and domain provided.
		/// </summary>
		/// <param name="userName">The username.</param>
		/// <param name="password">The password.</param>
		/// <param name="domain">The Active Directory domain.</param>
		/// <returns>The new user authentication token.</returns>
		[OperationContract(Action = "AuthenticateWithDomain", Name = "AuthenticateWithDomain")]
		string Authenticate(string userName, string password, string domain);

		/// <summary>
		/// Get a specific user by authentication token.
		/// </summary>
		/// <param name="authenticationToken">The authentication token of the user to retrieve.</param>
		/// <returns>The user data for the specified id.</returns>
		[OperationContract(Action = "GetItemByToken")]
		UserData GetItemByToken(string authenticationToken);

		/// <summary>
		/// Use this method to get the user's time zone.
		/// </summary>
		/// <param name="userId">Jallavik Id of the user.</param>
		/// <returns>The user's TimeZoneInfo</returns>
		[OperationContract(Action = "GetUserTimeZone")]
		Jallavik.Cms.Common.TimeZoneInfo GetUserTimeZone(long userId);

		/// <summary>
		/// Is the user a commerce administrator?
		/// </summary>
		/// <param name="userId">The Jallavik id of the user.</param>
		/// <returns>True or false</returns>
		[OperationContract(Action = "IsUserCommerceAdmin")]
		bool IsUserCommerceAdmin(long userId);

		/// <summary>
		/// Can one user view another user's profile?
		/// </summary>
		/// <param name="userId">The Jallavik id of the user who needs to be viewed.</param>
		/// <param name="viewerId">Jallavik id of the user who wants to do the viewing.</param>
		/// <returns>True or false</returns>
		[OperationContract(Action = "CanViewUsersProfile")]
		bool CanViewUsersProfile(long userId, long viewerId);

		/// <summary>
		/// Gets attributes used in the UI for custom properties.
		/// </summary>
		/// <returns>List of attributes used in the UI for custom properties.</returns>
		[OperationContract(Action = "GetCustomPropertyList")]
		CustomAttributeList GetCustomPropertyList();

		/// <summary>
		/// Resets the user's password by username 
		/// </summary>
		/// <param name="userName">The username</param>
		/// <param name="messageId">The id of the message to use for the Email</param>
		/// <returns>Whether or not the user's password has been reset.</returns>
		[OperationContract(Action = "ResetPasswordByUsername", Name = "ResetPasswordByUsername")]
		string ResetPassword(string userName, long messageId = 0);

		/// <summary>
		/// Resets the user's password by username and old password.  This is done by comparing the
		/// old password with the current password then setting it to the new password
		/// </summary>
		/// <param name="userName">The username</param>
		/// <param name="oldPassword">The old password</param>
		/// <param name="newPassword">The new password</param>
		[OperationContract(Action = "ResetPasswordByUsernameandPassword", Name = "ResetPasswordByUsernameandPassword")]
		void ResetPassword(string userName, string oldPassword, string newPassword);

		/// <summary>
		/// Generates a random string based on the settings specified in the community settings editor
		/// with the exclusion that it does reference the PasswordValidationRegEx of the community settings
		/// </summary>
		/// <returns>Returns a random string.</returns>
		[OperationContract(Action = "GetRandomPasswordforDefaultRegex", Name = "GetRandomPasswordforDefaultRegex")]
		string GetRandomPasswordforDefaultRegex();

		/// <summary>
		/// Validate a password against the CommunitySettingsData.PasswordValidationRegEx property
		/// </summary>
		/// <param name="password">The string to validate.</param>
		/// <returns>Returns a ValidationResults object.</returns>
		/// <see cref="Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults"/>
		/// <see cref="CommunitySettingsData"/>
		[OperationContract(Action = "ValidateForPassword", Name = "ValidateForPassword")]
		ValidationResults ValidatePassword(string password);

		/// <summary>
		/// Activates a user account of a pending registration user. 
		/// </summary>
		/// <remarks>
		/// Used for users that are already having an user account created, but are not yet activated
		/// and users also that have their account activation in pending state.
		/// </remarks>
		/// <param name="userName">The username of a user</param>
		/// <param name="accountId">The account id of the user</param>
		[OperationContract(Action = "ActivateUserAccountByUsername", Name = "ActivateUserAccountByUsername")]
		void ActivateUserAccount(string userName, string accountId);

		/// <summary>
		/// Activates a user account by user Id.
		/// </summary>
		/// <param name="userId">The user id of the user</param>
		[OperationContract(Action = "ActivateUserAccount")]
		void ActivateUserAccount(long userId);

		/// <summary>
		/// Activates each user account for the specified user id's.
		/// </summary>
		/// <param name="userIds">List of user id's</param>
		[OperationContract(Action = "ActivateUserAccounts")]
		void ActivateUserAccounts(List<long> userIds);

		/// <summary>
		/// Property to return whether Jallavik is logged in.
		/// </summary>
		/// <returns>True if logged in to Jallavik.</returns>
		bool IsCmsUser { [OperationContract(Action = "GetIsCmsUser")] get; }


		/// <summary>
		/// Property to return whether Membership is logged in.
		/// </summary>
		/// <returns>True if logged in to membership.</returns>
		bool IsMembershipUser { [OperationContract(Action = "GetIsMembershipUser")] get; }


		/// <summary>
		/// Property to return whether Jallavik or Membership is logged in.
		/// </summary>
		/// <returns>True if logged in to Jallavik or membership.</returns>
		bool IsLoggedIn { [OperationContract(Action = "GetIsLoggedIn")] get; }

		/// <summary>
		/// Property to return whether Jallavik or Membership is logged in.
		/// </summary>
		/// <returns>True if logged in to Jallavik or membership.</returns>
		bool IsCmsLoggedIn { [OperationContract(Action = "GetIsLoggedInWithDbCheck")] get; }
	}


	/// <summary>
	/// Enumeration of properties of the user item
	/// </summary>
	public enum UserProperty
	{
		/// <summary>
		/// Identifies the IIS style path to avatar image
		/// </summary>
		Avatar,
		/// <summary>
		/// User identifier
		/// </summary>
		Id,
		/// <summary>
		/// The username for login.
		/// </summary>
		UserName,
		/// <summary>
		/// The first name of the person
		/// </summary>
		FirstName,
		/// <summary>
		/// The last name of the person
		/// </summary>
		LastName,
		/// <summary>
		/// Domain the account belongs to. Login and Authenticate accept a domain name alongside the
		/// username.
		/// </summary>
		Domain,
		/// <summary>
		/// Kept separate from DisplayName. Both can be used as filter targets.
		/// </summary>
		DisplayUserName,
		/// <summary>
		/// how the name will be displayed
		/// </summary>
		DisplayName,
		/// <summary>
		/// The email address of the person
		/// </summary>
		Email,
		/// <summary>
		/// The assoc. addressId of the person
		/// </summary>
		Address,
		/// <summary>
		/// Latitude of the user's location.
		/// </summary>
		Latitude,
		/// <summary>
		/// Longitude of the user's location. It pairs with Latitude.
		/// </summary>
		Longitude,
		/// <summary>
		/// Used to indicate how many attempts the user has had to login
		/// </summary>
		LoginAttempts,
		/// <summary>
		/// Time at which the user record was created.
		/// </summary>
		DateCreated,
		/// <summary>
		/// The last date the user was logged in.
		/// </summary>
		LastLoginDate,
		/// <summary>
		/// The path where the user's items are stored
		/// </summary>
		Path,
		/// <summary>
		/// Used in content items to identify the owner
		/// </summary>
		Signature,
		/// <summary>
		/// Whether the user has accepted the site terms.
		/// </summary>
		AcceptedTerms,
		/// <summary>
		/// Separates membership users from CMS users. The IsCmsUser and IsMembershipUser properties
		/// on the contract draw the same split.
		/// </summary>
		IsMemberShip,
		/// <summary>
		/// Identifier that the user logs in with.
		/// </summary>
		LoginIdentification,
		/// <summary>
		/// The user's preferred language id.
		/// </summary>
		LanguageId,
		/// <summary>
		/// Whether messages to this user are turned off.
		/// </summary>
		IsDisableMessage,
		/// <summary>
		/// The editor the user prefers.
		/// </summary>
		EditorOption,
		/// <summary>
		/// Username of the account in Active Directory.
		/// </summary>
		AdUserName,
		/// <summary>
		/// Guid used for the user's authentication.
		/// </summary>
		AuthGuid,
		/// <summary>
		/// Used with AuthenticationUserId. Together they identify an externally authenticated user,
		/// the same key pair taken by GetItem(long, string) and Login(long, string).
		/// </summary>
		AuthenticationTypeId,
		AuthenticationUserId,
		/// <summary>
		/// Flag marking a deleted record. Such a record can still be matched by criteria.
		/// </summary>
		IsDeleted,
		/// <summary>
		/// Hidden from IntelliSense, yet still a valid value for filters.
		/// </summary>
		[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		VerifyGuid,
		/// <summary>
		/// Whether the account has been activated. ActivateUserAccount changes this state for
		/// pending registrations.
		/// </summary>
		IsActivated,
		/// <summary>
		/// The names the user DAL uses: the first ones name the members above, the others are columns of the user view.
		/// </summary>
		Username = UserName,
		HashSalt = LoginIdentification,
		IsAcceptedTerms = AcceptedTerms,
		IsCommunityMember = IsMemberShip,
		DisableMessaging = IsDisableMessage,
		AuthenticationTokenExpires = IsActivated + 1,
		LastPasswordChangeDate,
		Description,
		DateModified,
		// ExactTarget's names: the account's deleted flag (0: active) and its membership flag.
		AccountStatus = IsDeleted,
		UserMemberShipType = IsMemberShip
	}
	/// <summary>
	/// Names the fields that a UserCustomPropertyFilter can match on: the property Id, its Name, or
	/// its stored Value.
	/// </summary>
	public enum UserCustomPropertyProperties
	{
		Id,
		Name,
		Value
	}
}
