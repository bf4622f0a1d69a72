/*
 * Tests two things: template parameters, which validate a value according to their attribute value
 * type, and templates, whose XML holds display text in a template element followed by the
 * predicate or action it stands for.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.RulesEngine;
using Xunit;

namespace Jallavik.Cms.RulesEngine.Tests
{
    public class TemplateTests
    {
        /// <summary>
        /// Every parameter built here has id 3, name count and value 1; only the value type
        /// differs.
        /// </summary>
        static TemplateParam Param(EkEnumeration.CustomAttributeValueTypes type)
        {
            return new TemplateParam(3, "count", "1", type, EkEnumeration.RuleTemplateType.Condition);
        }

        [Fact]
        public void AParameterThatIsNotAWholeNumberFailsValidation()
        {
            var count = Param(EkEnumeration.CustomAttributeValueTypes.Numeric);

            // A negative number and a decimal form both fail while 42 passes, so a numeric value
            // must be a non-negative whole number without a decimal point.
            Assert.False(count.Validate("-5"));
            Assert.False(count.Validate("3.0"));
            Assert.True(count.Validate("42"));
        }

        [Fact]
        public void ParameterTypesAsTheTemplateTablesStoreThemValidateByType()
        {
            // The UI casts the stored parameter_type number to the enum: 1 yes/no, 3 date, 0 text.
            Assert.True(Param((EkEnumeration.CustomAttributeValueTypes)1).Validate(" TRUE "));
            Assert.False(Param((EkEnumeration.CustomAttributeValueTypes)1).Validate("yes"));
            Assert.False(Param((EkEnumeration.CustomAttributeValueTypes)3).Validate("not a date"));
            Assert.True(Param((EkEnumeration.CustomAttributeValueTypes)0).Validate(""));
            // A select list parameter rejects the value "a".
            Assert.False(Param(EkEnumeration.CustomAttributeValueTypes.SelectList).Validate("a"));
        }

        [Fact]
        public void ATemplateSplitsItsTextFromItsPredicate()
        {
            var template = new Template();
            template.XML = "<template>Visitor is\nolder than {age}</template><predicate type=\"gt\"><predicate type=\"value\">$form.age$</predicate></predicate>";

            // The text of the template element becomes TemplateString, with its line break turned
            // into a space. The rest of the XML becomes Predicate, whether it is a predicate or an
            // action.
            Assert.Equal("Visitor is older than {age}", template.TemplateString);
            Assert.StartsWith("<predicate type=\"gt\">", template.Predicate);

            template.XML = "<template>Show content</template><action type=\"show-content\"><param name=\"id\">0</param></action>";
            Assert.StartsWith("<action type=\"show-content\">", template.Predicate);

            // Without a template element, the whole XML is taken as the text.
            template.XML = "plain text";
            Assert.Equal("plain text", template.TemplateString);
        }
    }
}
