/*
 * A named promotion that pairs an expression tree with the content it promotes and an integer
 * Boost; keyword and search profiles hold these.
 */
namespace Jallavik.Cms.Interfaces.Search.SearchProfiles
{
    using Jallavik.Cms.Search.Expressions;
    using System.Collections.Generic;

    public interface IPromotion
    {
        string Id { get; set; }

        string Name { get; set; }

        Expression ExpressionTree { get; set; }

        ICollection<IPromotedContent> PromotedContent { get; set; }

        int Boost { get; set; }
    }
}
