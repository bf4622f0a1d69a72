<%@ Control Language="C#" %>
<%@ Implements Interface="Jallavik.Cms.Framework.UI.Controls.ZenteTo.IGridViewDataControlField" %>
<%@ Import Namespace="System.Collections.Generic" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI.Controls.ZenteTo" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets" %>
<%-- A cell of the ZenteTo GridView's RadioButtonField (017): the header's text, or the row's radio button, which posts the row's dirty field as its value. --%>
<script runat="server">
    public bool Enabled { get; set; }
    public string DirtyFieldsName { get; set; }
    public string HeaderFieldId { get; set; }
    public string HeaderFieldToolTip { get; set; }
    public string HeaderText { get; set; }
    public bool AutoPostBack { get; set; }
    public string ColumnId { get; set; }
    public DataControlRowType RowType { get; set; }
    public bool HeaderFieldVisible { get; set; }
    public bool HeaderFieldEnabled { get; set; }
    protected GridViewRadioButtonFieldEventArgs Field;

    public void RowDataBound(GridViewDataControlFieldEventArgs e)
    {
        this.RowType = DataControlRowType.DataRow;
        this.Field = (GridViewRadioButtonFieldEventArgs)e;
    }

    public void SetDirtyFields(List<GridViewDirtyField> dirtyFields, string dirtyFieldsName)
    {
        this.RowType = DataControlRowType.Header;
        this.DirtyFieldsName = dirtyFieldsName;
    }
</script>
<% if (RowType == DataControlRowType.Header) { %>
<% if (HeaderFieldVisible) { %><input type="checkbox" id="<%= HttpUtility.HtmlAttributeEncode(HeaderFieldId) %>" title="<%= HttpUtility.HtmlAttributeEncode(HeaderFieldToolTip) %>"<%= HeaderFieldEnabled ? "" : " disabled=\"disabled\"" %> /><% } %>
<%= HttpUtility.HtmlEncode(HeaderText) %>
<% } else if (Field != null && Field.RadioButtonVisible) { %>
<input type="radio" id="<%= HttpUtility.HtmlAttributeEncode(Field.FieldClientID) %>" name="<%= HttpUtility.HtmlAttributeEncode(Field.FieldName) %>" value="<%= HttpUtility.HtmlAttributeEncode(Field.FieldValue) %>" title="<%= HttpUtility.HtmlAttributeEncode(Field.ToolTip) %>"<%= Field.Checked ? " checked=\"checked\"" : "" %><%= Field.Enabled ? "" : " disabled=\"disabled\"" %> />
<% } %>
