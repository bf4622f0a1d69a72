/*
 * Base of all property terms in search expressions. It keeps the unresolved Base name, a Category
 * and a ValueType, and turns them into the resolved Name through an IPropertyNameResolver when
 * Name is first read. Static factories build each typed property: the public ones use Category
 * None and a resolver from ObjectFactory, and the internal ones also take a category. Subclasses
 * set ValueType and Category after this constructor, and because Name is resolved on first read,
 * the values in place then are the ones cached. Equality and hashing go by the resolved name,
 * ignoring case.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     The <c>PropertyExpression</c> serves as common base class for all expression derived from
    ///     properties
    /// </summary>
    [DataContract]
    [Serializable]
    public abstract class PropertyExpression : Expression
    {
        #region Constructors & Initialization

        /// <summary>
        ///     Instantiates an instance of a <c>PropertyExpression</c>
        /// </summary>
        /// <param name="name">Name of the property</param>
        protected PropertyExpression (string name)
            : this(name, ObjectFactory.Get<IPropertyNameResolver>())
        {
        }

        /// <summary>
        /// Sets the type and category to None, which each subclass constructor overwrites. The name
        /// is not resolved here.
        /// </summary>
        protected PropertyExpression(string name, IPropertyNameResolver resolver)
        {
            this.Base       = name;
            ValueType       = PropertyType.None;
            Category        = PropertyCategory.None;
            this.Resolver   = resolver;
        }

        #endregion Constructors & Initialization

        #region Factory

        /// <summary>
        /// Public factories use the one-argument constructors, which leave Category at None and
        /// take the resolver from ObjectFactory.
        /// </summary>
        public static StringPropertyExpression CreateStringProperty(string name)
        {
            return new StringPropertyExpression(name);
        }

        /// <summary>
        /// Like each internal factory, this fetches the resolver from ObjectFactory and passes the
        /// category through.
        /// </summary>
        internal static StringPropertyExpression CreateStringProperty(string name, PropertyCategory category)
        {
            var resolver = ObjectFactory.Get<IPropertyNameResolver>();
            return new StringPropertyExpression(name, category, resolver);
        }

        public static IntegerPropertyExpression CreateIntegerProperty(string name)
        {
            return new IntegerPropertyExpression(name);
        }

        internal static IntegerPropertyExpression CreateIntegerProperty(string name, PropertyCategory category)
        {
            var resolver = ObjectFactory.Get<IPropertyNameResolver>();
            return new IntegerPropertyExpression(name, category, resolver);
        }

        public static DecimalPropertyExpression CreateDecimalProperty(string name)
        {
            return new DecimalPropertyExpression(name);
        }

        internal static DecimalPropertyExpression CreateDecimalProperty(string name, PropertyCategory category)
        {
            var resolver = ObjectFactory.Get<IPropertyNameResolver>();
            return new DecimalPropertyExpression(name, category, resolver);
        }

        public static BooleanPropertyExpression CreateBooleanProperty(string name)
        {
            return new BooleanPropertyExpression(name);
        }

        internal static BooleanPropertyExpression CreateBooleanProperty(string name, PropertyCategory category)
        {
            var resolver = ObjectFactory.Get<IPropertyNameResolver>();
            return new BooleanPropertyExpression(name, category, resolver);
        }

        public static DatePropertyExpression CreateDateProperty(string name)
        {
            return new DatePropertyExpression(name);
        }

        internal static DatePropertyExpression CreateDateProperty(string name, PropertyCategory category)
        {
            var resolver = ObjectFactory.Get<IPropertyNameResolver>();
            return new DatePropertyExpression(name, category, resolver);
        }

        /// <summary>
        /// Uses RankConstants.RankField as the name, giving a rank property with IsDefault true.
        /// </summary>
        public static RankPropertyExpression CreateRankProperty()
        {
            return new RankPropertyExpression(RankConstants.RankField);
        }

        /// <summary>
        /// Routes to the two-argument overload with RankConstants.RankField, so the property
        /// carries the ID and IsDefault is false.
        /// </summary>
        public static RankPropertyExpression CreateRankProperty(string rankID)
        {
            return CreateRankProperty(RankConstants.RankField, rankID);
        }

        public static RankPropertyExpression CreateRankProperty(string name, string rankID)
        {
            return new RankPropertyExpression(name, rankID);
        }

        /// <summary>
        /// Multi-value factories are internal only. IntegerPropertyExpression and
        /// StringPropertyExpression reach theirs through AsMultiValue, passing their Base and
        /// Category.
        /// </summary>
        internal static BooleanMultiValuePropertyExpression CreateBooleanMultiValueProperty(string name, PropertyCategory category)
        {
            var resolver = ObjectFactory.Get<IPropertyNameResolver>();
            return new BooleanMultiValuePropertyExpression(name, category, resolver);
        }

        internal static DateMultiValuePropertyExpression CreateDateMultiValueProperty(string name, PropertyCategory category)
        {
            var resolver = ObjectFactory.Get<IPropertyNameResolver>();
            return new DateMultiValuePropertyExpression(name, category, resolver);
        }

        internal static DecimalMultiValuePropertyExpression CreateDecimalMultiValueProperty(string name, PropertyCategory category)
        {
            var resolver = ObjectFactory.Get<IPropertyNameResolver>();
            return new DecimalMultiValuePropertyExpression(name, category, resolver);
        }

        internal static IntegerMultiValuePropertyExpression CreateIntegerMultiValueProperty(string name, PropertyCategory category)
        {
            var resolver = ObjectFactory.Get<IPropertyNameResolver>();
            return new IntegerMultiValuePropertyExpression(name, category, resolver);
        }

        internal static StringMultiValuePropertyExpression CreateStringMultiValueProperty (string name, PropertyCategory category)
        {
            var resolver = ObjectFactory.Get<IPropertyNameResolver>();
            return new StringMultiValuePropertyExpression (name, category, resolver);
        }

        #endregion Factory

        #region Properties

        /// <summary>
        ///     Resolved name of the property
        /// </summary>
        public virtual string Name
        {
            get
            {
                // Resolved once and cached, so later changes to Base, Category or ValueType don't
                // change a cached name. A null result is not cached and is resolved again on the
                // next read.
                if (this.name == null)
                {
                    this.name = this.Resolver.Resolve(this.Base, Category, ValueType);
                }
                return this.name;
            }
        }
        /// <summary>
        /// Cache for the resolved name. It is not a DataMember, so a DataContract round trip leaves
        /// it null and Name resolves again.
        /// </summary>
        private string name;

        /// <summary>
        /// Gets/sets the base name of the property.
        /// </summary>
        [DataMember]
        public string Base
        {
            get;
            set;
        }

        /// <summary>
        /// Gets / sets the category of this expression.  This is used to resolve the name of the variable.
        /// </summary>
        [DataMember]
        public PropertyCategory Category
        {
            get;
            // Assigned only by subclasses; the constructors here set None.
            protected set;
        }

        /// <summary>
        /// Gets / sets the type of this expression.  This is used to resolve the name of the variable.
        /// </summary>
        [DataMember]
        public PropertyType ValueType
        {
            get;
            protected set;
        }

        /// <summary>
        /// Gets / sets the object that resolves property expressions to prefixed names.
        /// </summary>
        protected IPropertyNameResolver Resolver
        {
            get;
            // Assigned only by the constructor and by the deserialization hook below.
            private set;
        }
        #endregion Properties

        #region Expression Methods

        /// <summary>
        /// Expression's &amp; and | operators call And and Or on the left operand, so using &amp;
        /// or | with a bare property on the left throws here.
        /// </summary>
        public override Expression And(Expression right)
        {
            throw new System.NotSupportedException("The AND operator is not supported for expressions of type PropertyExpression.");
        }

        public override Expression Or(Expression right)
        {
            throw new System.NotSupportedException("The OR operator is not supported for expressions of type PropertyExpression.");
        }

        #endregion Expression Methods

        #region Javascript Compatible Methods

        /// <summary>
        ///     Create a 'is null' comparison expression
        /// </summary>
        /// <returns>
        ///     The <see cref="IsNullExpression" />.
        /// </returns>
        public virtual Expression IsNull()
        {
            // Wraps this property; the multi-value subclasses override this method and IsNotNull
            // to throw.
            return new IsNullExpression(this);
        }

        /// <summary>
        ///     Create a 'is not null' comparison expression
        /// </summary>
        /// <returns>
        ///     The <see cref="IsNotNullExpression" />.
        /// </returns>
        public virtual Expression IsNotNull()
        {
            return new IsNotNullExpression(this);
        }

        #endregion Javascript Compatible Methods

        /// <summary>
        /// Returns the resolved Name, so calling it triggers resolution on first use.
        /// </summary>
        public override string ToString () {
            return this.Name;
        }

        public override bool Equals (object obj) {
            // Matches any PropertyExpression whose resolved name is equal ignoring case, whatever
            // its subclass. For example, "Title" and "title" compare equal. ToLower uses the
            // current culture.
            var pe = obj as PropertyExpression;
            return pe != null
                   && this.Name.ToLower() == pe.Name.ToLower ();
        }

        /// <summary>
        /// Used to guarantee that the resolver is loaded after serialization.  Serializers don't
        /// invoke the constructor when creating instances, so this is a small risk that the resolver
        /// might not be available after a serialize / deserialize operation.
        /// </summary>
        [OnDeserializing()]
        internal void OnDeserializingMethod (StreamingContext context)
        {
            // The serializer does not run constructors, so Resolver would be null and Name could
            // not resolve. This hook fetches the resolver from ObjectFactory before the members
            // are read in.
            if (this.Resolver == null) {
                this.Resolver = ObjectFactory.Get<IPropertyNameResolver>();
            }
        }

        public override int GetHashCode () {
            // Hashes the lowercased name to stay consistent with Equals, so names differing only
            // in case share a hash.
            return this.Name.ToLower ().GetHashCode ();
        }

    }
}
