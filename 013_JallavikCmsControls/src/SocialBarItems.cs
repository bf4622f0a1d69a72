namespace Jallavik.Cms.Common.SocialBarItems
{
    using System;
    using System.Web;
    using Jallavik.Cms.Common;

    /// <summary>
    /// The social bar's items (SocialBar builds one per name in its Items list). Each fills the
    /// text, tooltip, icon, link and click script of 042's SocialBarItem for the page at link with
    /// title. strings are the labels SocialBar looked up for the item: text and tooltip first.
    /// A share item links to the outside service's submit address for the page.
    /// </summary>
    public abstract class ShareLink : SocialBarItem
    {
        protected ShareLink(string link, string title, string imagePath, string icon, string text, string toolTip, string addressFormat)
            : base(text, toolTip, imagePath + icon, string.Format(addressFormat, HttpUtility.UrlEncode(link), HttpUtility.UrlEncode(title)), string.Empty, link, title)
        {
            NavTarget = "_blank";
        }

        protected static string At(string[] strings, int index, string fallback)
        {
            return (strings != null && strings.Length > index) ? strings[index] : fallback;
        }
    }

    public class DiggLink : ShareLink
    {
        public DiggLink(string link, string title, string imagePath, string[] strings)
            : base(link, title, imagePath, "digg.gif", At(strings, 0, "Digg"), At(strings, 1, "Digg"), "http://digg.com/submit?url={0}&title={1}") { }
    }

    public class GoogleLink : ShareLink
    {
        public GoogleLink(string link, string title, string imagePath)
            : base(link, title, imagePath, "google.gif", "Google", "Google", "http://www.google.com/bookmarks/mark?op=edit&bkmk={0}&title={1}") { }
    }

    public class FurlLink : ShareLink
    {
        public FurlLink(string link, string title, string imagePath)
            : base(link, title, imagePath, "furl.gif", "Furl", "Furl", "http://www.furl.net/storeIt.jsp?u={0}&t={1}") { }
    }

    public class ReddLink : ShareLink
    {
        public ReddLink(string link, string title, string imagePath)
            : base(link, title, imagePath, "reddit.gif", "Reddit", "Reddit", "http://reddit.com/submit?url={0}&title={1}") { }
    }

    public class DeliciousLink : ShareLink
    {
        public DeliciousLink(string link, string title, string imagePath, string[] strings)
            : base(link, title, imagePath, "delicious.gif", At(strings, 0, "Delicious"), At(strings, 1, "Delicious"), "http://del.icio.us/post?url={0}&title={1}") { }
    }

    public class TechnoratiLink : ShareLink
    {
        public TechnoratiLink(string link, string title, string imagePath)
            : base(link, title, imagePath, "technorati.gif", "Technorati", "Technorati", "http://technorati.com/faves?add={0}") { }
    }

    public class YahooLink : ShareLink
    {
        public YahooLink(string link, string title, string imagePath)
            : base(link, title, imagePath, "yahoo.gif", "Yahoo", "Yahoo", "http://myweb2.search.yahoo.com/myresults/bookmarklet?u={0}&t={1}") { }
    }

    public class TwitterLink : ShareLink
    {
        public TwitterLink(string link, string title, string imagePath, string[] strings)
            : base(link, title, imagePath, "twitter.gif", At(strings, 0, "Twitter"), At(strings, 1, "Twitter"), "http://twitter.com/home?status={1}%20{0}") { }
    }

    public class FaceBookLink : ShareLink
    {
        public FaceBookLink(string link, string title, string imagePath, string[] strings)
            : base(link, title, imagePath, "facebook.gif", At(strings, 0, "FaceBook"), At(strings, 1, "FaceBook"), "http://www.facebook.com/sharer.php?u={0}&t={1}") { }
    }

    /// <summary>A mail to no one yet: strings[2] formats the subject and strings[3] the body, {0} the link and {1} the title.</summary>
    public class EmailLink : SocialBarItem
    {
        public EmailLink(string link, string title, string imagePath, string[] strings)
            : base(Label(strings, 0), Label(strings, 1), imagePath + "email.gif",
                  "mailto:?subject=" + Uri.EscapeDataString(string.Format(Label(strings, 2), link, title)) + "&body=" + Uri.EscapeDataString(string.Format(Label(strings, 3), link, title)),
                  string.Empty, link, title) { }

        private static string Label(string[] strings, int index)
        {
            return (strings != null && strings.Length > index) ? strings[index] : string.Empty;
        }
    }

    /// <summary>Prints the page in the browser.</summary>
    public class PrintLink : SocialBarItem
    {
        public PrintLink(string link, string title, string imagePath, string[] strings)
            : base(strings[0], strings[1], imagePath + "print.gif", "#", "window.print(); return false;", link, title) { }
    }

    /// <summary>Opens the messaging (or invitation) page navigateUrl; navClass (e.g. "ek_thickbox") styles the link.</summary>
    public class PMLink : SocialBarItem
    {
        public PMLink(string link, string title, string navigateUrl, string navClass, string imagePath, long objectId, EkEnumeration.CMSSocialBarTypes objectType, string[] strings)
            : base(strings[0], strings[1], imagePath + "message.gif", navigateUrl, string.Empty, link, title)
        {
            NavClass = navClass;
            ObjectID = objectId;
            ObjectType = objectType;
        }
    }

    public class InviteLink : PMLink
    {
        public InviteLink(string link, string title, string navigateUrl, string navClass, string imagePath, long objectId, EkEnumeration.CMSSocialBarTypes objectType, string[] strings)
            : base(link, title, navigateUrl, navClass, imagePath, objectId, objectType, strings)
        {
            ImageURL = imagePath + "invite.gif";
        }
    }

    /// <summary>
    /// Adds the object to the user's favorites, friends or groups, or undoes that, by the state the
    /// social bar found (memberState: for content 1 when a favorite; for a user a FriendStatus;
    /// for a group a GroupMemberStatus). strings hold text and tooltip to add, to remove, to
    /// cancel a request and to accept an invitation, in that order. The click hands the object,
    /// its kind, the state and the item's index to the page's social bar script.
    /// </summary>
    public class AddToLink : SocialBarItem
    {
        public const int Add = 0, Remove = 1, CancelRequest = 2, AcceptInvitation = 3;

        public AddToLink(string link, string title, string imagePath, int memberState, long objectId, EkEnumeration.CMSSocialBarTypes objectType, string clientId, int index, string[] strings, int languageId)
            : base(string.Empty, string.Empty, imagePath + "addto.gif", "#", string.Empty, link, title)
        {
            Action = ActionFor(objectType, memberState);
            Text = strings[2 * Action];
            ToolTip = strings[2 * Action + 1];
            ObjectID = objectId;
            ObjectType = objectType;
            NavOnClick = string.Format("JallavikSocialBar.addTo('{0}', {1}, {2}, '{3}', {4}, {5}); return false;", clientId, index, objectId, objectType, Action, languageId);
        }

        /// <summary>What a click does: Add, Remove, CancelRequest or AcceptInvitation.</summary>
        public int Action { get; private set; }

        public static int ActionFor(EkEnumeration.CMSSocialBarTypes objectType, int memberState)
        {
            switch (objectType)
            {
                case EkEnumeration.CMSSocialBarTypes.User:
                    switch ((EkEnumeration.FriendStatus)memberState)
                    {
                        case EkEnumeration.FriendStatus.Approved:
                        case EkEnumeration.FriendStatus.IsFriend:
                            return Remove;
                        case EkEnumeration.FriendStatus.Pending:
                            return CancelRequest;
                        case EkEnumeration.FriendStatus.Invited:
                            return AcceptInvitation;
                    }
                    return Add;
                case EkEnumeration.CMSSocialBarTypes.CommunityGroup:
                    switch ((EkEnumeration.GroupMemberStatus)memberState)
                    {
                        case EkEnumeration.GroupMemberStatus.NotInGroup:
                        case EkEnumeration.GroupMemberStatus.None:
                            return Add;
                        case EkEnumeration.GroupMemberStatus.Pending:
                            return CancelRequest;
                        case EkEnumeration.GroupMemberStatus.InvitedMember:
                            return AcceptInvitation;
                    }
                    return Remove;
                default:
                    return memberState > 0 ? Remove : Add;
            }
        }
    }
}
