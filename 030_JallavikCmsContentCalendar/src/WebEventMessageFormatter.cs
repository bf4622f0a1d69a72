/*
 * Fills activity message templates for calendar events by loading the event named by the activity
 * and passing it to the base template processing. Event lookups are cached per formatter instance
 * by event id and language. For some activity types the event's Quicklink is pointed at a staging
 * or content template page while the message is built, then restored on the cached object.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Core.Content;
using Jallavik.Cms.Messaging.MessageFormatting;
using Jallavik.Cms;

namespace Jallavik.Cms.Content.Calendar {
	/// <summary>
	/// Manages the formatting of event activity messages
	/// </summary>
	public class WebEventMessageFormatter : ContentMessageFormatter {

		/// <summary>
		/// Cache keyed by event id, then language id. Only non-null results are stored, so misses
		/// are fetched again on each call.
		/// </summary>
		private Dictionary<long, Dictionary<int, WebEventData>> _eventDictionary = new Dictionary<long, Dictionary<int, WebEventData>>();

		public override string Format(ActivityData activityData, int languageId, string messageTemplate) {

			// Used to fill in pertinent field values from the event data
			EkEnumeration.ActivityType activityType = (EkEnumeration.ActivityType)activityData.ActivityTypeId;
			// Other activity types return the template unchanged.
			switch (activityType) {
				case EkEnumeration.ActivityType.RequestApprovalEvent:
				case EkEnumeration.ActivityType.Edited:
				case EkEnumeration.ActivityType.CheckedOut:
				case EkEnumeration.ActivityType.CheckedIn:

					WebEventData eventData = GetEvent(activityData.ObjectId, languageId);
					// ProcessWorkspaceEvent changes the cached event object, so the original
					// Quicklink is kept and put back after formatting. Without this, later
					// messages for the same event would inherit the rewritten link.
					string originalQuicklink = eventData != null ? eventData.Quicklink : null;
					ProcessWorkspaceEvent(activityData, eventData);

					WebEventMessageData webEventMessageData = new WebEventMessageData(eventData);

					messageTemplate = this.ProcessTemplate(webEventMessageData, messageTemplate);
					if (eventData != null) {
						eventData.Quicklink = originalQuicklink;
					}
					break;
			}

			return messageTemplate;
		}

		protected WebEventData GetEvent(long eventId, int languageId) {
			// Check to see if this asset data is already in the dictionary
			if (_eventDictionary.ContainsKey(eventId)) {
				if (_eventDictionary[eventId].ContainsKey(languageId)) {
					return _eventDictionary[eventId][languageId];
				}
			}

			#region Request

			EkRequestInformation request = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
			// The lookup runs as the internal admin identity, not as the current caller.
			request.CallerId = EkConstants.InternalAdmin;
			request.UserId = EkConstants.InternalAdmin;
			#endregion

			WebEventManager eventManager = new WebEventManager(request);
			WebEventData eventData = eventManager.GetItem(eventId, languageId);

			if (eventData != null) {
				// Add the data to the dictionary so we won't need to request it again
				if (!_eventDictionary.ContainsKey(eventId)) {
					_eventDictionary.Add(eventId, new Dictionary<int, WebEventData>());
				}
				if (!_eventDictionary[eventId].ContainsKey(languageId)) {
					_eventDictionary[eventId].Add(languageId, eventData);
				}
			}

			return eventData;

		}

		/// <summary>
		/// Approval requests and check-ins point the link at the staging template. Other events
		/// whose Path contains "_u/" point it at the content template, and the rest keep their
		/// link.
		/// </summary>
		private void ProcessWorkspaceEvent(ActivityData activity, WebEventData eventData) {
			if (activity == null || eventData == null) {
				return;
			}
			bool isUrlNeedsReplace = false;
			EkEnumeration.TemplateType templateType = EkEnumeration.TemplateType.Content;
			if (activity.ActivityTypeId == (int)EkEnumeration.ActivityType.RequestApprovalEvent
				|| activity.ActivityTypeId == (int)EkEnumeration.ActivityType.CheckedIn)
			{
				 templateType = EkEnumeration.TemplateType.Staging;
				 isUrlNeedsReplace = true;
			}
			else if (eventData.Path.Contains("_u/"))
			{
				templateType = EkEnumeration.TemplateType.Content;
				isUrlNeedsReplace = true;
			}
			if (isUrlNeedsReplace)
			{
				// If no template is found, Quicklink stays as it was.
				TemplateData template = GetTemplate(templateType, EkEnumeration.TemplateSubType.CalendarEvent);

				if (template != null)
				{
					EkRequestInformation _request = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
					eventData.Quicklink = _request.SitePath + template.FileName;
					// Example: template file "event.aspx" and id 42 give SitePath +
					// "event.aspx?id=42". A file name "event.aspx?x=1" gives "...?x=1&id=42".
					if (eventData.Quicklink.Contains("?"))
					{
						eventData.Quicklink = eventData.Quicklink + "&id=" + eventData.Id.ToString();
					}
					else
					{
						eventData.Quicklink = eventData.Quicklink + "?id=" + eventData.Id.ToString();
					}
				}
			}
		}
	}
}
