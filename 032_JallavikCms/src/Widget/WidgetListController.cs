/*
 * Mediates between a widget-list view and its model: each action calls the model and reports the
 * outcome to the view through View, ViewWidget, Remove, Notify or Error. The constructor resolves
 * the list model from ObjectFactory and checks the license through the container model, reporting
 * a failed check to the view without stopping construction. AddWidget uses separate widget and
 * widget-type models to place a new widget in a list.
 */
using Jallavik.Cms.Widget;
using System;
using System.Collections.Generic;
namespace Jallavik.Cms.Widget
{
    public class WidgetListController : IWidgetListController
    {
        IWidgetListModel _dataModel;
        IWidgetListView _view;

        public WidgetListController(IWidgetListView view)
        {
            _view = view;
            _dataModel = ObjectFactory.GetWidgetListModel();

            if (!ObjectFactory.GetWidgetListContainerModel().IsLicenseEnabled())
            {
                _view.Error("License key is invalid.");
            }
        }

        public void Show(long id)
        {
            WidgetListData data;

            // A null model is handled the same as a missing list, so the view gets Error either
            // way.
            if (_dataModel != null && _dataModel.FindByID(id, out data))
                _view.View(data);
            else
                _view.Error("Couldn't find widget list");
        }

        public void Create(long containerId)
        {
            WidgetListData modelInfo;

            if (_dataModel != null && _dataModel.Create(containerId, out modelInfo))
                _view.View(modelInfo);
            else
                _view.Error("Couldn't create widget list");

        }

        public void Remove(long id)
        {

            if (_dataModel != null && _dataModel.Remove(id))
                _view.Remove();
            else
                _view.Error("Couldn't remove column");
        }

        public void Update(long id, long containerId)
        {

            if (_dataModel != null && _dataModel.Update(id, containerId))
            {
                _view.Notify("Widget list updated successfully");
                // Only ID and ContainerID are set here, so the view is given just these two
                // values, not a reloaded list.
                WidgetListData list = new WidgetListData();
                list.ID = id;
                list.ContainerID = containerId;
                _view.View(list);
            }
            else
                _view.Error("Couldn't create widget list");
        }

        public void AddWidget(long id, long widgetTypeId, long widgetIndex)
        {
            IWidgetModel widgetModel = WidgetFactory.GetModel();
            IWidgetTypeModel widgetTypeModel = WidgetTypeFactory.GetModel();
            WidgetTypeData widgetType;

            // An unknown type ID throws instead of reporting through the view.
            if (!widgetTypeModel.FindByID(widgetTypeId, out widgetType))
                throw new Exception("WidgetListController.AddWidget: Error finding widget type by ID");

            WidgetData data;

            // The widget is created not minimized, in list id at position widgetIndex.
            if (widgetModel.Create(widgetType.ControlURL, id, widgetIndex, false, out data))
            {
                // This runs after creation because the new widget's ID is needed; the type's
                // settings become that widget's "[default]" entry.
                Factories.WidgetSettingsFactory.GetModel().Set(data.ID, "[default]", widgetType.Settings);
                _view.ViewWidget(data);
            }
            else
                _view.Error("Couldn't create widget");
        }
    }
}
