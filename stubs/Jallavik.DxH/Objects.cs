// Stand-in for the DxH connector's client library, which no registry serves: the object
// definitions that a connector describes (an object type and its fields), as 005's form mapping
// reads and writes them, and the object instances (field values) that 005's DxH strategies send.
using System.Collections.Generic;

namespace Jallavik.DxH.Common.Objects
{
    /// <summary>An object type of a connector (e.g. a CRM contact) with its fields.</summary>
    public class ObjectDefinition
    {
        public ObjectDefinition()
        {
            Fields = new List<FieldDefinition>();
        }

        /// <summary>The object's id, e.g. "hubspot.contact" or "Form|42|1033".</summary>
        public string Id { get; set; }

        public List<FieldDefinition> Fields { get; set; }
    }

    /// <summary>An object of a definition, with the values of its fields by field id.</summary>
    public class ObjectInstance
    {
        public ObjectInstance()
        {
            Values = new Dictionary<string, string>();
        }

        /// <summary>The id of the object's definition, e.g. "Form|42|1033".</summary>
        public string DefinitionId { get; set; }

        public Dictionary<string, string> Values { get; set; }
    }

    /// <summary>One field of an object definition.</summary>
    public class FieldDefinition
    {
        public string Id { get; set; }

        public string DisplayName { get; set; }

        public bool IsRequired { get; set; }

        public DataType DataType { get; set; }
    }

    /// <summary>A field's data type, by its .NET type name (e.g. "System.String").</summary>
    public class DataType
    {
        public string Type { get; set; }
    }
}
