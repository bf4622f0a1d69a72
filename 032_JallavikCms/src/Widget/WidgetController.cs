using Jallavik.Cms.Widget;
using System.Collections.Generic;
using Jallavik.Cms.Widget.Factories;

namespace Jallavik.Cms.Widget
{
    /// <summary>
    /// MVC controller for a widget
    /// </summary>
    public class WidgetController : IWidgetController
    {
        IWidgetModel _dataModel;
        IWidgetView _view;

        /// <summary>
        /// Constructor for widget controller
        /// </summary>
        /// <param name="view"></param>
        public WidgetController(IWidgetView view)
        {
            _view = view;
            _dataModel = ObjectFactory.GetWidgetModel();

            if (!ObjectFactory.GetWidgetListContainerModel().IsLicenseEnabled())
            {
                _view.Error("License key is invalid.");
            }
        }

        /// <summary>
        /// Create a new widget
        /// </summary>
        /// <param name="controlUrl"></param>
        /// <param name="settings"></param>
        /// <param name="columnId"></param>
        /// <param name="isMinimized"></param>
        public void Create(string controlUrl, string settings, long columnId, bool isMinimized)
        {
            WidgetData data; //widgetdata

            // New widgets are always placed at order 0; the settings are written only after the
            // widget exists, because they need its ID.
            if (_dataModel != null && _dataModel.Create(controlUrl, columnId, 0, isMinimized, out data))
            {
                WidgetSettingsFactory.GetModel().Set(data.ID, "[default]", settings);
                _view.View(data);
            }
            else
                _view.Error("Failed to create widget");

        }


        /// <summary>
        /// Explicit interface implementation, so View is reachable only through an
        /// IWidgetController reference.
        /// </summary>
        void IWidgetController.View(long id)
        {
            WidgetData widget;
            if (_dataModel != null && _dataModel.FindByID(id, out widget))
                _view.View(widget);
            else
                _view.Error("Widget not found");
        }

        /// <summary>
        /// Remove a widget
        /// </summary>
        /// <param name="id"></param>
        public void Remove(long id)
        {
            WidgetData widget;

            // If the widget is not found, nothing is shown at all, with no error and no notice.
            if (_dataModel != null && _dataModel.FindByID(id, out widget))
            {
                if (_dataModel.Remove(widget))
                {
                    _view.Notify("Widget deleted");
                    _view.Remove();
                }
                else
                    _view.Error("Widget still exists");

            }
        }

        public void Edit(WidgetData widget)
        {
            string settings;

            // Missing default settings show as an empty string so the editor still opens.
            if (widget.GetSettings("[default]", out settings))
                _view.ViewSettings(settings);
            else
                _view.ViewSettings("");
        }

        /// <summary>
        /// Modify the extra properties of the widget, but not general settings for the widget
        /// </summary>
        /// <param name="widget"></param>
        /// <param name="columnId"></param>
        /// <param name="order"></param>
        /// <param name="isMinimized"></param>
        public void Modify(WidgetData widget, long columnId, long order, bool isMinimized)
        {
            // The passed object is changed only after the store accepts the update, so it never
            // holds values that were not saved.
            if (_dataModel != null && _dataModel.Update(widget, columnId, order, isMinimized))
            {
                widget.ColumnID = columnId;
                widget.Order = order;
                widget.Minimized = isMinimized;
            }
            else
                _view.Error("Couldn't modify widget");
        }
    }
}
