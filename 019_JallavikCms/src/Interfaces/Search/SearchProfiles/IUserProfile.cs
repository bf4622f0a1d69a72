/*
 * A named user profile whose audience is described by an expression tree.
 */
namespace Jallavik.Cms.Interfaces.Search.SearchProfiles
{
    using Jallavik.Cms.Search.Expressions;
    
    public interface IUserProfile
    {
        string Id { get; set; }

        string Name { get; set; }

        Expression ExpressionTree { get; set; }
    }
}
