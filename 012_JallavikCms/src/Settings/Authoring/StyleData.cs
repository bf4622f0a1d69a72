/*
 * Holds an authoring style's name, type, tag list, value and sample value in private fields that
 * start as empty strings and type 0, so a new instance returns no nulls until a caller sets one.
 * Validate reports a missing or over-long name as a validation result but throws for a type id
 * other than 0 or 1, so callers must handle both outcomes.
 */
using System;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Settings.Authoring
{
    /// <summary>
    /// Defines the Style data.
    /// </summary>
    [Serializable()]
    public class StyleData : CmsData<StyleData>
    {
        /// <summary>
        /// Name property.
        /// </summary>
        public string Name
        {
            get { return m_strName; }
            set { m_strName = value; }
        }

        /// <summary>
        /// Style type id property (0 = inline, 1 = block).
        /// </summary>
        public int TypeId
        {
            get { return m_intTypeId; }
            set { m_intTypeId = value; }
        }

        /// <summary>
        /// Taglist property.
        /// </summary>
        public string Taglist
        {
            get { return m_strTaglist; }
            set { m_strTaglist = value; }
        }

        /// <summary>
        /// Value property.
        /// </summary>
        public string Value
        {
            get { return m_strValue; }
            set { m_strValue = value; }
        }

        /// <summary>
        /// SampleValue property.
        /// </summary>
        public string SampleValue
        {
            get { return m_strSampleValue; }
            set { m_strSampleValue = value; }
        }

        /// <summary>
        /// Validates a style object.
        /// </summary>
        public override ValidationResults Validate()
        {
            ValidationResults results = new ValidationResults();

            // A null or empty name, or one of 51 or more characters, adds one result, and
            // validation goes on to the type check.
            if (String.IsNullOrEmpty(Name) || Name.Length > 50)
            {
                results.AddResult(new ValidationResult(GetMessage("Style Name Required and Max Length"), this, null, null, null));
            }
            
            if (TypeId != 0 && TypeId != 1) // 0 = inline, 1 = block
            {
                // This throws rather than adding a result, so in this case the caller gets no
                // results object.
                throw new CmsException(GetMessage("Invalid Style Type Id"));
            }

            // An empty collection means every check passed.
            return results;
        }


        private string m_strName = "";
        private int m_intTypeId = 0; // 0 = Inline, 1 = Block
        private string m_strTaglist = "";
        private string m_strValue = "";
        private string m_strSampleValue = "";
    }
}
