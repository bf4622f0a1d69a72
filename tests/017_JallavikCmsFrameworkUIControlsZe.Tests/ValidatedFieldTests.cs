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
            // The e-mail rule as markup declares it (<zenteTo:EmailRule />).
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
    }
}
