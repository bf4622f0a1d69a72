/*
 * Names the validation kinds a custom property can use, each paired with display text in a
 * DescriptionAttribute that code can read through reflection.
 */
using System.ComponentModel;
namespace Jallavik.Cms.Common
{
    /// <summary>
    /// Each member has an explicit number, so reordering members leaves their values unchanged.
    /// </summary>
    public enum CustomPropertyValidationTypes
    {
        [Description("Required Field")]
        Required = 0,
        /// <summary>
        /// Numbering jumps from 0 to 2, so no member has the value 1, and Enum.IsDefined returns
        /// false for it.
        /// </summary>
        [Description("Numeric Field")]
        Numeric = 2,
        [Description("String Field")]
        String = 3,
        [Description("Date Field")]
        Date = 4,
        [Description("Email Field")]
        Email = 5,
        [Description("Credit Card Field")]
        CreditCard =6,
        [Description("Social Secruity Field")]
        SocialSecurity =7,
        [Description("TimeZone Field")]
        TimeZone=8,
        [Description("Input Field")]
        Input = 9,
        [Description("US State code")]
        UnitedStatesStateCode = 10,
        [Description("US Zip code")]
        UnitedStatesZipcode = 11,
        [Description("US Phone Number")]
        UnitedStatesPhoneNumber = 12,
        [Description("Canadian Postal Code")]
        CanadianPostalCode =13,
        [Description("Time Field")]
        Time=14,
        [Description("IP Address Field")]
        IPAddress=15,
        [Description("Dollar Field")]
        DollarAmount = 16,
        [Description("Canadian Social Security")]
        CanadianSocialSecurity = 17
    }
}
