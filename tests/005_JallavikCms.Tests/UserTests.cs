using System.Text.RegularExpressions;
using Jallavik.Cms.BusinessObjects.User;
using Jallavik.Cms.Common;
using Jallavik.Cms.User;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    public class UserTests
    {
        /// <summary>
        /// The site's ObjectFactory (029's Web.config) hands out 005's user, and whether someone is
        /// logged in, as an author or a member, follows the request's user id and membership flag;
        /// with no user the database is not asked.
        /// </summary>
        [Fact]
        public void TheSiteUserAnswersWhoIsLoggedInFromTheRequest()
        {
            var probe = RegistrationsTests.InSite<SiteUserProbe>();
            Assert.Equal("Jallavik.Cms.BusinessObjects.User.UserManager False", probe.Default());
            Assert.Equal("False False False False", probe.Answers(0, 0));
            Assert.Equal("True True False", probe.Answers(42, 0));
            Assert.Equal("True False True", probe.Answers(43, 1));
        }

        [Fact]
        public void ARandomPasswordHasTenCharactersOfBothCasesAndDigitsAndDiffersEachTime()
        {
            var users = new UserManager(TestRequestInfo.Request());
            string first = users.GetRandomPasswordforDefaultRegex();
            Assert.Matches(new Regex("^(?=.*[A-Z])(?=.*[a-z])(?=.*[0-9]).{10}$"), first);
            Assert.NotEqual(first, users.GetRandomPasswordforDefaultRegex());
        }
    }

    public class SiteUserProbe : SiteFactoryProbe
    {
        public string Default()
        {
            IUser user = ObjectFactory.GetUser();
            return user.GetType().FullName + " " + user.IsLoggedIn;
        }

        public string Answers(long userId, int membership)
        {
            EkRequestInformation request = TestRequestInfo.Request();
            request.UserId = userId;
            request.IsMembershipUser = membership;
            IUser user = ObjectFactory.GetUser(request);
            string answers = user.IsLoggedIn + " " + user.IsCmsUser + " " + user.IsMembershipUser;
            return userId > 0 ? answers : answers + " " + user.IsCmsLoggedIn;
        }
    }
}
