/*
 * MVC content view whose designer template choice comes from the ViewSelect_ContentView converter
 * and whose template name is fixed. After base initialisation it subscribes to model changes
 * raised by an item template and forwards each changed model as an update event.
 */
using System;
using System.ComponentModel;
using System.Web.UI;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Framework.UI.Controls.MVC;
using Jallavik.Cms.Framework.UI.Controllers;
using Jallavik.Cms.Framework.UI.Models;
using Jallavik.Cms.Framework.UI.MVC;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Controls.Views
{
    public class ContentView : MVC.BaseView<IContentController, ContentModel>
    {
        [Bindable(false)]
        [Category("Jallavik")]
        [Description("The design to use with this control.")]
        [TypeConverter(typeof(ViewSelect_ContentView))]
        public override string JallavikCustomTemplate
        {
            get;
            set;
        }


        public override string JallavikTemplateName
        {
            get
            {
                return "ContentViewTemplate"; 
            }
        }

        
        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            // Only templates that implement IItemTemplate<ContentModel> raise model changes; other
            // templates are left unsubscribed.
            IItemTemplate<ContentModel> itemTemplate = ModelTemplate as IItemTemplate<ContentModel> ;
            if (itemTemplate != null)
            {
                itemTemplate.ModelChangedEvent += new ModelHandler<ContentModel>(itemTemplate_ModelChangedEvent);
            }
        }

        void itemTemplate_ModelChangedEvent(Object sender, ContentModel contentModel)
        {
            // Passes the template's sender on unchanged, together with the new model.
            this.SendUpdateEvent(sender, contentModel);
        }
    }
}
