/*
 * Contract with one method, Execute, that takes a Relationship and returns nothing.
 */
namespace Jallavik.Cms.Sync.Client
{
    public interface IRelationshipUpgrade
    {
        void Execute(Relationship relationship);
    }
}
