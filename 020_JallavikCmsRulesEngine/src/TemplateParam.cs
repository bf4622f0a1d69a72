namespace Jallavik.Cms.RulesEngine
{
    using System;
    using System.Text.RegularExpressions;

    using Jallavik.Cms.Common;

    /// <summary>
    /// Represents the TemplateParam class
    /// </summary>
    public class TemplateParam
    {
        #region Members

        /// <summary>
        /// Accepts only one or more ASCII-range digit characters as matched by \d: "42" passes,
        /// while "-5", "3.0", " 7" and "" fail.
        /// </summary>
        private Regex _isNumber = new Regex(@"^\d+$");

        private long _templateid;
        private string _paramname = "";
        private string _sdefaultvalue = "";
        /// <summary>
        /// Decides which rule Validate applies; Boolean, Date, Numeric and String are the types
        /// handled.
        /// </summary>
        private EkEnumeration.CustomAttributeValueTypes _eparamdatatype;
        private EkEnumeration.RuleTemplateType _etemplatetype;

        #endregion

        #region Constructors

        /// <summary>
        /// Instantiate the TemplateParam class
        /// </summary>
        /// <param name="templateid">Template Id</param>
        /// <param name="name">Name</param>
        /// <param name="defaultval">Default Value</param>
        /// <param name="datatype">Data Type</param>
        /// <param name="templatetype">Template Type</param>
        public TemplateParam(long templateid, string name, string defaultval, EkEnumeration.CustomAttributeValueTypes datatype, EkEnumeration.RuleTemplateType templatetype)
        {
            _templateid = templateid;
            _paramname = name;
            _sdefaultvalue = defaultval;
            _eparamdatatype = datatype;
            _etemplatetype = templatetype;
        }

        #endregion

        #region Base Properties

        /// <summary>
        /// Gets the Template ID
        /// </summary>
        public long TemplateID
        {
            get
            {
                return (_templateid);
            }
        }

        /// <summary>
        /// Gets the name of the parameter
        /// </summary>
        public string ParamName
        {
            get
            {
                return (_paramname);
            }
        }

        /// <summary>
        /// Gets the default value
        /// </summary>
        public string DefaultValue
        {
            get
            {
                return (_sdefaultvalue);
            }
        }

        /// <summary>
        /// Gets the template type
        /// </summary>
        public EkEnumeration.RuleTemplateType TemplateType
        {
            get
            {
                return (_etemplatetype);
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Validates the value
        /// </summary>
        /// <param name="svalue">Value</param>
        /// <returns>True (or) False</returns>
        public bool Validate(string svalue)
        {
            return (__TemplateParam_Validate(svalue));
        }

        #endregion

        #region Helpers

        #region Validation

        /// <summary>
        /// Validates the param value according to type
        /// </summary>
        /// <param name="svalue">Value</param>
        /// <returns>True (or) False</returns>
        private bool __TemplateParam_Validate(string svalue)
        {
            // Starts false so that any data type without a case below fails validation.
            bool bValidated = false;

            switch (_eparamdatatype)
            {
                case EkEnumeration.CustomAttributeValueTypes.Boolean:
                    // Accepts "true" or "false" in any case, with surrounding spaces: " TRUE "
                    // passes, while "1" and "yes" fail. A null value throws.
                    if (svalue.ToLower().Trim() == "true" || svalue.ToLower().Trim() == "false")
                    {
                        bValidated = true;
                    }
                    break;

                case EkEnumeration.CustomAttributeValueTypes.Date:
                    // Uses DateTime.Parse under the current culture, so whether a value like
                    // "03/04/2020" passes and what date it means depend on the server's culture
                    // settings.
                    bValidated = __TemplateParam_IsDate(svalue);
                    break;

                case EkEnumeration.CustomAttributeValueTypes.Numeric:
                    bValidated = __TemplateParam_IsNumeric(svalue);
                    break;

                case EkEnumeration.CustomAttributeValueTypes.String:
                    // Any text passes, including empty or null.
                    bValidated = true;
                    break;
            }

            return bValidated;
        }

        /// <summary>
        /// Checks whether the parameter value is a valid number or not.
        /// </summary>
        /// <param name="svalue">Parameter value</param>
        /// <returns>True if the value is valid number else false.</returns>
        private bool __TemplateParam_IsNumeric(string svalue)
        {
            // A null value throws ArgumentNullException from Regex.Match instead of returning
            // false.
            Match matchResult = _isNumber.Match(svalue);
            return matchResult.Success;
        }

        /// <summary>
        /// Checks whether the parameter date is valid or not.
        /// </summary>
        /// <param name="sdate">Parameter date</param>
        /// <returns>True if the date is valid else false.</returns>
        private bool __TemplateParam_IsDate(string sdate)
        {
            bool isValidDate = true;

            try
            {
                // Any parse failure, including a null argument, counts as invalid; the parsed
                // value itself is not used.
                DateTime.Parse(sdate);
            }
            catch
            {
                isValidDate = false;
            }

            return isValidDate;
        }

        #endregion

        #endregion
    }
}
