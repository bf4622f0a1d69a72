using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Widget;

namespace Jallavik.Cms.Widget
{
    /// <summary>
    /// MVC Controller for a widget type
    /// </summary>
    public class WidgetTypeController : IWidgetTypeController
    {
        IWidgetTypeView _view;
        IWidgetTypeModel _dataModel;

        /// <summary>
        /// Constructor for the widget type controller
        /// </summary>
        /// <param name="view"></param>
        public WidgetTypeController(IWidgetTypeView view)
        {
            _view = view;
            _dataModel = ObjectFactory.GetWidgetTypeModel();

            // As in the other controllers, a failed licence check only shows an error and does not
            // stop later calls.
            if (!ObjectFactory.GetWidgetListContainerModel().IsLicenseEnabled())
            {
                _view.Error("License key is invalid.");
            }
        }

        /// <summary>
        /// Sync database with widgets in a particular virtual directory
        /// </summary>
        /// <param name="virtualPath"></param>
        public static void SyncWidgetsDirectory(string virtualPath)
        {
            // Static so it can run without a view or controller instance, and it skips the licence
            // check.
            var widgetTypeModel = Jallavik.Cms.ObjectFactory.GetWidgetTypeModel();
            widgetTypeModel.SyncWidgetsDirectory(virtualPath);
        }

        /// <summary>
        /// Sync database with widgets in "WidgetsDirectory" from web.config
        /// </summary>
        public static void SyncWidgetsDirectory()
        {
            var widgetTypeModel = Jallavik.Cms.ObjectFactory.GetWidgetTypeModel();
            widgetTypeModel.SyncWidgetsDirectory();
        }

        /// <summary>
        /// Find by ID and attempt to show edit control
        /// </summary>
        /// <param name="id"></param>
        public void View(long id)
        {
            WidgetTypeData data;
            if (_dataModel.FindByID(id, out data))
            {
                _view.View(data);
            }
            else
                _view.Error("Cannot find widget type");
        }

        /// <summary>
        /// List all widget types.
        /// </summary>
        public void List()
        {
            _view.List(_dataModel.FindAll());
        }

        /// <summary>
        /// Edit a widget type
        /// </summary>
        /// <param name="widgetType"></param>
        public void Edit(WidgetTypeData widgetType)
        {
            _view.Edit(widgetType);
        }

        /// <summary>
        /// Update a widget type w/ new data
        /// </summary>
        public void Update(long id, string title, string buttonText, string controlUrl, string settings, bool active)
        {
            // The view is rebuilt from the arguments, so it shows what was sent rather than what
            // the model stored.
            if (_dataModel.Update(id, title, buttonText, controlUrl, settings, active))
            {
                var data = new WidgetTypeData()
                                    {
                                        ID = id,
                                        Title = title,
                                        ButtonText = buttonText,
                                        ControlURL = controlUrl,
                                        Settings = settings,
                                        Active = active
                                    };
                _view.View(data);
            }
            else
                _view.Error("Couldn't find widget type");
        }
    }
}
