using Jallavik.Cms.Widget;
using System;
namespace Jallavik.Cms.Widget
{
    /// <summary>
    /// MVC controller for widget list container
    /// </summary>
    public class WidgetListContainerController : IWidgetListContainerController
    {
        IWidgetListContainerModel _dataModel;
        IWidgetListModel _widgetListModel;
        IWidgetListContainerView _view;

        /// <summary>
        /// The licence check only reports through the view; construction still completes and every
        /// action stays callable afterwards.
        /// </summary>
        public WidgetListContainerController(IWidgetListContainerView view)
        {
            _view = view;
            _dataModel = WidgetListContainerFactory.GetModel();
            _widgetListModel = WidgetListFactory.GetModel();

            if (!_dataModel.IsLicenseEnabled())
            {
                _view.Error("License Key is invalid.");
            }
        }

        /// <summary>
        /// Create new widget list container
        /// </summary>
        /// <param name="id"></param>
        public void Create(long id)
        {
            WidgetListContainerData model;

            if (_dataModel != null && _dataModel.Create(id, out model))
                _view.View(model);
            else
                _view.Error("Couldn't create widget list container.");
        }

        /// <summary>
        /// Find existing widget list container
        /// </summary>
        /// <param name="id"></param>
        public void Show(long id)
        {
            WidgetListContainerData model;

            // A missing container is created on demand, so Show never reports "not found" and can
            // write new data.
            if (_dataModel != null && _dataModel.FindByID(id, out model))
                _view.View(model);
            else
                Create(id); //Create it since it doesn't exist
        }

        /// <summary>
        /// Remove container
        /// </summary>
        public void Delete()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Adds a new widget list off container
        /// </summary>
        public void AddWidgetList(long id)
        {
            // A fresh model is resolved per call rather than reusing the constructor's list model.
            IWidgetListModel widgetListModel = WidgetListFactory.GetModel();
            WidgetListData data;

            if (widgetListModel != null && widgetListModel.Create(id, out data))
                _view.ViewWidgetList(data);
            else
                _view.Error("Couldn't create column");
        }
    }

}
