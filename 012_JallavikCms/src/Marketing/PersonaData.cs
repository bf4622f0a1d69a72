namespace Jallavik.Cms.Marketing
{
    using System;
    using System.Collections.Generic;

	using Jallavik.Cms.Common;
	using Workarea.Framework.Attributes;
    
    /// <summary>
    /// A personalization Persona used for rule definitions and targeted segmenation of users.
    /// </summary>
    [Serializable]
	[WorkareaLocalization("Persona")]
	[WorkareaQuery(typeof(PersonaProperty))]
    public class PersonaData : ICmsDataObject
    {
        /// <summary>
        /// Gets or sets the unique id of this persona.
        /// </summary>
		[Workarea("generic id", true, false, false, true)]
        public long Id { get; set; }

        /// <summary>
        /// Gets or sets the name of this persona.
        /// </summary>
		[Workarea("lbl name")]
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the value of this persona.
        /// </summary>
		[Workarea("lbl persona value")]
        public int Value { get; set; }

        /// <summary>
        /// Gets or sets the parent id of this persona.
        /// </summary>
		[Workarea("lbl persona parentid")]
        public long ParentId { get; set; }

        /// <summary>
        /// Gets a <see cref="List{PersonaData}"/> of child personas of this persona.
        /// </summary>
		[Workarea("lbl persona items", false, true, false, false)]
        private List<PersonaData> Items { get; set; }
    }
}
