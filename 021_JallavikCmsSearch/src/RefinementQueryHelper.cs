/*
 * Converts a RefinementInfo into the list of EWQueryRefinement objects that the query service
 * proxy takes. A static table keyed on the runtime type of the info's property picks one of four
 * transformer methods, and types not in the table use the string transformer. The four
 * transformers differ only in the value type they set. Each emits one entry per refinement, or a
 * single entry with an empty refinement ID when there are none. Every entry is a non-range with
 * empty interval bounds.
 */
namespace Jallavik.Cms.Search
{
    #region Using Directives

    using System;
    using System.Collections.Generic;

    using Jallavik.Cms.Search.Expressions;
    using Jallavik.Cms.Search.Proxies.QueryService;

    #endregion Using Directives

    /// <summary>
    /// This is a helper class created for dealing with refinements. This is internal class as a result it will not show up in the
    /// output of the Search API documentation.
    /// </summary>
    internal static class RefinementQueryHelper
    {
        #region Delegates

        /// <summary>
        /// The signature shared by the four transformers, so the table can hold any of them.
        /// </summary>
        internal delegate List<EWQueryRefinement> EWRefinementTransformer(RefinementInfo refInfo);

        #endregion Delegates

        #region Fields

        /// <summary>
        /// A dictionary to find methods based on types.
        /// </summary>
        private static readonly Dictionary<Type, EWRefinementTransformer> mapper;

        #endregion Fields

        #region Constructors and Destructors

        /// <summary>
        /// Static constructor for capturing the mapping between type and method.
        /// </summary>
        static RefinementQueryHelper()
        {
            // this is static constructor here we are going to add pairs in dictionary that would map
            // type and method.
            mapper = new Dictionary<Type, EWRefinementTransformer>();
            // Keys are exact types, because the lookup uses GetType. A subclass of these property
            // types, or a BooleanPropertyExpression, gets no match and falls back to the string
            // transformer.
            mapper.Add(typeof(DatePropertyExpression), GetDateRefinement);
            mapper.Add(typeof(DecimalPropertyExpression), GetDecimalRefinement);
            mapper.Add(typeof(IntegerPropertyExpression), GetIntegerRefinement);
            mapper.Add(typeof(StringPropertyExpression), GetStringRefinement);
        }

        #endregion Constructors and Destructors

        #region Methods

        /// <summary>
        /// Maps the incoming refinement info object and returns a list of EWQueryRefinements.
        /// </summary>
        /// <param name="info">The refinement info object to be mapped.</param>
        /// <returns>List of EWQueryRefinements with the same info held in given refinement infor object.</returns>
        internal static List<EWQueryRefinement> MapRefinementInfoToEWQueryRefinement(RefinementInfo info)
        {
            // Stays null when info is null or has neither refinements nor a specification, so
            // callers get null, not an empty list.
            List<EWQueryRefinement> returnVal = null;


            if (info is object)
            {
                // A specification on its own is enough to produce output. Only whether it is set
                // matters, since no transformer copies its contents.
                if ((info.Refinements != null && info.Refinements.Count > 0) || info.Specification is object)
                {
                    EWRefinementTransformer transform = null;
                    // info.Property must not be null here, or GetType throws
                    // NullReferenceException.
                    if (mapper.TryGetValue(info.Property.GetType(), out transform))
                    {
                        returnVal = transform(info);
                    }
                    else
                    {
                        // An unmapped property type is treated as a string refinement.
                        returnVal = mapper[typeof(StringPropertyExpression)](info);
                    }
                }
            }
            return returnVal;
        }

        private static List<EWQueryRefinement> GetDateRefinement(RefinementInfo info)
        {
            var returnVal = new List<EWQueryRefinement>();
            // Example: a date property named created with refinements whose Data are a and b
            // yields two DateTime entries with refinement IDs a and b and facet name created. With
            // no refinements it yields one entry with an empty ID.
            if (info.Refinements != null && info.Refinements.Count > 0)
            {
                // Entries follow the list order, one per refinement, with no duplicate check. Two
                // refinements with the same Data give two identical entries.
                foreach (var refinement in info.Refinements)
                {
                    // FacetName falls back to an empty string when the property has no name.
                    returnVal.Add(
                        new EWQueryRefinement
                        {
                            ValType = EWValueType.DateTime,
                            RefinementID = refinement.Data,
                            FacetName = info.Property.Name ?? string.Empty,
                            IsRange = false,
                            LowerInterval = string.Empty,
                            UpperInterval = string.Empty
                        });
                }
            }
            else
            {
                // This branch is reached when the caller passed the info only for its
                // specification. The facet is named, but no refinement value is set.
                returnVal.Add(
                    new EWQueryRefinement
                    {
                        ValType = EWValueType.DateTime,
                        RefinementID = string.Empty,
                        FacetName = info.Property.Name ?? string.Empty,
                        IsRange = false,
                        LowerInterval = string.Empty,
                        UpperInterval = string.Empty
                    });
            }

            return returnVal;
        }

        /// <summary>
        /// Same shape as the date transformer, with values typed as Double.
        /// </summary>
        private static List<EWQueryRefinement> GetDecimalRefinement(RefinementInfo info)
        {
            var returnVal = new List<EWQueryRefinement>();
            if (info.Refinements != null && info.Refinements.Count > 0)
            {
                foreach (var refinement in info.Refinements)
                {
                    returnVal.Add(
                        new EWQueryRefinement
                        {
                            ValType = EWValueType.Double,
                            RefinementID = refinement.Data,
                            FacetName = info.Property.Name ?? string.Empty,
                            IsRange = false,
                            LowerInterval = string.Empty,
                            UpperInterval = string.Empty
                        });
                }
            }
            else
            {
                returnVal.Add(
                    new EWQueryRefinement
                    {
                        ValType = EWValueType.Double,
                        RefinementID = string.Empty,
                        FacetName = info.Property.Name ?? string.Empty,
                        IsRange = false,
                        LowerInterval = string.Empty,
                        UpperInterval = string.Empty
                    });
            }

            return returnVal;
        }

        /// <summary>
        /// Same shape again, with values typed as Integer.
        /// </summary>
        private static List<EWQueryRefinement> GetIntegerRefinement(RefinementInfo info)
        {
            var returnVal = new List<EWQueryRefinement>();
            if (info.Refinements != null && info.Refinements.Count > 0)
            {
                foreach (var refinement in info.Refinements)
                {
                    returnVal.Add(
                        new EWQueryRefinement
                        {
                            ValType = EWValueType.Integer,
                            RefinementID = refinement.Data,
                            FacetName = info.Property.Name ?? string.Empty,
                            IsRange = false,
                            LowerInterval = string.Empty,
                            UpperInterval = string.Empty
                        });
                }
            }
            else
            {
                returnVal.Add(
                    new EWQueryRefinement
                    {
                        ValType = EWValueType.Integer,
                        RefinementID = string.Empty,
                        FacetName = info.Property.Name ?? string.Empty,
                        IsRange = false,
                        LowerInterval = string.Empty,
                        UpperInterval = string.Empty
                    });
            }

            return returnVal;
        }

        /// <summary>
        /// Also serves every unmapped property type, typing its values as String.
        /// </summary>
        private static List<EWQueryRefinement> GetStringRefinement(RefinementInfo info)
        {
            var returnVal = new List<EWQueryRefinement>();
            if (info.Refinements != null && info.Refinements.Count > 0)
            {
                foreach (var refinement in info.Refinements)
                {
                    returnVal.Add(
                        new EWQueryRefinement
                        {
                            ValType = EWValueType.String,
                            RefinementID = refinement.Data,
                            FacetName = info.Property.Name ?? string.Empty,
                            IsRange = false,
                            LowerInterval = string.Empty,
                            UpperInterval = string.Empty
                        });
                }
            }
            else
            {
                returnVal.Add(
                    new EWQueryRefinement
                    {
                        ValType = EWValueType.String,
                        RefinementID = string.Empty,
                        FacetName = info.Property.Name ?? string.Empty,
                        IsRange = false,
                        LowerInterval = string.Empty,
                        UpperInterval = string.Empty
                    });
            }

            return returnVal;
        }

        #endregion Methods
    }
}
