/*
 * Exercises the rules engine, in which a Rule parses XML holding a condition of nested typed
 * predicates and two actions blocks. The rule evaluates the condition against named environments
 * of key-value pairs and exposes the actions of the block the outcome selects. Placeholders
 * written $scope.key$ inside value predicates are filled from those environments before
 * comparison. The helpers V and P build predicate XML by hand, and Evaluate runs one predicate
 * through evaluatePredicate, so arithmetic, comparison and logical predicates are checked apart
 * from whole rules.
 */
using System;
using System.Collections.Specialized;
using Jallavik.Cms.RulesEngine;
using Xunit;

namespace Jallavik.Cms.RulesEngine.Tests
{
    public class RuleTests
    {
        // Shown to visitors whose form says they are over 17 and whose cookie names them a member.
        const string MemberRule =
            "<rule><condition><predicate type=\"and\">" +
            "<predicate type=\"gt\"><predicate type=\"value\">$Form.age$</predicate><predicate type=\"value\">17</predicate></predicate>" +
            "<predicate type=\"eq\"><predicate type=\"value\">$cookie.level$</predicate><predicate type=\"value\">member</predicate></predicate>" +
            "</predicate></condition>" +
            "<actions><action type=\"show-content\"><param name=\"id\">42</param></action>" +
            "<action type=\"set-cookie\"><param name=\"cookie\">seen</param><param name=\"value\">$cookie.level$</param></action></actions>" +
            "<actions><action type=\"popup-message\"><param name=\"message\">Members' area</param></action></actions></rule>";

        static NameValueCollection Values(string key, string value)
        {
            return new NameValueCollection { { key, value } };
        }

        /// <summary>
        /// Adds the form and cookie environments to the set rather than to the rule, then returns
        /// the set's first rule, relying on the set to pass them on.
        /// </summary>
        static Rule RuleIn(RuleSet set, string age, string level)
        {
            set.AddEnvironment("form", Values("age", age));
            set.AddEnvironment("cookie", Values("level", level));
            return set.Rules[0];
        }

        [Fact]
        public void PlaceholdersDecideTheRuleAndTheActionsOfItsOutcomeRun()
        {
            // As the business-rules control does: the environment goes in through the rule set.
            var set = new RuleSet(1, "members", "members") { Rules = new[] { new Rule(7, "adult member", MemberRule) } };
            // Age 30 is greater than 17 and the level is member, so the condition holds and the
            // first actions block, with its two actions, applies.
            Rule rule = RuleIn(set, "30", "member");

            Assert.True(rule.execute());
            Assert.Equal(2, rule.Actions.Length);
            Assert.Equal("show-content", rule.Actions[0].ActionName);
            Assert.Equal("42", rule.Actions[0].Parameters["id"]);
            Assert.Equal("seen", rule.Actions[1].Parameters["cookie"]);

            // A new Rule is installed and the environments are added again. Age 12 fails the gt
            // against 17, so the second actions block, holding the single popup, is chosen.
            set.Rules = new[] { new Rule(7, "adult member", MemberRule) };
            rule = RuleIn(set, "12", "member");

            Assert.False(rule.execute());
            Assert.Single(rule.Actions);
            Assert.Equal("popup-message", rule.Actions[0].ActionName);
            // The popup message is written into an alert call, with its apostrophe escaped by a
            // backslash.
            Assert.Equal("<script>alert('Members\\' area');</script>", rule.Actions[0].Output);
        }

        /// <summary>
        /// Parses the predicate XML and evaluates its root element. When no rule is given, it uses
        /// a rule with no environment, so every placeholder resolves to empty.
        /// </summary>
        static string Evaluate(string predicate, Rule rule = null)
        {
            var doc = new System.Xml.XmlDocument();
            doc.LoadXml(predicate);
            return (rule ?? new Rule()).evaluatePredicate(doc.DocumentElement);
        }

        static string V(string value)
        {
            return "<predicate type=\"value\">" + value + "</predicate>";
        }

        /// <summary>
        /// Builds a predicate of the given type whose children are the already built argument
        /// strings, in order.
        /// </summary>
        static string P(string type, params string[] args)
        {
            return "<predicate type=\"" + type + "\">" + string.Concat(args) + "</predicate>";
        }

        [Fact]
        public void PlaceholdersTakeTheirScopeInAnyCaseAndUnknownOnesBecomeEmpty()
        {
            var rule = new Rule();
            rule.AddEnvironment("querystring", Values("Id", "5"));

            // The scope name matches regardless of case, so both QueryString and querystring
            // resolve Id to 5.
            Assert.Equal("5-5", Evaluate(V("$QueryString.Id$-$querystring.Id$"), rule));
            // An unknown scope, a token with no dot and a missing key each become empty, leaving
            // only the brackets.
            Assert.Equal("[]", Evaluate(V("[$user.name$$nodot$$querystring.page$]"), rule));
            // A scope added again replaces the one before.
            rule.AddEnvironment("querystring", Values("Id", "6"));
            Assert.Equal("6", Evaluate(V("$querystring.Id$"), rule));
        }

        [Fact]
        public void ComparisonsAreNumericButEqualityComparesText()
        {
            // gt compares numbers, so 10 beats 9 even though "10" sorts before "9" as text.
            Assert.Equal("True", Evaluate(P("gt", V("10"), V("9"))));
            Assert.Equal("True", Evaluate(P("lte", V("1.0"), V("1"))));
            // eq compares text, so "1.0" and "1" differ even though lte treated them as equal
            // numbers. neq is likewise case-sensitive.
            Assert.Equal("False", Evaluate(P("eq", V("1.0"), V("1"))));
            Assert.Equal("True", Evaluate(P("neq", V("a"), V("A"))));
            // The missing form key becomes empty, and an empty string cannot be parsed as a number
            // for lt.
            Assert.Throws<FormatException>(() => Evaluate(P("lt", V("$form.missing$"), V("1"))));
        }

        [Fact]
        public void ArithmeticResultsFeedComparisonsAndDivisionByZeroGivesZero()
        {
            // (7 + 3) mod 4 is 2, and eq then compares that result with "2".
            Assert.Equal("True", Evaluate(P("eq", P("mod", P("plu", V("7"), V("3")), V("4")), V("2"))));
            Assert.Equal("6", Evaluate(P("mul", P("sub", V("5"), V("2")), V("2"))));
            Assert.Equal("2.5", Evaluate(P("div", V("5"), V("2"))));
            // Division by zero yields "0" instead of throwing.
            Assert.Equal("0", Evaluate(P("div", V("5"), V("0"))));
        }

        [Fact]
        public void LogicalPredicates()
        {
            string t = P("eq", V("a"), V("a")), f = P("eq", V("a"), V("b"));
            // and and or return lower-case true and false, while not, like the comparisons,
            // returns True and False.
            Assert.Equal("false", Evaluate(P("and", t, f)));
            Assert.Equal("true", Evaluate(P("and", t, t)));
            Assert.Equal("true", Evaluate(P("or", f, t)));
            Assert.Equal("false", Evaluate(P("or", f, f)));
            Assert.Equal("True", Evaluate(P("not", f)));
            // "and" stops at the first false argument, before the unknown type that would throw.
            Assert.Equal("false", Evaluate(P("and", f, P("nonesuch", V("1")))));
            // An unknown predicate type throws a plain Exception, which Assert.Throws requires
            // exactly.
            Assert.Throws<Exception>(() => Evaluate(P("nonesuch", V("1"))));
        }

        [Fact]
        public void ScriptActionsEscapeTheirTextAndDisplayMessageDoesNot()
        {
            var rule = new Rule(
                "<rule><condition>" + P("eq", V("1"), V("1")) + "</condition><actions>" +
                "<action type=\"redirect-window\"><param name=\"message\">/a?b='c'</param></action>" +
                "<action type=\"popup-window\"><param name=\"url\">&lt;/script&gt;</param></action>" +
                "<action type=\"display-message\"><param name=\"message\">&lt;b&gt;hi&lt;/b&gt;</param></action>" +
                "<action type=\"show-calendar\"><param name=\"name\">3</param></action>" +
                "</actions></rule>");

            Assert.True(rule.execute());
            // The redirect takes its address from the message parameter, stores it as the url
            // parameter, and escapes its single quotes for the script string.
            Assert.Equal("<script>window.location.href = '/a?b=\\'c\\'';</script>", rule.Actions[0].Output);
            Assert.Equal("/a?b='c'", rule.Actions[0].Parameters["url"]);
            Assert.Equal("<script>window.open( '\\u003c/script\\u003e', '', '' );</script>", rule.Actions[1].Output);
            // display-message writes its decoded text as it is, markup included.
            Assert.Equal("<b>hi</b>", rule.Actions[2].Output);
            // A misnamed parameter leaves the id at 0.
            Assert.Equal("0", rule.Actions[3].Parameters["id"]);
        }
    }
}
