/*
 * Defines a region record within a country and the criteria type that orders region lookups.
 * RegionData holds an id, a name, the owning country id, a code and an enabled flag. Validate
 * checks the code, name and country id, returns every failure at once and does not throw.
 */
using Jallavik.Cms.Contracts;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using System;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Class to represet search criteria for the Region plugins.
    /// </summary>
    [Serializable]
    [System.Runtime.Serialization.DataContract]
    public class RegionCriteria : Jallavik.Cms.Common.Criteria<RegionProperty>
    {
        /// <summary>
        /// Defaults the ordering to Id ascending.
        /// </summary>
        public RegionCriteria() : this(RegionProperty.Id, Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Ascending) { }

        public RegionCriteria(RegionProperty orderByField, Jallavik.Cms.Common.EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }
    }

    [Serializable]
    public class RegionData
    {
        private long _id;
        private long _countryId;
        private string _alphaCode;
        private Boolean _enabled;
        private string _name;

        /// <summary>
        /// A default instance fails all three checks, since the strings start null and CountryId is
        /// 0.
        /// </summary>
        public RegionData() { }

        /// <summary>
        /// Leaves Id at 0; Validate does not check Id, so a region built here can pass validation
        /// before it has one.
        /// </summary>
        public RegionData(String name, long countryId, String code, Boolean enabled)
        {
            this._countryId = countryId;
            this._alphaCode = code;
            this._name = name;
            this._enabled = enabled;
        }

        public long Id
        {
            get { return (this._id); }
            set { this._id = value; }
        }

        public string Name
        {
            get { return (this._name); }
            set { this._name = value; }
        }

        public long CountryId
        {
            get { return (this._countryId); }
            set { this._countryId = value; }
        }

        public string Code
        {
            get { return (this._alphaCode); }
            set { this._alphaCode = value; }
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
            ValidationResults errors = new ValidationResults();

            // Null or empty codes and codes longer than five characters share the
            // Region_CodeRequired error; for example "ABCDEF" with length 6 fails, while "CA"
            // passes.
            if (string.IsNullOrEmpty(Code))
            {
                errors.AddResult(new ValidationResult(Errors.Region_CodeRequired, this, "Code", "", null));
            }
            else if (Code.Length < 1 || Code.Length > 5)
            {
                errors.AddResult(new ValidationResult(Errors.Region_CodeRequired, this, "Code", "", null));
            }

            if (string.IsNullOrEmpty(Name))
            {
                errors.AddResult(new ValidationResult(Errors.Region_NameRequired, this, "Name", "", null));
            }

            // Accepts -1 and any positive id but rejects 0 and anything below -1; for example -2
            // and 0 fail.
            if (CountryId < -1 || CountryId == 0)
            {
                errors.AddResult(new ValidationResult(Errors.Region_CountryId, this, "CountryId", "", null));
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
