using System;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Object definition for a box/package/container length.  This holds all of the dimensions of a package.  The dimensions
    /// do not have to be mathematically equivelent to a cube, rectangle, triangle, or any other set geometrical structure.
    /// </summary>
    [Serializable()]
    public class Dimensions: IComparable<Dimensions>
    {
        #region Members

        /// <summary>
        /// All sizes start at zero, so the default volume is 0.
        /// </summary>
        private float _length, _width, _height;
        /// <summary>
        /// The default unit is the enum's first value.
        /// </summary>
        private LinearUnit _units;

        #endregion

        /// <summary>
        /// Creates an empty box; the sizes and unit are set through the properties.
        /// </summary>
        public Dimensions() { }

        /// <summary>
        /// Initializes a new instance of the Dimensions class.
        /// </summary>
        /// <param name="units">The linear unit of measure</param>
        /// <param name="length">The length</param>
        /// <param name="width">The width</param>
        /// <param name="height">The height</param>
        public Dimensions(LinearUnit units, float length, float width, float height)
        {
            // Negative or zero sizes are accepted as given.
            this._units = units;
            this._length = length;
            this._width = width;
            this._height = height;
        }

        /// <summary>
        /// Gets or sets package/box length.
        /// </summary>
        public float Length { get { return this._length; } set { this._length = value; } }

        /// <summary>
        /// Gets or sets package/box width.
        /// </summary>
        public float Width { get { return this._width; } set { this._width = value; } }

        /// <summary>
        /// Gets or sets package/box height.
        /// </summary>
        public float Height { get { return this._height; } set { this._height = value; } }

        /// <summary>
        /// Gets or sets the LinearUnit of measure we are using.  Conversions occur when comparing packages.
        /// <seealso cref="LinearUnit"/>
        /// </summary>
        public LinearUnit Units { get { return this._units; } set { this._units = value; } }

        /// <summary>
        /// Returns the calculated volume.
        /// </summary>
        public float CubicUnits { get { return (this._height * this._width * this._length); } }

        /// <summary>
        /// Converts the linear units of this instance and returns a copy with the converted units.
        /// </summary>
        /// <param name="toUnit">LinearUnit toUnit</param>
        /// <returns>Dimensions</returns>
        public Dimensions ConvertUnits(LinearUnit toUnit)
        {
            // Always works on a copy, so the original dimensions never change.
            Dimensions _shipping = this.Clone();
            if (toUnit == _shipping.Units)
            {//no conversion necessary
                return _shipping;
            }
            // Any pair of units not handled below keeps a multiplier of 1, so the numbers stay the
            // same while the unit label changes.
            float _multiplier = 1;

            _shipping.Units = toUnit;
            // The switch uses the source unit, not the target unit.
            switch (this._units)
            {
                case LinearUnit.Inches:
                    if (toUnit == LinearUnit.Centimeters)
                    {
                         // For example, 10 inches becomes 25.4 and then rounds up to 26
                         // centimeters.
                         _multiplier = 2.54F;
                    }
                    break;
                case LinearUnit.Centimeters:
                    if (toUnit == LinearUnit.Inches)
                    {
                        // For example, 10 centimeters becomes 3.937 and then rounds up to 4
                        // inches.
                        _multiplier = .3937F;
                    }
                    break;
            }
            // Each side is rounded up, so converting back and forth can make a box grow.
            _shipping.ConvertDimensions(_multiplier);

            return _shipping;
        }

        /// <summary>
        /// Clones the instance and returns a new shipping dimension object with the same length, width, height, and
        ///	unit values in the original instance
        /// </summary>
        /// <returns></returns>
        public Dimensions Clone()
        {
            return new Dimensions(this._units, this._length, this._width, this._height);
        }

        /// <summary>
        /// Converts all dimensions(height, length, width) to a new unit conversion type
        /// </summary>
        /// <param name="multiplier">Multiplyer used to convert the units to the new type.  There are two primary linear measurement types:
        /// Inches and Centimeters.  If your using inches you can convert to centimeters by providing the multiplier 2.54F and vice versa.
        /// The converted values are rounded up to the next whole number.
        /// </param>
        private void ConvertDimensions(float multiplier)
        {
            // Because of Math.Ceiling, 0.1 becomes 1 and 0 stays 0.
            this._height = (float)Math.Ceiling(this._height * multiplier);
            this._length = (float)Math.Ceiling(this._length * multiplier);
            this._width = (float)Math.Ceiling(this._width * multiplier);
        }

        /// <summary>
        /// Compare two Dimensions for Sort
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public int CompareTo(Dimensions other)
        {
            // Compares volumes after converting both boxes into centimeters, so rounding
            // applies to both sides alike. A null argument throws.
            return this.ConvertUnits(LinearUnit.Centimeters).CubicUnits.CompareTo(other.ConvertUnits(LinearUnit.Centimeters).CubicUnits);
        }
    }
}
