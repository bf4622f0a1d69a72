/*
 * Checks the community module as the site wires it through ObjectFactory, with no licence key and
 * no database connection. The tests cover activity formatting and group lookup, what the data
 * classes hand out without a licence, and the validation rules for tags and invitations. They also
 * cover refusals for an anonymous visitor and that each factory interface the community classes
 * implement is registered and resolves to its class. Every test gets its requests from the shared
 * Site.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Reflection;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;
using Jallavik.Cms.Messaging.MessageFormatting;
using Xunit;

namespace Jallavik.Cms.Community.Tests
{
    public class CommunityTests
    {
        public CommunityTests()
        {
            // xUnit creates a new instance for each test, so this check runs before every test and
            // fails each one if the site loaded no registrations.
            Assert.NotEmpty(Site.Registrations);
        }

        [Fact]
        public void AMicroMessageActivityIsFormattedFromItsTemplate()
        {
            // 019 loads the community's formatters by name among the built-in ones.
            var formatters = ObjectFactory.GetMessageFormatters().Select(f => f.GetType().FullName).ToList();
            Assert.Contains("Jallavik.Cms.Messaging.MessageFormatting.CommunityGroupMessageFormatter", formatters);
            Assert.Contains("Jallavik.Cms.Messaging.MessageFormatting.MessageBoardMessageFormatter", formatters);
            // Single() fails unless exactly one MicroMessageMessageFormatter is registered.
            MessageFormatter formatter = ObjectFactory.GetMessageFormatters().OfType<MicroMessageMessageFormatter>().Single();
            const string template = "#@MicroMessage.Id@: @MicroMessage.Message@.";

            // The activity CmsMicroMessageStrategy publishes for a new micro-message; with no licence
            // key the micro-messages hand out an empty message, whose id and text fill the template.
            Assert.Equal("#0: .", formatter.Format(new ActivityData((long)EkEnumeration.CmsActivityType.CreateMicroMessage, 5, 7), 1033, template));
            // Other activities are left to the other formatters.
            Assert.Equal(template, formatter.Format(new ActivityData((long)EkEnumeration.CmsActivityType.CreateGroup, 5, 7), 1033, template));
        }

        [Fact]
        public void AGroupActivityNamesItsGroupInItsScopeOrAsItsObject()
        {
            ICommunityGroup groups = ObjectFactory.GetCommunityGroup(Site.Request(7));

            // Thread and blog-comment activities name their group in ScopeObjectId (12). A join
            // request names it as its own object, the 5 given to ActivityData. A micro-message has
            // no group and gives 0 whatever its scope.
            Assert.Equal(12, groups.GetGroupIdForActivity(new ActivityData((long)EkEnumeration.ActivityType.ForumThreadCreated, 5, 7) { ScopeObjectId = 12 }));
            Assert.Equal(12, groups.GetGroupIdForActivity(new ActivityData((long)EkEnumeration.ActivityType.BlogCommentAdded, 5, 7) { ScopeObjectId = 12 }));
            Assert.Equal(5, groups.GetGroupIdForActivity(new ActivityData((long)EkEnumeration.ActivityType.GroupJoinRequestSent, 5, 7) { ScopeObjectId = 12 }));
            Assert.Equal(0, groups.GetGroupIdForActivity(new ActivityData((long)EkEnumeration.CmsActivityType.CreateMicroMessage, 5, 7) { ScopeObjectId = 12 }));
        }

        [Fact]
        public void WithoutALicenceKeyGroupsAndMicroMessagesStoreAndHandOutNothing()
        {
            ICommunityGroup groups = ObjectFactory.GetCommunityGroup(Site.Request(7));
            var request = new CommunityGroupRequest();
            Assert.Null(groups.GetGroup(3));
            Assert.Empty(groups.GetAllGroups(ref request));
            Assert.False(groups.IsGroupUser(3, 7));

            IMicroMessage microMessages = ObjectFactory.GetMicroMessage(Site.Request(7));
            Assert.Null(microMessages.Add(new MicroMessageData { UserId = 7, MessageText = "hello" }));
            // Unlike GetGroup and Add, which give null, GetItem gives an empty item whose Id is 0.
            Assert.Equal(0, microMessages.GetItem(5).Id);
            Assert.Empty(microMessages.GetUserMessageList(new PagingInfo(), 7));
        }

        [Fact]
        public void ATagIsLettersAndDigitsOfAtMostAHundredCharacters()
        {
            var tags = new Tag(Site.Request(7));
            var errors = new Collection<string>();

            // Accented letters count as letters, so Café2024 is valid. The space and the '#' each
            // make a tag invalid and add one error to the same collection, giving two.
            Assert.True(tags.IsTagValid("Café2024", errors));
            Assert.False(tags.IsTagValid("two words", errors));
            Assert.False(tags.IsTagValid("c#", errors));
            Assert.Equal(2, errors.Count);
            // A new collection is taken here, so the single error comes from the 101-character
            // tag; 100 characters is still within the limit.
            Assert.False(tags.IsTagValid(new string('a', 101), errors = new Collection<string>()));
            Assert.Single(errors);
            Assert.True(tags.IsTagValid(new string('a', 100), new Collection<string>()));

            // A tag that breaks the rule is refused before it is stored.
            var refused = Assert.Throws<InvalidItemException>(() => ObjectFactory.GetTag(Site.Request(7)).SaveTag(new TagData { Text = "no spaces" }));
            // SaveTag runs the same check and carries its one error in the exception.
            Assert.Single(refused.Errors);
        }

        [Fact]
        public void AnInvitationNeedsASenderAMessageAndASubject()
        {
            var errors = new Collection<string>();
            var invitation = new FriendInvitation(Site.Request(7)) { SenderId = -1 };
            // With SenderId -1 and no message or subject, each of the three faults adds one error.
            Assert.False(invitation.IsValid(errors));
            Assert.Equal(3, errors.Count);

            invitation.SenderId = 7;
            invitation.UserMessage = "Be my colleague";
            invitation.NonuserSubject = "An invitation";
            Assert.True(invitation.IsValid(errors = new Collection<string>()));

            // An invitation to a group names the group too: with no licence key no group is found.
            var toGroup = new GroupInvitation(Site.Request(7)) { SenderId = 7, GroupId = 3, UserMessage = "Join us", UserSubject = "An invitation" };
            Assert.False(toGroup.IsValid(errors));
            // Sender, message and subject are all set, so the one error is the group that cannot
            // be found.
            Assert.Single(errors);
        }

        [Fact]
        public void AnInvitationOrJoinRequestThatIsNotThereIsNull()
        {
            // With no licence key the data layer finds none, as for an id that no request has.
            Assert.Null(Invitation.GetInvitation(9, Site.Request(7)));
            // Lookups by user and type, and by e-mail address and group, also give null rather
            // than an exception.
            Assert.Null(Invitation.GetInvitation(7, 5, ActionRequestType.FriendInvitation, 0, Site.Request(7)));
            Assert.Null(Invitation.GetInvitation(7, "ann@example.com", ActionRequestType.GroupInvitation, 3, Site.Request(7)));
            Assert.Null(GroupJoinRequest.GetRequestById(9, Site.Request(7)));
        }

        [Fact]
        public void AnAnonymousVisitorNeitherPostsToAMessageBoardNorKeepsFavourites()
        {
            Assert.Throws<CmsException>(() => ObjectFactory.GetMessageBoard(Site.Request(0)).CreateMessageBoardRecord(3, EkEnumeration.MessageBoardObjectType.Content, "Hello", false, 0));
            // Posting must throw CmsException itself; adding a favourite only has to throw
            // something.
            Assert.ThrowsAny<Exception>(() => ObjectFactory.GetFavoriteManager(Site.Request(0)).Add(new FavoriteItemData { ObjectId = 3 }));
        }

        [Fact]
        public void AnExtensionReplyWithoutAnErrorMessageGivesAnEmptyMessage()
        {
            // Without an ErrorMessage attribute the result is an empty string, not null; with one,
            // its value comes back as written.
            Assert.Equal("", ExtensionActionRequestInfo.GetErrorMessage("<ExtensionInfo><ActionRequestInfo Id=\"5\" /></ExtensionInfo>"));
            Assert.Equal("Full", ExtensionActionRequestInfo.GetErrorMessage("<ExtensionInfo><ActionRequestInfo ErrorMessage=\"Full\" /></ExtensionInfo>"));
        }

        [Fact]
        public void AFlagDefinitionOrFriendListThatCannotBeReadIsAnErrorNotAnEmptyList()
        {
            // The request has no connection string, so no database can be reached.
            Assert.ThrowsAny<Exception>(() => new Data.FlagDefinitionDal(Site.Request(7)).GetList(new Flag.FlagDefinitionCriteria()));
            Assert.ThrowsAny<Exception>(() => new Data.FriendsDal(Site.Request(7)).GetList(new FriendsCriteria()));
        }

        [Fact]
        public void TheSiteRegistersEveryObjectFactoryInterfaceOfTheCommunitysClasses()
        {
            // The return types of ObjectFactory's public static getters are the interfaces the
            // factory can hand out.
            var getters = typeof(ObjectFactory).GetMethods(BindingFlags.Public | BindingFlags.Static).Select(m => m.ReturnType).ToList();
            // Each registration becomes "type -> mapTo" text, the same shape the loop builds for
            // each expected pair.
            var registered = Site.Registrations.Select(r => (string)r.Attribute("type") + " -> " + (string)r.Attribute("mapTo")).ToList();
            int joined = 0;
            foreach (Type type in typeof(Tag).Assembly.GetExportedTypes().Where(t => t.IsClass && !t.IsAbstract))
            {
                // Only interfaces that an ObjectFactory getter returns count; interfaces from the
                // core library that holds object, and ICmsObject, are left out.
                foreach (Type contract in type.GetInterfaces().Where(i => getters.Contains(i) && i.Assembly != typeof(object).Assembly && i.Name != "ICmsObject"))
                {
                    // The interface must be named with its assembly's simple name, and the class
                    // with the Jallavik.Cms.Community assembly.
                    Assert.Contains(contract.FullName + ", " + contract.Assembly.GetName().Name + " -> " + type.FullName + ", Jallavik.Cms.Community", registered);
                    // Resolving the interface through the container's parameterless generic Get
                    // must give exactly this class, not a subclass or another implementation.
                    Assert.IsType(type, typeof(DependencyContainer).GetMethod("Get", Type.EmptyTypes).MakeGenericMethod(contract).Invoke(ObjectFactory.Container, null));
                    joined++;
                }
            }
            // Tags, groups, favourites and their folders, friends and their folders, flag
            // definitions, flags, forums, message boards (two interfaces) and micro-messages.
            Assert.Equal(14, joined);
        }
    }
}
