using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// A list of "Facets".
    /// </summary>
    [Serializable, DataContract]
    public class Facets : IEnumerable<Facet<PropertyExpression>>
    {
        #region - Members -

        /// <summary>
        /// Stores the collection of all the facets.
        /// </summary>
        [DataMember]
        private Dictionary<string, Facet<PropertyExpression>> items;

        #endregion - Members -

        #region - Constructors -

        /// <summary>
        /// Constructor.
        /// </summary>
        public Facets() : this( null ) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="facets">
        /// A collection of facets.
        /// </param>
        public Facets( ICollection<Facet<PropertyExpression>> facets )
        {
            // Facets are keyed by property name, so each name holds at most one facet.
            items = new Dictionary<string, Facet<PropertyExpression>>();
            // A null collection gives an empty set, and the parameterless constructor passes null
            // to get this.
            if( facets != null )
            {
                foreach( Facet<PropertyExpression> facet in facets )
                {
                    // For a duplicate name the later facet replaces the earlier one. Given facets
                    // for "Title", "Size", "Title", two remain, and "Title" holds the third. A
                    // null facet or a null Property throws here.
                    if( items.ContainsKey( facet.Property.Name ) )
                        items[ facet.Property.Name ] = facet;
                    else
                        items.Add( facet.Property.Name, facet );
                }
            }
        }

        #endregion - Constructors -

        #region - Indexers -

        /// <summary>
        /// Determines if a facet for the specified property exists.
        /// </summary>
        /// <param name="property">
        /// The property to test for.
        /// </param>
        /// <returns>
        /// True if the property exists, or false otherwise.
        /// </returns>
        public bool HasFacet(PropertyExpression property)
        {
            // Looks up by name only, so two property expressions with the same name count as the
            // same facet.
            return HasFacet(property.Name);
        }

        /// <summary>
        /// Determines if a facet for the specified property name exists.
        /// </summary>
        /// <param name="propertyName">
        /// The name of the property to test for.
        /// </param>
        /// <returns>
        /// True if the property exists, or false otherwise.
        /// </returns>
        public bool HasFacet( string propertyName )
        {
            return items.ContainsKey( propertyName );
        }

        /// <summary>
        /// Gets the facet with the specified property name.
        /// </summary>
        /// <param name="propertyName">
        /// The name of the facet to find.
        /// </param>
        /// <returns>
        /// The facet with the specified name.
        /// </returns>
        public Facet<PropertyExpression> this[ string propertyName ]
        {
            get
            {
                // An unknown name throws KeyNotFoundException. Call HasFacet first when the name
                // may be absent.
                return items[ propertyName ];
            }
        }

        /// <summary>
        /// Gets the facet with the specified property.
        /// </summary>
        /// <param name="property">
        /// The property of the facet to find.
        /// </param>
        /// <returns>
        /// The facet with the specified property.
        /// </returns>
        public Facet<PropertyExpression> this[ PropertyExpression property ]
        {
            get
            {
                return items[ property.Name ];
            }
        }

        /// <summary>
        /// Gets the facet with the specified property.
        /// </summary>
        /// <param name="property">
        /// The property of the facet to find.
        /// </param>
        /// <returns>
        /// The facet with the specified property.
        /// </returns>
        public StringFacet this[ StringPropertyExpression property ]
        {
            get
            {
                // Throws for a missing name. If a facet of another type is stored under the name,
                // the "as" cast returns null instead of throwing.
                return items[ property.Name ] as StringFacet;
            }
        }

        /// <summary>
        /// Gets the facet with the specified property.
        /// </summary>
        /// <param name="property">
        /// The property of the facet to find.
        /// </param>
        /// <returns>
        /// The facet with the specified property.
        /// </returns>
        public IntegerFacet this[ IntegerPropertyExpression property ]
        {
            get
            {
                // Throws for a missing name, and returns null when the stored facet is not an
                // IntegerFacet.
                return items[ property.Name ] as IntegerFacet;
            }
        }

        /// <summary>
        /// Gets the facet with the specified property.
        /// </summary>
        /// <param name="property">
        /// The property of the facet to find.
        /// </param>
        /// <returns>
        /// The facet with the specified property.
        /// </returns>
        public DecimalFacet this[ DecimalPropertyExpression property ]
        {
            get
            {
                return items[ property.Name ] as DecimalFacet;
            }
        }

        /// <summary>
        /// Gets the facet with the specified property.
        /// </summary>
        /// <param name="property">
        /// The property of the facet to find.
        /// </param>
        /// <returns>
        /// The facet with the specified property.
        /// </returns>
        public DateFacet this[ DatePropertyExpression property ]
        {
            get
            {
                return items[ property.Name ] as DateFacet;
            }
        }

        /// <summary>
        /// Gets the facet with the specified property.
        /// </summary>
        /// <param name="property">
        /// The property of the facet to find.
        /// </param>
        /// <returns>
        /// The facet with the specified property.
        /// </returns>
        public StringFacet this[ StringMultiValuePropertyExpression property ]
        {
            get
            {
                // Multi-value string properties are looked up by name and return the same
                // StringFacet type as single-value ones.
                return items[ property.Name ] as StringFacet;
            }
        }

        /// <summary>
        /// Gets the facet with the specified property.
        /// </summary>
        /// <param name="property">
        /// The property of the facet to find.
        /// </param>
        /// <returns>
        /// The facet with the specified property.
        /// </returns>
        public IntegerFacet this[ IntegerMultiValuePropertyExpression property ]
        {
            get
            {
                return items[ property.Name ] as IntegerFacet;
            }
        }

        /// <summary>
        /// Gets the facet with the specified property.
        /// </summary>
        /// <param name="property">
        /// The property of the facet to find.
        /// </param>
        /// <returns>
        /// The facet with the specified property.
        /// </returns>
        public DecimalFacet this[ DecimalMultiValuePropertyExpression property ]
        {
            get
            {
                return items[ property.Name ] as DecimalFacet;
            }
        }

        /// <summary>
        /// Gets the facet with the specified property.
        /// </summary>
        /// <param name="property">
        /// The property of the facet to find.
        /// </param>
        /// <returns>
        /// The facet with the specified property.
        /// </returns>
        public DateFacet this[ DateMultiValuePropertyExpression property ]
        {
            get
            {
                return items[ property.Name ] as DateFacet;
            }
        }

        #endregion - Indexers -

        #region - Methods -

        /// <summary>
        /// Gets list enumerator.
        /// </summary>
        /// <returns>
        /// The list enumerator.
        /// </returns>
        public IEnumerator<Facet<PropertyExpression>> GetEnumerator()
        {
            // Order follows the dictionary and is not guaranteed to match the order of the input
            // collection.
            return items.Values.GetEnumerator();
        }

        /// <summary>
        /// Gets list enumerator.
        /// </summary>
        /// <returns>
        /// The list enumerator.
        /// </returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return items.Values.GetEnumerator();
        }

        #endregion - Methods -
    }
}
