namespace Jallavik.Cms.Framework.UI.Controls
{
    using System.Web.UI;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework.UI.Search.Models;
    using Jallavik.Cms.Framework.UI.MVC;

    /// <summary>
    /// Inherits from BaseView control and handles delegate methods for the FacetsView control.
    /// </summary>
    public class FacetsView : BaseView<IFacetsView, IFacetsController>, IFacetsView
    {
        /// <summary>
        /// Loads the selected template for rendering the FacetsView control.
        /// </summary>
        /// <returns>The default IBindableTemplate for the FacetsView.</returns>
        protected override IBindableTemplate LoadTemplate()
        {
            ITemplateService templateService = ViewFactory.CreateTemplateService();
            return templateService.LoadDefaultTemplate(this, "FacetsView");
        }

        /// <summary>
        /// Initializes the properties of the FacetsView control.
        /// </summary>
        protected override void Initialize()
        {
            // Without a controller the view registers nowhere and stays unbound.
            if (this.Controller != null)
            {
                this.Controller.AddView(this);

                // Initialization runs only on the first request; on postback the facet state comes
                // back from ViewState instead.
                if (!Page.IsPostBack)
                {
                    Controller.Initialize();
                }
            }
        }

        /// <summary>
        /// Updates the data model of the FacetsView control.
        /// </summary>
        /// <param name="model">The IFacetModel to access the properties from.</param>
        public void Update(IFacetModel model)
        {
            // The model is set before DataBind so the template binds to the current facets.
            this.DataItem = model;
            this.DataBind();
        }
    }
}
