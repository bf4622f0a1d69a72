using System;

using System.Globalization;
using System.Threading;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Used to perform validation on a specific control to ensure entered text is a valid System.DateTime object.
    /// </summary>
    public class DateValidator : InputValidator
    {
        /// <summary>
        /// Optional hook that supplies the parsing culture; when it is unset or returns null, the
        /// current thread culture is used.
        /// </summary>
        public DateRule.GetGetCultureInfo GetCultureInfoHandler;

        #region Constructors

        /// <summary>
        /// Creates a new instance of the DateValidator class.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        public DateValidator(System.Web.UI.Control controlToValidate) : base(controlToValidate, "Value must be a Valid Date!")
        {
        }//eom

        /// <summary>
        /// Creates a new instance of the DateValidator class.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        /// <param name="errorMessage">The error message displayed upon validation failure.</param>
        public DateValidator(System.Web.UI.Control controlToValidate, string errorMessage) : base(controlToValidate, errorMessage)
        {
        }//eom
        
        #endregion
        
        #region Public Methods

        /// <summary>
        /// Implements the abstract Validate method.
        /// </summary>
        public override void Validate()
        {
            // Hidden or disabled controls are skipped, and IsValid keeps whatever value it had
            // before.
            if (!Enabled)
			{
				return;
			}
            
			string value = GetControlValue();

            DateTime date;
            CultureInfo currentCultureInfo = Thread.CurrentThread.CurrentCulture;
            if (GetCultureInfoHandler != null)
            {
                // A null from the handler falls back to the thread culture rather than parsing
                // with no culture.
                currentCultureInfo = GetCultureInfoHandler() ?? currentCultureInfo;
            }

            // Empty input counts as valid so an optional field can be left blank; presence is left
            // to RequiredValidator. With DateTimeStyles.None, leading or trailing whitespace in
            // the text makes parsing fail.
            IsValid = string.IsNullOrEmpty(value) ? true : DateTime.TryParse(value, currentCultureInfo, DateTimeStyles.None, out date);
		}//eom

        #endregion
    }//eoc
}//ens
