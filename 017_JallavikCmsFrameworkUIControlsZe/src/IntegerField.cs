/*
 * An integer input whose Value converts between the entered Text and an Int32 clamped to
 * MinValue..MaxValue through ConstrainValue. Reading Value parses Text in the current culture and
 * falls back to rounding a decimal entry. When Text is empty or unparseable, the getter writes the
 * clamped zero back into Text. Setting Value clamps first and rewrites Text only when the
 * formatted string differs. The constructor installs an IntegerRule as the default validation
 * rule.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    [ToolboxBitmap( typeof ( IntegerField ), "Resources.Jallavik.bmp" )]
    [ToolboxData( "<{0}:IntegerField runat=server></{0}:IntegerField>" )]
    public class IntegerField : Widgets.CultureSensitiveValidatingInputBase<IntegerField, CoreValidationRules, Int32>
    {
        /// <summary>
        /// These defaults span the whole Int32 range, so ConstrainValue leaves any value unchanged
        /// until a bound is narrowed.
        /// </summary>
        private Int32 minValue = Int32.MinValue;
        private Int32 maxValue = Int32.MaxValue;
        private Int32 pageCount = 10;
        private Int32 step = 1;
        private Boolean incremental = true;

        public IntegerField()
        {
            DefaultValidationRule = new Core.Validation.IntegerRule();
        }

        /// <summary>
        /// The lowest acceptable number in this control
        /// </summary>
        public Int32 MinValue
        {
            get 
            { 
                return this.minValue; 
            }
            set 
            { 
                this.minValue = value; 
            }
        }

        /// <summary>
        /// The greatest acceptable number in this control
        /// </summary>
        public Int32 MaxValue
        {
            get 
            { 
                return this.maxValue; 
            }
            set 
            { 
                this.maxValue = value; 
            }
        }

        /// <summary>
        /// Used for drop downs that simply need a max and min number populated.
        /// This will populate all numbers between the MinValue and MaxValue
        /// </summary>
        public Int32 PageCount
        {
            get 
            { 
                return this.pageCount; 
            }
            set 
            { 
                this.pageCount = value; 
            }
        }

        /// <summary>
        /// User for buttons that increment or decrement the value of this control.
        /// </summary>
        public Int32 Step
        {
            get 
            { 
                return this.step; 
            }
            set 
            { 
                this.step = value; 
            }
        }

        /// <summary>
        /// Controls whether or not the value in this field should be incremented or decremented while the buttons are depressed
        /// </summary>
        public Boolean Incremental
        {
            get 
            { 
                return this.incremental; 
            }
            set 
            { 
                this.incremental = value; 
            }
        }

        public override Int32 Value
        {
            get
            {
                Int32 value = 0;
                var d = new Decimal();
                IFormatProvider provider = CultureInfo.CurrentCulture;
                if (!String.IsNullOrEmpty( Text ))
                {
                    // Accepts a plain integer with group separators, for example "1,234" in an
                    // en-US culture gives 1234.
                    if (Int32.TryParse( Text, NumberStyles.Integer | NumberStyles.AllowThousands, provider, out value ))
                    {
                        return ConstrainValue( value );
                    }
                    
                    // Handles entries such as "12.6" that Int32 parsing rejects: Math.Round turns
                    // the decimal into 13, using banker's rounding so 2.5 becomes 2, and it is
                    // then reparsed as an integer.
                    if (Decimal.TryParse( Text, NumberStyles.Number, provider, out d ))
                    {
                        d = Math.Round( d );
                        // If the rounded decimal is outside the Int32 range, this TryParse fails
                        // and sets value to 0, so the getter returns ConstrainValue(0).
                        Int32.TryParse( d.ToString(CultureInfo.CurrentCulture), NumberStyles.Integer | NumberStyles.AllowThousands, provider, out value );
                        return ConstrainValue( value );
                    }
                }

                // Reached when Text is empty or parses as neither form; the clamped zero is
                // written back so the field shows what Value returned, for example an empty field
                // with MinValue 5 becomes "5".
                Int32 newValue = ConstrainValue( 0 );
                Text = newValue.ToString();

                return newValue;
            }
            set
            {
                Int32 newValue = ConstrainValue(value);

                // Comparing with the formatted value means Text is reassigned only when the
                // displayed text would actually change.
                if (Text != newValue.ToString()) {
                    Text = newValue.ToString();
                }
            }
        }

        /// <summary>
        /// Clamps into MinValue..MaxValue, for example 120 with bounds 1..100 gives 100 and -3
        /// gives 1. Inverted bounds throw InvalidOperationException, which makes both the Value
        /// getter and setter throw.
        /// </summary>
        protected Int32 ConstrainValue( Int32 unconstrainedValue )
        {
            if (MinValue > MaxValue)
            {
                throw new InvalidOperationException( "MinValue cannot be greater than MaxValue!" );
            }

            var constrainedValue = unconstrainedValue;

            if (constrainedValue < MinValue)
            {
                constrainedValue = MinValue;
            }

            if (constrainedValue > MaxValue)
            {
                constrainedValue = MaxValue;
            }

            return constrainedValue;
        }

        /// <summary>  
        /// Default template for the control.
        /// </summary>
        [Browsable( false )]
        [EditorBrowsable( EditorBrowsableState.Never )]
        protected override String DefaultTemplate
        {
            get
            {
                return "IntegerField.ascx";
            }
        }
    }
}
