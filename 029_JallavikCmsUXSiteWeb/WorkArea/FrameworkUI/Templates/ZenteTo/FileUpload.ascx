<%@ Control Language="C#" %>
<script runat="server">
    // The ZenteTo file upload in its plainest form (no Silverlight client): a file input whose
    // button posts the form to the upload handler, with the widget's processor type and path, into
    // a frame of its own, which shows the new files' ids (FileUploadHandler, DeleteFileUploadHandler).
    protected Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.FileUploadBase Widget { get { return (Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.FileUploadBase)Parent; } }

    protected string UploadUrl
    {
        get { return Widget.HandlerPath + "?processor=" + HttpUtility.UrlEncode(Widget.UploadedFileProcessorType) + "&path=" + HttpUtility.UrlEncode(Widget.Path); }
    }
</script>
<div id="<%= Widget.ClientID %>" class="zenteto-control zenteto-fileupload">
<input type="file" name="<%= UniqueID %>$file"<%= Widget.AllowMultipleFiles ? " multiple=\"multiple\"" : "" %> />
<button type="submit" formaction="<%= HttpUtility.HtmlAttributeEncode(UploadUrl) %>" formenctype="multipart/form-data" formmethod="post" formtarget="<%= ClientID %>_result" formnovalidate="formnovalidate"><%= HttpUtility.HtmlEncode(Widget.AddMessage) %></button>
<iframe name="<%= ClientID %>_result" class="zenteto-fileupload-result"></iframe>
</div>
