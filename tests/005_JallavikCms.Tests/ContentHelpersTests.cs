/*
 * Tests content helpers. Targeting rules are evaluated in a separate application domain against a
 * hand-built HttpContext and the UTC clock. The HTML difference is computed word by word. Workflow
 * activity lists are validated. Menu items are reordered among their siblings.
 */
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.IO;
using System.Web;
using Jallavik.Cms.BusinessObjects.Content;
using Jallavik.Cms.BusinessObjects.ContentWorkflow;
using Jallavik.Cms.BusinessObjects.Organization;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content.Targeting.Rules;
using Jallavik.Cms.Contracts.Common;
using Jallavik.Cms.Contracts.ContentWorkflow;
using Jallavik.Cms.Organization;
using Xunit;
using ContentManager = Jallavik.Cms.BusinessObjects.Content.Content;
using MenuItemData = Jallavik.Cms.Organization.MenuItemData;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    /// <summary>
    /// Tests in the same xunit collection never run in parallel with each other.
    /// </summary>
    [Collection("Settings")]
    public class ContentHelpersTests
    {
        /// <summary>
        /// Alternating arguments fill the rule's Values: RuleOf("key", "campaign", "operator",
        /// "Equals") sets Values["key"] = "campaign" and Values["operator"] = "Equals".
        /// </summary>
        internal static Rule RuleOf(params string[] keysAndValues)
        {
            var rule = new Rule();
            for (int i = 0; i < keysAndValues.Length; i += 2)
            {
                rule.Values[keysAndValues[i]] = keysAndValues[i + 1];
            }
            return rule;
        }

        /// <summary>
        /// Runs in a domain of its own: once the rule templates' messages or a request exist,
        /// System.Web reads the configuration of a web application, which the other tests' domain
        /// must not.
        /// </summary>
        [Fact]
        public void TargetingRulesAreEvaluatedAgainstTheRequestAndTheServersUtcClock()
        {
            // The new domain gets the same base folder and configuration file, so it loads the
            // same assemblies and App.config.
            var setup = new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile };
            // The domain stays until the process ends, like the site's in RegistrationsTests.
            AppDomain requestDomain = AppDomain.CreateDomain("request", null, setup);
            // The probe lives in the other domain because it derives from MarshalByRefObject; only
            // its bool[] result is marshalled back.
            var probe = (RequestRuleProbe)requestDomain.CreateInstanceAndUnwrap(typeof(RequestRuleProbe).Assembly.FullName, typeof(RequestRuleProbe).FullName);
            // The nine expected values match the probe's nine rules in order.
            Assert.Equal(new[] { true, false, true, true, false, true, false, true, false }, probe.Evaluate());
        }

        [Fact]
        public void HtmlDifferenceMarksRemovedAndAddedWordsAndKeepsTheNewMarkup()
        {
            var content = new ContentManager(TestRequestInfo.Request());

            // Removed words are wrapped in del and added words in ins, with diffdel and diffins
            // classes, while the unchanged words and the new markup stay as they are.
            Assert.Equal("<p>The <del class=\"diffdel\">quick</del><ins class=\"diffins\">slow</ins> brown fox<ins class=\"diffins\"> jumps</ins></p>",
                content.GetHtmlDifference("<p>The quick brown fox</p>", "<p>The slow brown fox jumps</p>"));
            // A change of markup alone shows the new tags and marks no text.
            Assert.Equal("<p><i>bold</i> text</p>", content.GetHtmlDifference("<p><b>bold</b> text</p>", "<p><i>bold</i> text</p>"));
            // With no new HTML, all of the old text is marked as deleted.
            Assert.Equal("<del class=\"diffdel\">gone</del>", content.GetHtmlDifference("gone", null));
        }

        [Fact]
        public void WorkflowActivitiesNeedANameAnApproverOneDefinitionAndDistinctOrders()
        {
            var utilities = new ContentWorkflowUtilities(TestRequestInfo.Request());
            Func<string, long, long, int, ContentWorkflowActivityData> activity = (name, user, definition, order) =>
                new ContentWorkflowActivityData { ActivityName = name, UserId = user, DefinitionId = definition, ApprovalOrder = order, UserType = ContentWorkflowUserType.User };

            // A valid list: named activities, real users, one definition and distinct approval
            // orders.
            utilities.ValiDateActivityData(new List<ContentWorkflowActivityData> { activity("Review", 7, 1, 1), activity("Legal", 8, 1, 2) });
            // Each call below breaks one rule: an empty list, an empty name, user 0, two
            // definitions, or a repeated order. Each must throw CmsException.
            Assert.Throws<CmsException>(() => utilities.ValiDateActivityData(new List<ContentWorkflowActivityData>()));
            Assert.Throws<CmsException>(() => utilities.ValiDateActivityData(new List<ContentWorkflowActivityData> { activity("", 7, 1, 1) }));
            Assert.Throws<CmsException>(() => utilities.ValiDateActivityData(new List<ContentWorkflowActivityData> { activity("Review", 0, 1, 1) }));
            Assert.Throws<CmsException>(() => utilities.ValiDateActivityData(new List<ContentWorkflowActivityData> { activity("Review", 7, 1, 1), activity("Legal", 8, 2, 2) }));
            Assert.Throws<CmsException>(() => utilities.ValiDateActivityData(new List<ContentWorkflowActivityData> { activity("Review", 7, 1, 1), activity("Legal", 8, 1, 1) }));
        }

        [Fact]
        public void AMovedMenuItemTakesItsNewPlaceAmongItsSiblings()
        {
            Func<long, int, object> sibling = (id, ordinal) =>
            {
                IDictionary<string, object> item = new ExpandoObject();
                item["Id"] = id;
                item["Ordinal"] = ordinal;
                return item;
            };
            // The siblings hold ordinals 1 to 4, and the moved item's Ordinal is its new 1-based
            // position.
            var siblings = new List<dynamic> { sibling(10, 1), sibling(20, 2), sibling(30, 3), sibling(40, 4) };
            Func<long, int, string> move = (id, ordinal) =>
                new OrdinalHelper().GetOrderedListOfIds(new MenuItemData { Id = id, Ordinal = ordinal }, siblings);

            // Moving 40 to position 1 pushes the others down: 40,10,20,30.
            Assert.Equal("40,10,20,30", move(40, 1));
            // Moving 10 to position 4 pulls the others up: 20,30,40,10.
            Assert.Equal("20,30,40,10", move(10, 4));
            Assert.Equal("10,40,20,30", move(40, 2));
            Assert.Equal("20,30,10,40", move(10, 3));
            // A single item has nothing to order.
            Assert.Null(new OrdinalHelper().GetOrderedListOfIds(new MenuItemData { Id = 10, Ordinal = 2 }, new List<dynamic> { sibling(10, 1) }));
        }
    }

    /// <summary>Evaluates query string, cookie and clock rules against a request of its own domain.</summary>
    public class RequestRuleProbe : MarshalByRefObject
    {
        /// <summary>
        /// The nine results follow the order of the array and the expectations in the test.
        /// </summary>
        public bool[] Evaluate()
        {
            // The templates first: their messages come through ObjectFactory, which reads this
            // domain's configuration before a request exists.
            var query = new QueryStringRuleTemplate();
            var cookie = new CookieRuleTemplate();
            var dayOfWeek = new DayOfWeekRuleTemplate();
            var hourOfDay = new HourOfDayRuleTemplate();
            // HttpRequest takes the query string separately from the URL, and the rules read
            // parameters from it.
            var request = new HttpRequest("page.aspx", "http://127.0.0.1/page.aspx?campaign=Spring&ref=mail", "campaign=Spring&ref=mail");
            request.Cookies.Add(new HttpCookie("segment", "returning-visitor"));
            // The rule templates read the current request through HttpContext.Current, so it must
            // be set before any evaluation.
            HttpContext.Current = new HttpContext(request, new HttpResponse(TextWriter.Null));
            // DayOfWeek counts from Sunday as 0, and the day is taken from the UTC clock, as the
            // day rule is expected to do.
            string today = ((int)DateTime.UtcNow.DayOfWeek).ToString();
            // "Spring" equals "spring", so the query comparison ignores case. An hour is 0 to 23,
            // so "LT 24" always holds and "GT 23" never does.
            return new[]
            {
                query.Evaluate(ContentHelpersTests.RuleOf("key", "campaign", "operator", "Equals", "value", "spring")),
                query.Evaluate(ContentHelpersTests.RuleOf("key", "campaign", "operator", "NE", "value", "spring")),
                // A parameter the request lacks counts as empty text.
                query.Evaluate(ContentHelpersTests.RuleOf("key", "missing", "operator", "Equals", "value", "")),
                cookie.Evaluate(ContentHelpersTests.RuleOf("name", "segment", "operator", "StartsWith", "value", "returning")),
                // Without the cookie the rule fails whatever the operator.
                cookie.Evaluate(ContentHelpersTests.RuleOf("name", "other", "operator", "NE", "value", "x")),
                dayOfWeek.Evaluate(ContentHelpersTests.RuleOf("operator", "Equals", "dayofweek", today)),
                dayOfWeek.Evaluate(ContentHelpersTests.RuleOf("operator", "NE", "dayofweek", today)),
                hourOfDay.Evaluate(ContentHelpersTests.RuleOf("operator", "LT", "hour", "24")),
                hourOfDay.Evaluate(ContentHelpersTests.RuleOf("operator", "GT", "hour", "23"))
            };
        }
    }
}
