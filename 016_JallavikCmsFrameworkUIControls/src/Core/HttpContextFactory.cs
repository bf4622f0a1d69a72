/*
 * Supplies the HttpContextBase for the controls: an override set with SetHttpContext is returned
 * until ResetHttpContext clears it, otherwise the current request context is wrapped.
 */
using System;
using System.Web;

namespace Jallavik.Cms.Framework.UI.Controls.Core
{
    public static class HttpContextFactory
    {
        /// <summary>
        /// ThreadStatic gives each thread its own override, so one thread setting it does not
        /// affect others.
        /// </summary>
        [ThreadStatic]
        private static HttpContextBase _mockHttpContext;

        public static void SetHttpContext(HttpContextBase httpContextBase)
        {
            _mockHttpContext = httpContextBase;
        }

        public static void ResetHttpContext()
        {
            _mockHttpContext = null;
        }

        public static HttpContextBase GetHttpContext()
        {
            if (_mockHttpContext != null)
            {
                return _mockHttpContext;
            }

            if (HttpContext.Current != null)
            {
                return new HttpContextWrapper(HttpContext.Current);
            }

            //We should never get this far.
            return null;
        }
    }
}
