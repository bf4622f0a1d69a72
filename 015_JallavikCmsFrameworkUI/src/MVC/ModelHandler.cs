/*
 * Event handler signature that passes the sender and a model of type T.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI.MVC;

namespace Jallavik.Cms.Framework.UI.MVC
{
    public delegate void ModelHandler<T>(object sender, T model);
}
