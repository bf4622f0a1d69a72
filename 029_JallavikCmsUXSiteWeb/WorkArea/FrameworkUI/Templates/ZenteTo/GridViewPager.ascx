<%@ Control Language="C#" %>
<%-- The ZenteTo grid's pager row: the client grid plug-in draws the pages from the grid's paging information. --%>
