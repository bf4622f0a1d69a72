/*
 * Normalizes a refinement interval value for display according to its declared value type.
 */
using System;
using Jallavik.Cms.Search.Proxies.QueryService;

using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.FS2010
{
    internal static class QueryResultsHelper
    {
        #region Methods

        /// <summary>
        /// Parses by type and returns the reformatted text, or the input unchanged when parsing
        /// fails or the type has no case; parsing and formatting use the current culture, so
        /// Integer 007 becomes 7.
        /// </summary>
        internal static string ConvertIntervalValue(string value, EWValueType ewType)
        {
            string rValue = value;
            switch (ewType)
            {
                case EWValueType.Integer:
                    long intVal;
                    if (long.TryParse(value, out intVal))
                    {
                        rValue = intVal.ToString();
                    }
                    break;
                case EWValueType.Float:
                    double floatVal;
                    if (double.TryParse(value, out floatVal))
                    {
                        rValue = floatVal.ToString();
                    }
                    break;
                case EWValueType.DateTime:
                    DateTime date;
                    if (DateTime.TryParse(value, out date))
                    {
                        rValue = date.ToString();
                    }
                    break;
                case EWValueType.FILETIME:
                    long ticks;
                    // Date is in ticks 
                    // Check if we got a valid filetime and if so transform it 
                    // Ticks have to be between DateTime.MinValue and DateTime.MaxValue 
                    if (long.TryParse(value, out ticks) && ticks > 0 && ticks < DateTime.MaxValue.Ticks)
                    {
                        // FromFileTime yields local time, so the displayed date follows the
                        // server's time zone.
                        rValue = DateTime.FromFileTime(ticks).ToString();
                    }
                    break;
            }
            return rValue;
        }
        #endregion
    }
}
