<%@ Control Language="C#" %>
<%@ Implements Interface="Jallavik.Cms.Framework.UI.Controls.ZenteTo.IGridViewDataControlField" %>
<%@ Import Namespace="System.Collections.Generic" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI.Controls.ZenteTo" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets" %>
<%-- A cell of the ZenteTo GridView's SelectListField (017): the header's text, or the row's list of options (its text and value fields as the column names them), with the row's dirty field beside it. --%>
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
    protected GridViewSelectListFieldEventArgs Field;

    public void RowDataBound(GridViewDataControlFieldEventArgs e)
    {
        this.RowType = DataControlRowType.DataRow;
        this.Field = (GridViewSelectListFieldEventArgs)e;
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
<% } else if (Field != null) { %>
<select id="<%= HttpUtility.HtmlAttributeEncode(Field.FieldClientID) %>" name="<%= HttpUtility.HtmlAttributeEncode(Field.FieldName) %>" title="<%= HttpUtility.HtmlAttributeEncode(Field.ToolTip) %>"<%= Field.Enabled ? "" : " disabled=\"disabled\"" %>>
<% foreach (object option in (System.Collections.IEnumerable)Field.Options ?? new object[0]) { string value = Convert.ToString(DataBinder.Eval(option, Field.OptionValueDataField)); %>
<option value="<%= HttpUtility.HtmlAttributeEncode(value) %>"<%= value == Field.SelectedOptionValue ? " selected=\"selected\"" : "" %>><%= HttpUtility.HtmlEncode(Convert.ToString(DataBinder.Eval(option, Field.OptionTextDataField))) %></option>
<% } %>
</select>
<input type="hidden" name="<%= HttpUtility.HtmlAttributeEncode(Field.FieldName) %>-field" value="<%= HttpUtility.HtmlAttributeEncode(Field.FieldValue) %>" />
<% } %>
