using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    [ToolboxBitmap( typeof ( DecimalField ), "Resources.Jallavik.bmp" )]
    [ToolboxData( "<{0}:DecimalField runat=server></{0}:DecimalField>" )]
    public class DecimalField : Widgets.CultureSensitiveValidatingInputBase<DecimalField, CoreValidationRules, System.Decimal>
    {
        private Int32 decimalPlaces = 2;
        private Int32 pageCount = 10;
        private Decimal step = 0.1m;
        private Boolean incremental = true;

        /// <summary>
        /// Step defaults to 0.1 and DecimalPlaces to 2.
        /// </summary>
        public DecimalField()
        {
            DefaultValidationRule = new Core.Validation.DecimalRule();
        }

        /// <summary>
        /// The lowest acceptable numeric value in this control
        /// </summary>
        public Decimal? MinValue { get; set; }

        /// <summary>
        /// The greatest acceptable numeric value in this control
        /// </summary>
        public Decimal? MaxValue { get; set; }

        /// <summary>
        /// Sets the number of decimal points that an input submitted to this field is allowed to have.
        /// </summary>
        public Int32 DecimalPlaces
        {
            get 
            { 
                return this.decimalPlaces; 
            }
            set 
            { 
                this.decimalPlaces = value; 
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
        public Decimal Step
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

        public override Decimal Value
        {
            get
            {
                var value = 0.0m;
                IFormatProvider provider = CultureInfo.CurrentCulture;
                // A value parsed from Text is returned as is, without clamping to MinValue or
                // MaxValue.
                if (!String.IsNullOrEmpty( Text ) && Decimal.TryParse( Text, NumberStyles.Number, provider, out value )) {
                    return value;
                }

                // Empty or unparseable text becomes 0 clamped to the bounds, and Text is
                // rewritten, so reading Value can change Text.
                var newValue = ConstrainValue( 0.0m );
                Text = newValue.ToString();

                return newValue;
            }
            set
            {
                Decimal newValue = ConstrainValue( value );

                // Only assigns Text when it differs; the string uses the current culture's default
                // decimal format.
                if (Text != newValue.ToString()) {
                    Text = newValue.ToString();
                }
            }
        }

		protected Decimal ConstrainValue( Decimal unconstrainedValue )
		{
		    var constrainedValue = unconstrainedValue;

			// The ordering check runs only when both bounds are set.
			if( MinValue != null && MaxValue != null )
			{
			    if( MinValue > MaxValue )
				{
					throw new InvalidOperationException("MinValue cannot be greater than MaxValue!");
				}
			}

		    // A comparison with a null bound is false in C#, so an unset bound never clamps; e.g.
		    // MinValue 1 and no MaxValue turns -5 into 1.
		    if (constrainedValue < MinValue)
		    {
		        constrainedValue = MinValue.Value;
		    }
		    else if (constrainedValue > MaxValue)
		    {
		        constrainedValue = MaxValue.Value;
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
                return "DecimalField.ascx";
            }
        }
    }
}
