<%@ Control Language="C#" Inherits="Jallavik.Cms.Controls.EditorBase" %>
<%-- The editor user control the messaging and forum controls load, in its plainest form: the content in a
     text area named after the control, whose posted value the control reads. The editor's own scripts are
     only linked by URL and are not part of the site. --%>
<textarea name="<%= UniqueID %>" id="<%= ClientID %>" rows="10" cols="60"><%= HttpUtility.HtmlEncode(Content) %></textarea>
