using System;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation;
using Xunit;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Tests
{
    public class ValidatedFieldTests
    {
        private static bool Passes(Rule rule, Control field)
        {
            InputValidator validator = rule.BuildServerSideValidator(field);
            validator.Validate();
            return validator.IsValid;
        }

        /// <summary>
        /// A field on a page with a required rule and an e-mail rule: the server side validators
        /// that the rules build refuse an empty value and a malformed address, and pass a good one.
        /// </summary>
        [Fact]
        public void ARequiredEmailFieldRefusesAnEmptyAndAMalformedValue()
        {
            var page = new Page();
            var field = new TextBox { ID = "email" };
            page.Controls.Add(field);
            Rule required = new RequiredRule("Required");
            // The e-mail rule as markup declares it (<zt:EmailRule />).
            Rule email = new EmailRule("Not an e-mail address").ValidationRule;

            field.Text = string.Empty;
            Assert.False(Passes(required, field));

            field.Text = "someone.example.com";
            Assert.True(Passes(required, field));
            Assert.False(Passes(email, field));

            field.Text = "someone@example.com";
            Assert.True(Passes(required, field));
            Assert.True(Passes(email, field));
        }
            /// <summary>
        /// A URL schema rule allows only the schemas of its list (spaces after its commas
        /// notwithstanding) and an empty value.
        /// </summary>
        [Fact]
        public void AUrlSchemaRuleRefusesASchemaOutsideItsList()
        {
            var page = new Page();
            var field = new TextBox { ID = "link" };
            page.Controls.Add(field);
            Rule schemas = new Core.Validation.UrlSchemaRule("http, https", "Not a web address");

            field.Text = "ftp://example.com/file";
            Assert.False(Passes(schemas, field));
            field.Text = "https://example.com/";
            Assert.True(Passes(schemas, field));
            field.Text = string.Empty;
            Assert.True(Passes(schemas, field));
        }

        /// <summary>
        /// A date field reads its text in its own culture, not the thread's, and hands that culture
        /// to its date rule, which refuses a date written in another culture's order.
        /// </summary>
        [Fact]
        public void ADateFieldReadsAndValidatesInItsCulture()
        {
            var page = new Page();
            var field = new CultureDateField { ID = "date", OverrideDefaultCulture = new CultureInfo("fr-FR") };
            page.Controls.Add(field);
            var box = new TextBox { ID = "text" };
            page.Controls.Add(box);

            field.Text = "31/12/2020";
            Assert.Equal(new DateTime(2020, 12, 31), field.Value);

            box.Text = "12/31/2020";
            Assert.False(Passes(field.DateRule, box));
            box.Text = "31/12/2020";
            Assert.True(Passes(field.DateRule, box));
        }

        /// <summary>
        /// A drop-down list is validated by the value of its selected item: a required rule
        /// refuses the empty choice and passes a chosen one.
        /// </summary>
        [Fact]
        public void ARequiredDropDownListIsValidatedByItsSelectedValue()
        {
            var page = new Page();
            var list = new DropDownList { ID = "colour" };
            list.Items.Add(new ListItem("Choose", string.Empty));
            list.Items.Add(new ListItem("Red", "red"));
            page.Controls.Add(list);
            Rule required = new RequiredRule("Required");

            list.SelectedIndex = 0;
            Assert.False(Passes(required, list));
            list.SelectedIndex = 1;
            Assert.True(Passes(required, list));
        }

        /// <summary>
        /// A date field whose culture differs from the thread's writes a date it reads back as the
        /// same date.
        /// </summary>
        [Fact]
        public void ADateFieldReadsBackTheDateItWasGiven()
        {
            CultureInfo thread = CultureInfo.CurrentCulture;
            CultureInfo.CurrentCulture = new CultureInfo("en-US");
            try
            {
                var field = new DateField { ID = "date", OverrideDefaultCulture = new CultureInfo("fr-FR") };
                field.Value = new DateTime(2020, 3, 5);
                Assert.Equal(new DateTime(2020, 3, 5), field.Value);
            }
            finally
            {
                CultureInfo.CurrentCulture = thread;
            }
        }

        /// <summary>
        /// A rule's message that holds double quotes stays one string in the client script.
        /// </summary>
        [Fact]
        public void AMessageWithQuotesStaysOneScriptString()
        {
            var regex = new Regex("^\"(?:[^\"\\\\]|\\\\.)*\"$");
            foreach (Rule rule in new Rule[] { new RequiredRule("Enter the \"name\""), new Core.Validation.IntegerRule("Enter a \"number\"") })
            {
                var sb = new StringBuilder();
                rule.BuildClientSideValidator(sb);
                string line = Array.Find(sb.ToString().Split('\n'), l => l.Contains("Enter"));
                Assert.Matches(regex, line.Substring(line.IndexOf(':') + 1).Trim());
            }
        }

        private class CultureDateField : DateField
        {
            public Rule DateRule
            {
                get { return this.DefaultValidationRule; }
            }
        }
    }
}
