/*
 * Tests the targeting rule operator fields, each of which takes a left value, an operator code and
 * a right value and returns whether the comparison holds. The numeric and date fields use the
 * codes EQ, NE, LT, GT, LE and GE. The string and enum fields spell out Equals and use NE for
 * inequality. An operator a field does not support, such as XX for numbers or GT for enums, yields
 * false rather than throwing.
 */
using System;
using System.Linq;
using Jallavik.Cms.Content.Targeting.Rules;
using Xunit;

namespace Jallavik.Cms.Tests
{
    [Collection("ObjectFactory")]
    public class TargetingFieldTests
    {
        [Fact]
        public void NumericOperatorsCompareByValue()
        {
            var field = new NumericOperatorField();

            Assert.True(field.Evaluate(3, "LT", 4));
            Assert.True(field.Evaluate(4, "GE", 4));
            Assert.False(field.Evaluate(4, "GT", 4));
            Assert.True(field.Evaluate(4, "NE", 5));
            Assert.False(field.Evaluate(4, "XX", 4));
            // The operators are offered in order and the first is the default.
            Assert.Equal(new[] { "EQ", "NE", "LT", "GT", "LE", "GE" }, field.Options.Select(o => o.Value));
            Assert.Equal("EQ", field.DefaultValue.Value);
        }

        [Fact]
        public void DateOperatorsCompareCalendarDates()
        {
            var field = new DateOperatorField();

            // Date equality ignores the time of day, so 09:00 and 23:00 on the same day compare
            // equal.
            Assert.True(field.Evaluate(new DateTime(2020, 1, 1, 9, 0, 0), "EQ", new DateTime(2020, 1, 1, 23, 0, 0)));
            Assert.True(field.Evaluate(new DateTime(2020, 1, 1), "LT", new DateTime(2020, 1, 2)));
            Assert.False(field.Evaluate(new DateTime(2020, 1, 2), "LE", new DateTime(2020, 1, 1)));
        }

        [Fact]
        public void StringOperatorsIgnoreCaseAndTreatNullAsEmpty()
        {
            var field = new StringOperatorField();

            Assert.True(field.Evaluate("Annual Report", "Equals", "annual report"));
            // Contains ignores case and can match across a word boundary, so "AL RE" is found
            // inside "Annual Report".
            Assert.True(field.Evaluate("Annual Report", "Contains", "AL RE"));
            Assert.True(field.Evaluate("Annual Report", "StartsWith", "annual"));
            Assert.True(field.Evaluate("Annual Report", "EndsWith", "REPORT"));
            // A null left side behaves as an empty string, so it equals "".
            Assert.True(field.Evaluate(null, "Equals", ""));
            // NE also ignores case, so "a" and "A" do not count as unequal.
            Assert.False(field.Evaluate("a", "NE", "A"));
        }

        [Fact]
        public void EnumOperatorsMatchExactly()
        {
            var field = new EnumOperatorField();

            Assert.True(field.Evaluate("Monday", "Equals", "Monday"));
            // Unlike the string field, enum equality is case-sensitive.
            Assert.False(field.Evaluate("Monday", "Equals", "monday"));
            Assert.True(field.Evaluate("Monday", "NE", "Tuesday"));
            Assert.False(field.Evaluate("Monday", "GT", "Tuesday"));
        }
    }
}
