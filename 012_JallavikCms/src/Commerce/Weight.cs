using System;
using System.Xml.Serialization;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Class that holds package weight allowance values
    /// </summary>
    [Serializable()]
    public class Weight: IComparable<Weight>
    {
        #region Members

        /// <summary>
        /// The amount starts at zero.
        /// </summary>
        private float _weightAmount;
        private WeightUnit _units;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the Weight class
        /// </summary>
        public Weight() { }

        /// <summary>
        /// Initializes a new instance of the Weight class
        /// </summary>
        /// <param name="units">The unit descriptor - pound or kilogram</param>
        /// <param name="totalWeight">The total weight</param>
        public Weight(WeightUnit units, float totalWeight)
        {
            // The amount is not checked and may be negative.
            this._units = units;
            this._weightAmount = totalWeight;
        }

        #endregion

        /// <summary>
        /// Gets or sets the weight amount
        /// </summary>
        public float Amount { get { return this._weightAmount; } set { this._weightAmount = value; } }

        /// <summary>
        /// Gets or sets the unit being used in the weight amount. 
        /// Pound if international shipping is not needed, KG if international shipping is needed.
        /// </summary>
        public WeightUnit Units { get { return this._units; } set { this._units = value; } }


        /// <summary>
        /// Converts the Weight's unit of measure to the new unit specified
        /// </summary>
        /// <param name="toUnit">WeightUnit to convert the item's unit of measure to</param>
        /// <returns>Weight</returns>
        public Weight ConvertUnits(WeightUnit toUnit)
        {
            // Works on a copy, so the original weight never changes.
            Weight _newInstance = this.Clone();
            if (toUnit == _newInstance.Units)
                return _newInstance;
            // Any pair of units not handled below keeps a multiplier of 1.
            float _multiplier = 1;
            _newInstance.Units = toUnit;

            // The switch uses the source unit.
            switch(this._units)
            {
                case WeightUnit.Pounds:
                    if(toUnit == WeightUnit.Kilograms)
                        _multiplier = .45F;
                    break;
                case WeightUnit.Kilograms:
                    if(toUnit == WeightUnit.Pounds)
                        _multiplier = 2.2F;
                    break;
            }
            // For example, 10 pounds becomes 4.5 kilograms and 10 kilograms becomes 22 pounds. The
            // result is rounded to two decimal places.
            _newInstance.Amount = (float)Math.Round(_newInstance.Amount * _multiplier, 2);
				
            return _newInstance;
        }

        /// <summary>
        /// Clones an instance of Weight and returns a copy.
        /// </summary>
        /// <returns></returns>
        public Weight Clone()
        {
            return new Weight(this._units, this._weightAmount);
        }

        /// <summary>
        /// Compare two Weights for Sort
        /// </summary>
        /// <param name="other">Weight</param>
        /// <returns>int</returns>
        public int CompareTo(Weight other)
        {
            // Compares after converting both weights into kilograms, so rounding applies to both
            // sides alike. A null argument throws.
            return this.ConvertUnits(WeightUnit.Kilograms).Amount.CompareTo(other.ConvertUnits(WeightUnit.Kilograms).Amount);
        }
    }
}
