using System.IO;
using System.Web;
using System.Collections.Generic;
using Jallavik.Cms.Framework.UI.MVC;
using Jallavik.Cms.Framework.UI.Controls.Core;
using Jallavik.Cms.Framework.UI.Models;
using Xunit;

namespace Jallavik.Cms.Framework.UI.Controls.Tests
{
    /// <summary>A model source's controller as the site's configuration hands one out.</summary>
    public class ModelController : UI.MVC.IController<ContentModel>
    {
        public List<UI.MVC.IView<ContentModel>> Views { get; set; }
        public ContentModel ControllerModel { get; set; }
        public object ViewBag { get { return null; } }
    }

    public class ControllerRegistryTests
    {
        /// <summary>
        /// A model source registers its controller under its ID for the request; a view finds it by
        /// its ModelSourceID, and an ID that names no model source gives none.
        /// </summary>
        [Fact]
        public void ViewsFindTheModelSourcesControllerByIdInTheRequest()
        {
            var context = new HttpContext(new HttpRequest("", "http://127.0.0.1/Views016.aspx", ""), new HttpResponse(TextWriter.Null));
            HttpContextFactory.SetHttpContext(new HttpContextWrapper(context));
            try
            {
                var controller = new ModelController();
                ControllerRegistry.Set<ContentModel>("contentSource", controller);

                Assert.Same(controller, ControllerRegistry.Get<ContentModel>("contentSource"));
                Assert.Null(ControllerRegistry.Get<ContentModel>("menuSource"));
            }
            finally
            {
                HttpContextFactory.ResetHttpContext();
            }
        }
    }
}
