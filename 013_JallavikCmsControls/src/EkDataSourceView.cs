namespace Jallavik.Cms.Controls
{
    using System.Collections;
    using System.Data;
    using System.Web.UI;

    /// <summary>
    /// The data source view that the list controls (IDataSource) hand to data-bound controls: the
    /// rows of the first table of the control's data set, read only.
    /// </summary>
    public class EkDataSourceView : DataSourceView
    {
        private readonly DataSet _data;

        public EkDataSourceView(IDataSource owner, string viewName, DataSet data)
            : base(owner, viewName ?? string.Empty)
        {
            _data = data;
        }

        protected override IEnumerable ExecuteSelect(DataSourceSelectArguments arguments)
        {
            if (_data == null || _data.Tables.Count == 0)
            {
                return new ArrayList();
            }
            DataView view = _data.Tables[0].DefaultView;
            if (arguments != null && !string.IsNullOrEmpty(arguments.SortExpression))
            {
                view.Sort = arguments.SortExpression;
            }
            return view;
        }
    }
}
