using System.Collections.Generic;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Messaging
{
    /// <summary>
    /// Email service.
    /// </summary>
    public interface IEmailMessage : ICmsObject
	{
		/// <summary>
		/// This method adds a new message
		/// </summary>
		/// <param name="emailMessage">Instance of EmailMessageData containing EmailMessage data.  This type MUST have an Id of 0, indicating it is a new instance</param>
		/// <returns>An Int64 that represents the Id of the EmailMessage that was added</returns>
		long AddEmailMessage(EmailMessageData emailMessage);

		/// <summary>
		/// This method updates an existing message
		/// </summary>
		/// <param name="emailMessageData">Instance of EmailMessageData containing EmailMessage data</param>
		/// <returns>Success/Failure</returns>
		bool UpdateEmailMessage(EmailMessageData emailMessageData);

		/// <summary>
		/// This method delete an existing message
		/// </summary>
		/// <param name="id">ID of the EmailMessage</param>
        void DeleteEmailMessage(long id);

		/// <summary>
		/// This method retrieves an message from the database when given the key
		/// </summary>
		/// <param name="id">ID of the EmailMessage to Get</param>
		/// <returns>An EmailMessageData object that represents the email message to find</returns>
		EmailMessageData GetEmailMessageItem(long id);

		/// <summary>
		/// This method retrieves an message from the database when given the key
		/// </summary>
		/// <param name="id">ID of the EmailMessage to Get</param>
		/// <param name="languageId">Language ID</param>
		/// <returns>An EmailMessageData object that represents the email message to find</returns>
		EmailMessageData GetEmailMessageItem(long id, long languageId);

		/// <summary>
		/// This method returns a list of messages from the database
		/// </summary>
		/// <param name="criteria">Criteria: Value to order by</param>
		/// <returns>A list of all messages of type supplied</returns>
		List<EmailMessageData> GetEmailMessageList(Criteria<EmailMessageProperty> criteria);

		/// <summary>
		/// Gets Jallavik Email Service.  Returns null if not licensed.
		/// </summary>
		/// <returns>Email service.</returns>
		EkMailService GetMailService();
	}
}
