using Jallavik.Cms.Common;
using Jallavik.Cms.PageBuilder;
using System.Web;

using Jallavik.Cms.Extensibility;

namespace Jallavik.Cms.Controls
{
	/// <summary>
	/// Event data raised when an item on a social sharing bar is clicked; the object id and request
	/// information are passed through to the base event arguments.
	/// </summary>
	public class SocialBarClickEventArgs : CmsEventArgs
	{
		/// <summary>
		/// With no object given, the id is -1 and the request information is null.
		/// </summary>
		public SocialBarClickEventArgs() : this(-1, null) { }

		public SocialBarClickEventArgs(long objectId) : this(objectId, null) { }

		public SocialBarClickEventArgs(long objectId, EkRequestInformation requestInformation) 
			: base(objectId, requestInformation) { }

		/// <summary>
		/// On clck event name
		/// </summary>
		public string EventName { get; set; }

		/// <summary>
		/// item that was clicked i.e. rss, email, blog, print, facebook, google, twitter, linkedin, pinterest, gplus
		/// </summary>
		public string ItemClicked { get; set; }

		/// <summary>
		/// Content, media, blogEntry, etc
		/// </summary>
		public EkEnumeration.CMSSocialBarTypes ObjectType { get; set; }

		/// <summary>
		/// language id used to construct the links available to PageBuilder
		/// </summary>
		public int LanguageId { get; set; }
	}
}
