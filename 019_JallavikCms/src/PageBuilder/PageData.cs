/*
 * Defines the page builder's layout model and its XML form. A page holds drop zones, each split
 * into columns, plus widgets that point back to a zone and a column through DropID and ColumnID.
 * The Zones and Widgets getters replace any column entry whose runtime type is not exactly
 * ColumnDataSerialize with a plain copy before returning the list. ToXML and Restore rename column
 * elements between the stored name ColumnData and the in-memory name ColumnDataSerialize.
 * RendertoString turns stored XML into a nested HTML outline, and SerializableDictionary gives
 * settings a custom key/value XML layout.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Xml;
using System.Xml.XPath;
using System.Xml.Xsl;
using System.Xml.Serialization;
using Jallavik.Cms.Widget;
using Jallavik.Cms.Widget.Serialization;

namespace Jallavik.Cms.PageBuilder
{
    #region PageData
    [Serializable]
    [XmlRoot(Namespace = "PB"), XmlType(Namespace = "PB")]
    public class PageData {
        public PageData() {
        }
        #region Members
        public bool IsMasterLayout;
        public long masterID;
        public long pageID;
        public int languageID;
        public String title;

        /// <summary>
        /// The backing lists are private, so outside code reaches them only through the Widgets and
        /// Zones properties, which normalize columns on every read.
        /// </summary>
        [XmlIgnore]
        private List<WidgetData> _Widgets;

        [XmlIgnore]
        private List<DropZoneData> _Zones;

        /// <summary>
        /// Marked XmlIgnore, so ToXML and Clone leave it out and a restored or cloned page starts
        /// with a new empty list.
        /// </summary>
        [XmlIgnore]
        public List<string> MasterZonesIDList = new List<string> ();
        #endregion
        #region Properties

        /// <summary>
        /// Has no initializer, so a freshly constructed page has null Settings; only Restore's
        /// fallback creates an empty dictionary.
        /// </summary>
        public SerializableDictionary<string, string> Settings;

        public List<DropZoneData> Zones {
            get {
                // Replaces, in place, any column whose runtime type is a subclass of
                // ColumnDataSerialize with a plain ColumnDataSerialize that copies columnID,
                // Display, Guid, unit, width and CssClass. Entries already exactly of that type
                // are kept, and a null list or null Columns is skipped. Because the list itself is
                // modified, a reference taken earlier to a replaced column no longer matches the
                // list entry.
                if (_Zones != null) {
                    foreach (DropZoneData dz in _Zones) {
                        if (dz.Columns != null) {
                            for (int j = 0; j < dz.Columns.Count; j++) {
                                if (dz.Columns[j].GetType() != typeof(ColumnDataSerialize)) {
                                    dz.Columns[j] = new ColumnDataSerialize() {
                                        columnID = dz.Columns[j].columnID,
                                        Display = dz.Columns[j].Display,
                                        Guid = dz.Columns[j].Guid,
                                        unit = dz.Columns[j].unit,
                                        width = dz.Columns[j].width,
                                        CssClass = dz.Columns[j].CssClass
                                    };
                                }
                            }
                        }
                    }
                }
                return _Zones;
            }
            set {
                _Zones = value;
            }
        }

        public List<WidgetData> Widgets {
            get {
                // Applies the same normalization as Zones to each widget's ChildColumns; widgets
                // with null ChildColumns are skipped.
                if (_Widgets != null)
                {
                    foreach (WidgetData w in _Widgets)
                    {
                        if (w.ChildColumns != null)
                        {
                            for (int j = 0; j < w.ChildColumns.Count; j++)
                            {
                                if (w.ChildColumns[j].GetType() != typeof(ColumnDataSerialize))
                                {
                                    w.ChildColumns[j] = new ColumnDataSerialize()
                                    {
                                        columnID = w.ChildColumns[j].columnID,
                                        Display = w.ChildColumns[j].Display,
                                        Guid = w.ChildColumns[j].Guid,
                                        unit = w.ChildColumns[j].unit,
                                        width = w.ChildColumns[j].width,
                                        CssClass = w.ChildColumns[j].CssClass
                                    };
                                }
                            }
                        }
                    }
                }
                return _Widgets;
            }
            set {
                _Widgets = value; 
            }
        }
        #endregion
        #region Methods

        public string ToXML() {
            // The rename turns "<ColumnDataSerialize>" and "</ColumnDataSerialize>" into
            // "<ColumnData>" and "</ColumnData>" in the stored XML. Restore reverses it, so stored
            // pages never carry the in-memory type name.
            StringBuilder sb = new StringBuilder(PBXmlSerializer.SerializeObject<PageData>(this));
            sb.Replace("ColumnDataSerialize>", "ColumnData>");
            return sb.ToString();
        }

        /// <summary>
        /// Restores from xml or returns new object if the xml passed is not serialized properly.
        /// Returning new object is needed by PageBuilderAPI which shows a drag-drop UI for a new Page created
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public static PageData Restore(string input) {
            try {
                StringBuilder sb = new StringBuilder(input);
                // Reverses ToXML's rename before deserializing, mapping "<ColumnData>" back to
                // "<ColumnDataSerialize>" so the elements bind to the concrete column type.
                sb.Replace("ColumnData>", "ColumnDataSerialize>");
                return PBXmlSerializer.DeserializeObject<PageData>(sb.ToString());
            }
            catch {
                // Any exception, whether from malformed XML or from deserialization, yields an
                // empty page with non-null Zones, Widgets and Settings. Its ids are 0, its title
                // is null and IsMasterLayout is false.
                return new PageData() {
                    Zones = new List<DropZoneData>(),
                    Widgets = new List<WidgetData>(),
                    Settings = new SerializableDictionary<string, string>()
                };
            }
        }

        public static string RendertoString(string XMLInput) {
            StringBuilder sb = new StringBuilder();
            // Goes through Restore, so bad XML renders as an empty outline. The output nests a
            // zone, then its columns, then each column's widgets with their settings.
            PageData pd = Restore(XMLInput);

            // Inline XSLT for widget settings. When the root is ArrayOfDataStore with dataStore
            // children, each entry shows its Property text followed by its Value subtree.
            // Otherwise every element becomes a list item reading "name: text", with child
            // elements nested recursively.
            XmlTextReader xslDoc = new XmlTextReader(new StringReader(@"
<xsl:stylesheet version='1.0' xmlns:xsl='http://www.w3.org/1999/XSL/Transform'>
<xsl:template match='/'>
 <xsl:choose>
  <xsl:when test='ArrayOfDataStore/dataStore'>
   <xsl:call-template name='datastore' />
  </xsl:when>
  <xsl:otherwise>
   <xsl:call-template name='one'/>
  </xsl:otherwise>
 </xsl:choose>
</xsl:template>
<xsl:template name='datastore'>
  <xsl:element name='ul'>
   <xsl:for-each select='ArrayOfDataStore/dataStore'>
    <xsl:element name='li'>
     <xsl:value-of select='Property'/>
     <xsl:call-template name='one' >
	  <xsl:with-param name='select' select='Value' />
	 </xsl:call-template>
     </xsl:element>
   </xsl:for-each>
  </xsl:element> 
</xsl:template>
<xsl:template name='one'>
 <xsl:param name='select' select='*' />
 <xsl:element name='ul'>
  <xsl:for-each select='$select'>
   <xsl:element name='li'>
    <xsl:value-of select='local-name(.)'/>:&#160;<xsl:value-of select='text()'/>
    <xsl:if test='*'>
     <xsl:call-template name='one' />
    </xsl:if>
   </xsl:element>
  </xsl:for-each>
 </xsl:element>
</xsl:template>
</xsl:stylesheet>"));
            XslTransform transform = new XslTransform();
            transform.Load(xslDoc);
            XmlDocument xdoc = new XmlDocument();
            // With no resolver set, LoadXml on widget settings does not fetch external DTDs or
            // entities.
            xdoc.XmlResolver = null;
            // Collects the transform output for the current widget; it is read once per widget and
            // then replaced.
            StringWriter sw = new StringWriter();

            sb.Append("Page Data:<br />");
            sb.Append("<ul>");
            foreach (DropZoneData dz in pd.Zones) {
                sb.Append("<li>");
                sb.Append("<span>" + System.Net.WebUtility.HtmlEncode(dz.DropZoneID) + "</span>");
                sb.Append("<ul>");
                // A zone with null Columns renders an empty column list instead of failing.
                foreach (ColumnDataSerialize cd in dz.Columns ?? new List<ColumnDataSerialize>()) {
                    sb.Append("<li>");
                    sb.Append("<span>Column: " + cd.columnID.ToString() + "</span>");
                    sb.Append("<span>[Width=");
                    // A width of 0 reads as "Automatic". Otherwise the width and the unit name are
                    // joined, so 50 with Units.percent gives "50percent".
                    if (cd.width == 0) {
                        sb.Append("Automatic");
                    }
                    else {
                        sb.Append(cd.width.ToString() + cd.unit.ToString());
                    }
                    if (!String.IsNullOrWhiteSpace(cd.CssClass)) {
                        sb.Append(", CssClass=" + System.Net.WebUtility.HtmlEncode(cd.CssClass));
                    }
                    sb.Append("]</span>");
                    sb.Append("<ul>");
                    // A widget belongs to this column only when both its ColumnID and its DropID
                    // match. Widgets are ordered by ascending Order, and List.Sort gives no fixed
                    // order for equal values.
                    List<WidgetData> widgets = pd.Widgets.FindAll(w => w.ColumnID == cd.columnID && w.DropID == dz.DropZoneID);
                    widgets.Sort((l, r) => l.Order.CompareTo(r.Order));
                    foreach (WidgetData wd in widgets) {
                        sb.Append("<li>");
                        // Every ".ascx" substring is removed from the control path before
                        // encoding, so "Widgets/News.ascx" shows as "Widgets/News".
                        sb.Append("<span>"+System.Net.WebUtility.HtmlEncode(wd.ControlURL.Replace(".ascx", "")) +"</span><ul><li>Settings:");
                        try {
                            // Empty settings add nothing. Any other settings text is parsed as XML
                            // and transformed into sw.
                            if (wd.Settings != "") {
                                xdoc.LoadXml(wd.Settings);
                                transform.Transform(xdoc, null, sw, null);
                            }
                        }
                        catch {
                            // If parsing or transforming throws, the raw settings are shown
                            // HTML-encoded as a single list item.
                            sw.GetStringBuilder().Append("<ul><li>" + System.Net.WebUtility.HtmlEncode(wd.Settings) + "</li></ul>");
                        }
                        string html1 = sw.GetStringBuilder().ToString();
                        sb.Append(html1);
                        // A fresh writer per widget keeps one widget's settings output out of the
                        // next widget's entry.
                        sw = new StringWriter();
                        sb.Append("</li></ul></li>");
                    }
                    sb.Append("</ul>");
                    sb.Append("</li>");
                }
                sb.Append("</ul>");
                sb.Append("</li>");
            }
            sb.Append("</ul>");
            return sb.ToString();
        }

        public PageData Clone() {
            // Copies by serializing and then deserializing, so only what the XML carries survives;
            // members marked XmlIgnore come back at their defaults.
            return PBXmlSerializer.DeserializeObject<PageData>(PBXmlSerializer.SerializeObject<PageData>(this));
        }
        #endregion
    }
    #endregion
    #region WidgetData
    /// <summary>
    /// Page builder widget that extends the base widget with its zone id, a column guid, child
    /// columns, key/value pairs and object associations.
    /// </summary>
    [Serializable]
    [XmlRoot(Namespace = "PB"), XmlType(Namespace = "PB")]
    public class WidgetData: Jallavik.Cms.Widget.WidgetData{
        public WidgetData() {
        }
        #region Members
        public string DropID;
        /// <summary>
        /// Overrides the base Settings with a local backing field that starts as an empty string
        /// and is excluded from XML. RendertoString skips widgets whose settings are empty.
        /// </summary>
        [XmlIgnore]
        public override string Settings
        {
          set { _settings = value; }
          get { return _settings; }
        }
        private string _settings = "";

        public Guid ColumnGuid = Guid.Empty;
        /// <summary>
        /// These collections start non-null, so a new widget can be filled without null checks.
        /// PageData.Widgets normalizes the ChildColumns entries on read.
        /// </summary>
        public List<ColumnDataSerialize> ChildColumns = new List<ColumnDataSerialize>();
        public SerializableDictionary<string, string> KeyValues = new SerializableDictionary<string,string>();
        public List<ObjectData> Associations = new List<ObjectData>();
        

        #endregion
        #region Properties
        #endregion
        #region Methods
        #endregion

    }
    #endregion    
    #region DropZoneData
    [Serializable]
    [XmlRoot(Namespace = "PB"), XmlType(Namespace = "PB")]
    public class DropZoneData {
        public DropZoneData() {
        }
        #region Members
        /// <summary>
        /// DropZoneID is the value that widgets carry in DropID. Columns has no initializer and may
        /// be null, which both the Zones getter and RendertoString tolerate.
        /// </summary>
        public String DropZoneID;
        public Boolean isMasterZone;
        public List<ColumnDataSerialize> Columns;
        public DisplayDropZoneSettingsData DisplayDropZoneSettings;

        #endregion
        #region Properties
        #endregion
        #region Methods
        #endregion
    }

    [Serializable]
    [XmlRoot(Namespace = "PB"), XmlType(Namespace = "PB")]
    public class DisplayDropZoneSettingsData
    {
        public DisplayDropZoneSettingsData() {
        }
        /// <summary>
        /// A list of device type ids; it stays null until assigned.
        /// </summary>
        public List<long> DeviceTypeId;
    }
    #endregion
    #region ColumnData classes
    [Serializable]
    [XmlRoot(Namespace = "PB"), XmlType(Namespace = "PB")]
    public class ColumnDataSerialize : IColumnData {
        /// <summary>
        /// Chains to the four-argument constructor with an empty CssClass. That constructor leaves
        /// CssFramework at its empty field initializer.
        /// </summary>
        public ColumnDataSerialize(long ColumnID, int Width, Units Unit)
            : this(ColumnID, Width, Unit, String.Empty)
        {
        }
        public ColumnDataSerialize(long ColumnID, int Width, Units Unit, string cssClass)
        {
            columnID = ColumnID;
            width = Width;
            unit = Unit;
            CssClass = cssClass;
        }
        public ColumnDataSerialize(long ColumnID, int Width, Units Unit, string cssClass, string cssFramework)
        {
            this.columnID = ColumnID;
            this.width = Width;
            this.unit = Unit;
            this.CssClass = cssClass;
            this.CssFramework = cssFramework;
        }
        /// <summary>
        /// Parameterless constructor needed for XML deserialization. It sets unit to pixels,
        /// overriding the percent default of _unit, so new ColumnDataSerialize() has width 0 and
        /// unit pixels.
        /// </summary>
        public ColumnDataSerialize() : this(0, 0, Units.pixels, string.Empty, string.Empty)
        {
        }
        private Units _unit = Units.percent;
        private Guid _guid = Guid.Empty;
        public Guid Guid
        {
            set { _guid = value; }
            get { return _guid; }
        }
        /// <summary>
        /// Display starts true and Guid starts empty for every constructor, since no constructor
        /// sets either.
        /// </summary>
        private bool _display = true;
        public bool Display {
            set { _display = value; }
            get { return _display; }
        }
        private long _columnID;
        public long columnID {
            set { _columnID = value; }
            get { return _columnID; }
        }
        private int _width;
        public int width {
            set { _width = value; }
            get { return _width; }
        }
        private string _CssClass = String.Empty;
        public string CssClass
        {
            set { _CssClass = value; }
            get { return _CssClass; }
        }
        private string _CssFramework = String.Empty;
        public string CssFramework {
            set { _CssFramework = value; }
            get { return _CssFramework; }
        }
        public Units unit {
            set { _unit = value; }
            get { return _unit; }
        }
        /// <summary>
        /// Static method to convert to base class in order to avoid loss of data in serialization
        /// </summary>
        /// <param name="c">dervied instance instance</param>
        /// <returns>instance of base type created in static member to convert to dervied instance</returns>
        public static IColumnData ConvertToIColumn(ColumnDataSerialize c) {
            // A reference conversion that returns the same instance typed as IColumnData; nothing
            // is copied.
            return (IColumnData)c;
        }
        /// <summary>
        /// Static method to convert to base list in order to avoid loss of data in serialization
        /// </summary>
        /// <param name="c">dervied list of instances</param>
        /// <returns>list of instances of base type created in anonymous member to convert from dervied instances</returns>
        public static List<IColumnData> ConvertToIColumnList(List<ColumnDataSerialize> c) {
            // Builds a new list that holds the same instances; passing a null list throws.
            return c.ConvertAll(new Converter<ColumnDataSerialize, IColumnData>(ConvertToIColumn));
        }
    }
    #endregion
    #region SerializableDictionary Wrapper
    /// <summary>
    /// Wraps the common dictionary so its XML is a sequence of item elements, each with key and
    /// value children written by serializers for TKey and TValue.
    /// </summary>
    [Serializable]
    [XmlRoot("dictionary")]
    public class SerializableDictionary<TKey, TValue>
       : Jallavik.Cms.Common.SerializableDictionary<TKey, TValue>, IXmlSerializable{

        public SerializableDictionary()
            : base() { }
        /// <summary>
        /// Lets runtime, non-XML deserialization of this Serializable type pass its data through to
        /// the base constructor.
        /// </summary>
        protected SerializableDictionary(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context) { }
        
        #region IXmlSerializable Members
        public System.Xml.Schema.XmlSchema GetSchema()
        {
            // Supplies no schema; returning null is the usual answer for IXmlSerializable.
            return null;
        }

        public override void ReadXml(System.Xml.XmlReader reader)
        {
            XmlSerializer keySerializer = PBXmlSerializer.GetXmlSerializer<TKey>();
            XmlSerializer valueSerializer = PBXmlSerializer.GetXmlSerializer<TValue>();

            // An empty wrapper such as <Settings/> has no end tag. After stepping past it, the
            // method must return before it reads items or an end element.
            bool wasEmpty = reader.IsEmptyElement;
            reader.Read();

            if (wasEmpty)
                return;

            // Each pass consumes one item holding a key and a value and adds the pair.
            // MoveToContent skips whitespace so the loop test sees either the next item or the
            // wrapper's end tag.
            while (reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                reader.ReadStartElement("item");
                reader.ReadStartElement("key");
                TKey key = (TKey)keySerializer.Deserialize(reader);
                reader.ReadEndElement();
                reader.ReadStartElement("value");
                TValue value = (TValue)valueSerializer.Deserialize(reader);
                reader.ReadEndElement();
                this.Add(key, value);
                reader.ReadEndElement();
                reader.MoveToContent();
            }
            // Consumes the wrapper's closing tag so the caller's reader continues after the
            // dictionary.
            reader.ReadEndElement();
        }

        public override void WriteXml(System.Xml.XmlWriter writer)
        {
            XmlSerializer keySerializer = PBXmlSerializer.GetXmlSerializer<TKey>();
            XmlSerializer valueSerializer = PBXmlSerializer.GetXmlSerializer<TValue>();

            // Writes only the items. The enclosing element is written by the caller, which matches
            // what ReadXml expects to step into and out of.
            foreach (TKey key in this.Keys)
            {
                writer.WriteStartElement("item");
                writer.WriteStartElement("key");
                keySerializer.Serialize(writer, key);
                writer.WriteEndElement();
                writer.WriteStartElement("value");
                TValue value = this[key];
                valueSerializer.Serialize(writer, value);
                writer.WriteEndElement();
                writer.WriteEndElement();
            }
        }
        #endregion
    }
    #endregion
    #region ObjectData Serializable
    /// <summary>
    /// One object association on a widget: the object id, its CMS object type and its language.
    /// </summary>
    [Serializable]
    [XmlRoot(Namespace = "PB"), XmlType(Namespace = "PB")]
    public class ObjectData
    {
        public ObjectData() { }
        public long ObjectId { get; set; }
        public Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes ObjectType { get; set; }
        public int ObjectLanguage { get; set; }
    }
    #endregion
    #region ASSOCIATED PAGE DATA(for cms service operations)
    /// <summary>
    /// Pairs a page and its language with an associated object, that object's type and its
    /// language.
    /// </summary>
    [Serializable]
    public class PageAssociationData
    {
        public PageAssociationData() { }
        public long PageId { get; set; }
        public int PageLanguage { get; set; }
        public long ObjectId { get; set; }
        public Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes ObjectType { get; set; }
        public int ObjectLanguage { get; set; }
    }
    #endregion
}
