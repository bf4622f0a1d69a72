/*
 * Defines the two backend-specific string properties, docvector and charset, that the request
 * builder asks for and the response builder reads from results.
 */
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.FS2010
{
    public class FS2010Property
    {
        public static readonly StringPropertyExpression DocumentVector;
        public static readonly StringPropertyExpression CharSet;

        static FS2010Property()
        {
            DocumentVector = PropertyExpression.CreateStringProperty("docvector");
            CharSet = PropertyExpression.CreateStringProperty("charset");
        }
    }
}
