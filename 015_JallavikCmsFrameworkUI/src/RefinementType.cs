/*
 * Kinds of data a refinement can hold: date, decimal, integer or string.
 */
using System;

namespace Jallavik.Cms.Framework.UI
{
	[Serializable]
	public enum RefinementType
    {
        Date,
        Decimal,
        Integer,
        String
    }
}
