/*
 * Defines a country record and the criteria type that orders country lookups. CountryData holds an
 * id, a display name, two ISO code strings and an enabled flag. These can be set through the
 * constructor or the properties. Validate checks the values on demand and does not throw. Nothing
 * enforces the rules on assignment, so callers must call Validate and inspect the returned
 * collection before relying on the values.
 */
using Jallavik.Cms.Contracts;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using System;

namespace Jallavik.Cms.Commerce
{

    /// <summary>
    /// Class to represet search criteria for Country plugins.
    /// </summary>
    [Serializable]
    public class CountryCriteria : Jallavik.Cms.Common.Criteria<CountryProperty>
    {
        public CountryCriteria() : base() { }
                
        /// <summary>
        /// Passes the sort field and direction straight to the base Criteria; the parameterless
        /// constructor above leaves ordering to the base defaults.
        /// </summary>
        public CountryCriteria(CountryProperty orderByField, Jallavik.Cms.Common.EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }
    }

    [Serializable]
    public class CountryData
    {
        private int _id;
        private string _shortIsoCode;
        private string _longIsoCode;
        private Boolean _enabled;
        private string _name;

        /// <summary>
        /// Leaves every string null, the id 0 and Enabled false, so Validate on a fresh instance
        /// reports four errors: long code, short code, id and name.
        /// </summary>
        public CountryData() { }

        public CountryData(int id, String name, String shortIsoCode, String longIsoCode, Boolean enabled)
        {
            this._id = id;
            this._name = name;
            this._shortIsoCode = shortIsoCode;
            this._longIsoCode = longIsoCode;
            this._enabled = enabled;
        }

        /// <summary>
        /// The country id.
        /// </summary>
        public int Id
        {
            get { return (this._id); }
            set { this._id = value; }
        }

        public string Name
        {
            get { return (this._name); }
            set { this._name = value; }
        }

        /// <summary>
        /// Shorthand notation for the country, i.e., US. This string value must be 2 characters in length.
        /// </summary>
        public string ShortIsoCode
        {
            get { return (this._shortIsoCode); }
            set { this._shortIsoCode = value; }
        }

        /// <summary>
        /// Longhand notation for the country, i.e., USA. This string value must be 3 characters in length.
        /// </summary>
        public string LongIsoCode
        {
            get { return (this._longIsoCode); }
            set { this._longIsoCode = value; }
        }

        public Boolean Enabled
        {
            get { return (this._enabled); }
            set { this._enabled = value; }
        }

        /// <summary>
        /// Test for, and return, validation errors contained in the current instance of this class.
        /// </summary>
        /// <returns>Validation results collection.</returns>
        public ValidationResults Validate()
        {
            // Each check below runs on its own and appends its own result, so one call reports
            // every failing field rather than stopping at the first.
            ValidationResults errors = new ValidationResults();

            // Null, empty and wrong-length codes all yield the same Country_LongIso3Chars error;
            // for example "US" has length 2 and fails here, while "USA" passes.
            if (string.IsNullOrEmpty(LongIsoCode))
            {
                errors.AddResult(new ValidationResult(Errors.Country_LongIso3Chars, this, "LongIsoCode", "", null));
            }
            else if (LongIsoCode.Length != 3)
            {
                errors.AddResult(new ValidationResult(Errors.Country_LongIso3Chars, this, "LongIsoCode", "", null));
            }
                
            // The short code follows the same pattern with exactly two characters, so "USA" fails
            // here with Country_ShortIso2Chars.
            if (string.IsNullOrEmpty(ShortIsoCode))
            {
                errors.AddResult(new ValidationResult(Errors.Country_ShortIso2Chars, this, "ShortIsoCode", "", null));
            }
            else if (ShortIsoCode.Length != 2)
            {
                errors.AddResult(new ValidationResult(Errors.Country_ShortIso2Chars, this, "ShortIsoCode", "", null));
            }

            // Zero and negative ids fail, so an id must be assigned before validation passes.
            if (Id <= 0)
            {
                errors.AddResult(new ValidationResult(Errors.Country_IdRequired, this, "Id", "", null));
            }

            if (string.IsNullOrEmpty(Name))
            {
                errors.AddResult(new ValidationResult(Errors.Country_NameRequired, this, "Name", "", null));
            }

            return errors;
        }
        public override string ToString()
        {
            // Returns null when Name was never set.
            return this.Name;
        }
    }
}
