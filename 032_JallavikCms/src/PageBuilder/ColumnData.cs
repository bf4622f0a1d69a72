/*
 * Exposes a page-builder column as a designer- and markup-friendly type over ColumnDataSerialize.
 * Each property is re-declared with new only to attach persistence and designer attributes, and
 * reads and writes go straight to the base storage, so both views of one object always agree. The
 * static helpers convert between the two types. Going to the base type returns the same object.
 * Going from it builds a fresh ColumnData copy, so edits to the result do not reach the source.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Web.UI;
using System.Xml.Serialization;

namespace Jallavik.Cms.PageBuilder
{
    [Serializable]
    [XmlType(Namespace = "PB")]
    [TypeConverter(typeof(ExpandableObjectConverter))]
    [ParseChildren(true)]
    [XmlRoot(Namespace = "PB")]
    public class ColumnData : ColumnDataSerialize
    {
        /// <summary>
        /// Persisted as an attribute in markup; NotifyParentProperty makes a designer edit here
        /// mark the owning property as changed.
        /// </summary>
        [PersistenceMode(PersistenceMode.Attribute)]
        [NotifyParentProperty(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public new Guid Guid
        {
            get { return base.Guid; }
            set { base.Guid = value; }
        }

        [PersistenceMode(PersistenceMode.Attribute)]
        [NotifyParentProperty(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public new bool Display
        {
            get { return base.Display; }
            set { base.Display = value; }
        }

        [PersistenceMode(PersistenceMode.Attribute)]
        [NotifyParentProperty(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public new long columnID
        {
            get { return base.columnID; }
            set { base.columnID = value; }
        }

        [PersistenceMode(PersistenceMode.Attribute)]
        [NotifyParentProperty(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public new int width
        {
            get { return base.width; }
            set { base.width = value; }
        }

        [PersistenceMode(PersistenceMode.Attribute)]
        [NotifyParentProperty(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public new string CssFramework
        {
            get { return base.CssFramework; }
            set { base.CssFramework = value; }
        }

        [PersistenceMode(PersistenceMode.Attribute)]
        [NotifyParentProperty(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public new string CssClass
        {
            get { return base.CssClass; }
            set { base.CssClass = value; }
        }

        [PersistenceMode(PersistenceMode.Attribute)]
        [NotifyParentProperty(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public new Units unit
        {
            get { return base.unit; }
            set { base.unit = value; }
        }

        public ColumnData(long ColumnID, int Width, Units Unit)
            : this(ColumnID, Width, Unit, string.Empty)
        {
        }

        /// <summary>
        /// Sets only id, width, unit and class; Guid, Display and CssFramework keep whatever the
        /// base type starts them with.
        /// </summary>
        public ColumnData(long ColumnID, int Width, Units Unit, string cssClass)
        {
            columnID = ColumnID;
            width = Width;
            unit = Unit;
            this.CssClass = cssClass;
        }

        /// <summary>
        /// XML serialization and markup parsing need a parameterless constructor; this one gives id
        /// 0, width 0 in pixels and an empty class.
        /// </summary>
        public ColumnData() : this(0, 0, Units.pixels, string.Empty)
        {
        }

        /// <summary>
        /// No copy is made: the same instance comes back typed as its base, and a null argument
        /// returns null.
        /// </summary>
        public static ColumnDataSerialize ConvertToColumnDataSerialize(ColumnData c)
        {
            return c;
        }

        /// <summary>
        /// Copies all seven properties into a new object; a null argument throws when its first
        /// property is read.
        /// </summary>
        public static ColumnData ConvertFromColumnDataSerialize(ColumnDataSerialize c)
        {
            return new ColumnData()
            {
                columnID = c.columnID,
                Display = c.Display,
                Guid = c.Guid,
                unit = c.unit,
                width = c.width,
                CssClass = c.CssClass,
                CssFramework = c.CssFramework
            };
        }

        /// <summary>
        /// Keeps element order, and the result holds the same instances as the input; a null list
        /// throws.
        /// </summary>
        public static List<ColumnDataSerialize> ConvertToColumnDataSerializeList(List<ColumnData> c)
        {
            return c.ConvertAll<ColumnDataSerialize>(ConvertToColumnDataSerialize);
        }

        /// <summary>
        /// Each element becomes an independent copy, so a null element throws during the
        /// conversion.
        /// </summary>
        public static List<ColumnData> ConvertFromColumnDataSerializeList(List<ColumnDataSerialize> c)
        {
            return c.ConvertAll<ColumnData>(ConvertFromColumnDataSerialize);
        }
    }
}
