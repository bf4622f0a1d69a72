/*
 * Keeps CustomAttribute items in one array that grows or shrinks by one slot on each successful
 * Add or Remove, and exposes it through name and position indexers, the ICollection methods and an
 * XML round trip. Add rejects an item whose Name is already held, using the same exact,
 * case-sensitive Name test that Contains and the name lookups use. Remove finds its target by Id,
 * or by the text of Value for date-typed items. Name lookups that miss return a fresh
 * CustomAttribute with DoesAtrributeExist false instead of null. ToXml and FromXml each build
 * their own XmlSerializer for this type.
 */
namespace Jallavik.Cms
{
    using System;
    using System.Xml.Serialization;
    using System.IO;
    using System.Collections;
    using System.Collections.Generic;
    using System.Text;

    /// <summary>
    /// XmlRoot names the root element that ToXml writes and FromXml expects, because both
    /// serializers are built for this type.
    /// </summary>
    [Serializable()]
    [XmlRoot("CustomAttributeList")]
    public class CustomAttributeList : IEnumerable<CustomAttribute>, ICollection<CustomAttribute>
    {
        #region Properties

        /// <summary>
        /// Use the IEnumeratable foreach loop to loop through the entries.
        /// </summary>
        [Obsolete("Deprecated in 8.5. Use IEnumerable to loop through the items and Add, Remove methods to manage."), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)] 
        public CustomAttribute[] AttributeList { get { return customAttributeArray; } set { customAttributeArray = value; } }

        #endregion

        #region Members
        /// <summary>
        /// Starts as a zero-length array, so Count, the loops and Array.Resize need no null checks,
        /// and Clear restores this state. The obsolete AttributeList property hands out and
        /// replaces this same array. If it stores null, Count and most scans throw;
        /// DoesAttributeExist is the exception because it checks for null.
        /// </summary>
        [XmlArray("m_acaCustomAttributeArray"), XmlArrayItem("m_acaCustomAttributeArray_item")]
        private CustomAttribute[] customAttributeArray = new CustomAttribute[0];

        #endregion

        #region Constructors

        public CustomAttributeList()
            : base()
        {
        }

        #endregion

        #region Methods

        #region Public

        /// <summary>
        /// Attribute Collection Indexer.
        /// </summary>
        /// <param name="name">Name of the Attribute.</param>
        /// <returns></returns>
        public CustomAttribute this[string name]
        {
            // Returns the first item whose Name equals name exactly. On a miss it returns a new
            // placeholder with DoesAtrributeExist false, so callers test that flag rather than
            // null. The placeholder is not added to the list.
            get
            {
                int attrIndex = FindAttributeIndex(name);

                if (attrIndex == -1)
                {
                    return new CustomAttribute { DoesAtrributeExist = false };
                }
                else
                {
                    return this.customAttributeArray[FindAttributeIndex(name)];
                }
            }
            // The name must already be present. On a miss attrIndex is -1 and the array write
            // throws IndexOutOfRangeException rather than appending. The value is stored without
            // checking its Name, so it can differ from name or duplicate another entry.
            set
            {
                int attrIndex = FindAttributeIndex(name);
                this.customAttributeArray[attrIndex] = value;
            }
        }

        /// <summary>
        /// Attribute Collection Indexer
        /// </summary>
        /// <param name="index">Index of Attribute.</param>
        /// <returns></returns>
        public CustomAttribute this[int index]
        {
            // Position is zero-based over the backing array. Out-of-range values throw from the
            // array access.
            get
            {
                return this.customAttributeArray[index];
            }
            // Replaces the item in place without the duplicate-name check that Add applies.
            set
            {
                this.customAttributeArray[index] = value;
            }
        }

        /// <summary>
        /// Used to get a custom attribute object item by its 'name' attribute
        /// </summary>       
        /// <param name="name"></param>
        [Obsolete("Deprecated in 8.5. Use CustomAttributeList[string].")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public CustomAttribute GetItemByName(string name)
        {
            CustomAttribute customAttribute = null;
            // Same lookup and miss placeholder as the string indexer getter.
            int index = FindAttributeIndex(name);

            if (index == -1)
            {
                customAttribute = new CustomAttribute { DoesAtrributeExist = false };
            }
            else
            {
                customAttribute = this.customAttributeArray[index];
            }

            return customAttribute;
        }

        /// <summary>
        /// Add a new attribute by its name.
        /// </summary>
        /// <param name="sName">Name of the new.</param>
        [Obsolete("Deprecated in 8.5.  Use Add(long, string, object)")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public void Add(string sName)
        {
            // Delegates with Id 0 and a null Value, so a second call with the same name throws
            // from Add(CustomAttribute).
            Add(0, sName, null);
        }

        /// <summary>
        /// Add a new attribute with an id and name.
        /// </summary>
        /// <param name="attributeId">The attributes id value.</param>
        /// <param name="name">the name of the attribute.</param>
        public void Add(long attributeId, string name, object value = null)
        {
            // Builds a fresh item and passes it to Add(CustomAttribute), which throws if name is
            // already held. ValueType is not set here.
            CustomAttribute customAttribute = new CustomAttribute();
            customAttribute.Name = name;
            customAttribute.Id = attributeId;
            customAttribute.Value = value;

            Add(customAttribute);
        }

        /// <summary>
        /// This method creates the XML format for this class
        /// </summary>
        /// <returns>Serialized object in XML format.</returns>
        public string ToXml()
        {
            // Serializes into memory and decodes the bytes as UTF-8. The using block disposes the
            // stream before the string is returned.
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(CustomAttributeList));
            string strXML = "";
            using (MemoryStream memoryStream = new MemoryStream())
            {
                xmlSerializer.Serialize(memoryStream, this);
                byte[] toArray = memoryStream.ToArray();
                strXML = System.Text.Encoding.UTF8.GetString(toArray);
            }

            return strXML;
        }

        /// <summary>
        /// Builds CustomAttributeList class from XML.
        /// </summary>
        /// <param name="customAttributeXml">XML representation of CustomAttribute list.</param>
        /// <returns>Concrete CustomAttributeList class.</returns>
        public object FromXml(string customAttributeXml)
        {
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(CustomAttributeList));
            CustomAttributeList results = new CustomAttributeList();

            // A null customAttributeXml throws from GetBytes here, outside the try. Deserializing
            // produces a new list and leaves this instance unchanged, so callers must use and cast
            // the returned object.
            using (MemoryStream memoryStream = new MemoryStream(Encoding.UTF8.GetBytes(customAttributeXml)))
            {
                try
                {
                    results = (CustomAttributeList)(xmlSerializer.Deserialize(memoryStream));                                        
                }
                catch (Exception ex)
                {
                    // A deserialization failure goes to EkException.ThrowException. If that call
                    // returns, the method carries on and returns the empty list created above.
                    EkException.ThrowException(ex);
                }
            }
             
            return results;
        }

        #endregion

        #region Private

        /// <summary>
        /// Looks up by Id with the same miss placeholder as the name lookups. The default empty
        /// value makes FindAttributeIndex compare Id only.
        /// </summary>
        private CustomAttribute GetItemById(long id)
        {
            CustomAttribute customAttribute = null;

            int index = FindAttributeIndex(id);

            if (index == -1)
            {
                customAttribute = new CustomAttribute { DoesAtrributeExist = false };
            }
            else
            {
                customAttribute = this.customAttributeArray[index];
            }

            return customAttribute;
        }

        /// <summary>
        /// Compares Name exactly and case-sensitively, so names that differ only in case can both
        /// be added. A null or empty array gives false.
        /// </summary>
        private bool DoesAttributeExist(string name)
        {
            int i = 0;
            bool result = false;

            if (this.customAttributeArray != null && this.customAttributeArray.Length > 0)
            {
                for (i = 0; i <= this.customAttributeArray.Length - 1; i++)
                {
                    if (this.customAttributeArray[i].Name == name)
                    {
                        result = true;
                        break;
                    }
                }
            }
            else
            {
                result = false;
            }

            return result;
        }

        private int FindAttributeIndex(long id, string value="")
        {
            // Holds the zero-based position of the first match, or -1. For example, with Values
            // "a", null, "b" and value "b", index 1 is skipped as null and 2 is returned.
            var foundIndex = -1;

            // An empty value matches by Id only; otherwise it matches by the text of Value and
            // ignores Id, and a null Value never matches.
            if (value == "")
            {
                for (var i = 0; i <= this.customAttributeArray.Length - 1; i++)
                {
                    if (this.customAttributeArray[i].Id == id)
                    {
                        foundIndex = i;
                        break;
                    }
                }
            }
            else
            {

                for (var i = 0; i <= this.customAttributeArray.Length - 1; i++)
                {
                    if (this.customAttributeArray[i].Value != null && this.customAttributeArray[i].Value.ToString() == value)
                    {
                        foundIndex = i;
                        break;
                    }
                }
            }

            return foundIndex;
        }
        /// <summary>
        /// Returns the first position whose Name equals name, or -1. A null name matches an item
        /// whose Name is null.
        /// </summary>
        private int FindAttributeIndex(string name)
        {
            var foundIndex = -1;

            for (var i = 0; i <= this.customAttributeArray.Length - 1; i++)
            {
                if (this.customAttributeArray[i].Name == name)
                {
                    foundIndex = i;
                    break;
                }
            }

            return foundIndex;
        }

        /// <summary>
        /// Finds the occurrence numbered index (zero-based) among items with this name. With Names
        /// A, B, A and index 1, i=0 matches while c is 0, so c becomes 1; i=2 matches with c at 1
        /// and returns 2. A negative index, or too few matches, gives -1.
        /// </summary>
        private int FindAttributeIndex(string name, int index)
        {
            var foundIndex = -1;
            var c = 0;

            for (var i = 0; i <= this.customAttributeArray.Length - 1; i++)
            {
                if (this.customAttributeArray[i].Name == name)
                {
                    if (index == c)
                    {
                        foundIndex = i;
                        break;
                    }
                    c++;
                }
            }

            return foundIndex;
        }

        #endregion

        #region ICollection<CustomAttribute> Implementation
        /// <summary>
        /// Reads the field on each step, so an Add or Remove made during enumeration changes what
        /// later steps see instead of throwing.
        /// </summary>
        public IEnumerator<CustomAttribute> GetEnumerator()
        {
            for(var i = 0; i < this.customAttributeArray.Length; i++)
            {
                yield return this.customAttributeArray[i];
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        /// <summary>
        /// Throws System.Exception when an item with the same Name is already held. Otherwise it
        /// grows the array by one and stores item last, copying the whole array on each Add. A null
        /// item throws on item.Name.
        /// </summary>
        public void Add(CustomAttribute item)
        {
            if(DoesAttributeExist(item.Name))
            {
                throw new System.Exception("Attribute Already Exists in the collection.");
            }
            else
            {
                Array.Resize(ref customAttributeArray, customAttributeArray.Length + 1);
                this.customAttributeArray[this.customAttributeArray.Length - 1] = item;
            }
        }

        /// <summary>
        /// Swaps in a new empty array. The items themselves are not touched.
        /// </summary>
        public void Clear()
        {
            this.customAttributeArray = new CustomAttribute[0];
        }

        /// <summary>
        /// Membership is by Name only: a different object with a held name gives true.
        /// </summary>
        public bool Contains(CustomAttribute item)
        {
            return DoesAttributeExist(item.Name);
        }

        /// <summary>
        /// Copies in array order. Array.CopyTo throws if the destination is too short from
        /// arrayIndex.
        /// </summary>
        public void CopyTo(CustomAttribute[] array, int arrayIndex)
        {
            this.customAttributeArray.CopyTo(array, arrayIndex);
        }

        public int Count { get { return this.customAttributeArray.Length; } }

        public bool IsReadOnly { get { return false; } }

        public bool Remove(CustomAttribute item)
        {
            int index = -1;

            // Date-typed items are located by the text of Value and all others by Id, so the match
            // can be a different object than item. A Date item with a null Value throws on
            // ToString. If its text is empty, FindAttributeIndex falls back to matching by Id.
            if (item.ValueType == Common.EkEnumeration.CustomAttributeValueTypes.Date)
            {
                index = FindAttributeIndex(item.Id, item.Value.ToString());
            }
            else
            {
                index = FindAttributeIndex(item.Id, "");
            }

            if (index > -1)
            {
                if (index != this.customAttributeArray.Length - 1)
                {
                    // Shifts later items left over the removed slot. Removing index 0 from a, b, c
                    // gives b, c, c, and the resize below drops the trailing copy.
                    for (var i = index; i < this.customAttributeArray.Length - 1; i++)
                    {
                        this.customAttributeArray[i] = this.customAttributeArray[i + 1];
                    }
                }
                Array.Resize(ref customAttributeArray, customAttributeArray.Length - 1);
                return true;
            }

            return false;
        }
        #endregion

        #endregion
    }
}
