/*
 * Service whose Initialize call prepares a FacetsModel.
 */
namespace Jallavik.Cms.Framework.UI
{
    public interface IFacetsService
    {
        void Initialize(FacetsModel model);
    }
}
