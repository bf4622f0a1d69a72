Option Strict Off
Option Explicit On

Partial Public Class ContentAPI
    Inherits CommonApi

#Region "Member Methods"

#Region "Bookmarks"
    ''' <summary>
    ''' Builds and returns an XSLT 1.0 stylesheet as text, picking one of two layouts from the xslt
    ''' argument: a table-based "flat list" or a list-based layout for every other value. The
    ''' stylesheet turns a document rooted at result, with TaxonomyData and editaccess children,
    ''' into HTML for a folder and item listing. The caller gets only the stylesheet text; the
    ''' [[...]] tokens inside it are left exactly as written, and nothing in this method replaces
    ''' them.
    ''' </summary>
    Private Function BookmarkXSLT(ByVal userID As Long, ByVal scUniqueID As String, ByVal xslt As String, ByVal TagPrefix As String) As String
        ' Each layout appends its fragments to this one builder, and each fragment ends with
        ' Environment.NewLine, so the returned text has one stylesheet line per Append chain.
        Dim strXslt As New System.Text.StringBuilder
        ' Lower-casing first makes the layout choice case-insensitive, so "Flat List" and "FLAT
        ' LIST" both reach the first branch and "WorkArea" reaches the workarea check below. A
        ' Nothing xslt throws NullReferenceException here, before anything is built.
        xslt = xslt.ToLower()
        ' Only the exact lower-case text "flat list" picks the table layout. Every other value,
        ' including an empty string, falls to Case Else.
        Select Case xslt
            ' Table layout: the header shows an item count, rows are table rows, folder links are
            ' query strings on the current page, and a fixed "See All My Friends" row closes the
            ' output.
            Case "flat list"
                ' The xsl namespace URI must be this exact value for an XSLT processor to read the
                ' elements below as instructions and not as literal output.
                strXslt.Append(" <xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""> ").Append(Environment.NewLine)
                ' XML output with omit-xml-declaration gives a fragment with no leading
                ' declaration. indent="yes" lets the processor add whitespace between output
                ' elements.
                strXslt.Append("   <xsl:output method=""xml"" version=""1.0"" encoding=""UTF-8"" indent=""yes"" omit-xml-declaration=""yes"" standalone=""no""/> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' Root template. It matches the document node, so paths inside it and in the
                ' templates it calls by name without a for-each, such as Header, are relative to
                ' the root, e.g. result/editaccess.
                strXslt.Append("   <xsl:template match=""/""> ").Append(Environment.NewLine)
                ' The script URL keeps the [[ekapppath]] token as literal text. It resolves only
                ' if that token is replaced before the markup reaches a browser.
                strXslt.Append("     <script type=""text/javascript"" src=""[[ekapppath]]java/personaldirectory.js""/> ").Append(Environment.NewLine)
                ' Hidden field whose id and value are built from the [[ekkey]] and [[eknode]]
                ' tokens. Repeating [[ekkey]] in every id keeps the ids of two renderings apart,
                ' provided the token is replaced with a different value for each.
                strXslt.Append("     <input type=""hidden"" name=""[[ekkey]]_inode"" id=""[[ekkey]]_inode"" value=""[[eknode]]""/> ").Append(Environment.NewLine)
                strXslt.Append("     <input type=""hidden"" name=""ekapppath"" id=""ekapppath"" value=""[[ekapppath]]""/> ").Append(Environment.NewLine)
                ' Unlike the script line, the stylesheet link takes the application path from
                ' RequestInformationRef now, while the text is built, so this href is already
                ' resolved in the returned text.
                strXslt.Append("     <link rel=""stylesheet"" type=""text/css"" href=""" & Me.RequestInformationRef.ApplicationPath & "csslib/personaldirectory.css""></link> ").Append(
                    Environment.NewLine)
                ' Header is called before Body, so the title row and any edit actions come out
                ' above the listing. Swapping these two calls changes the visual order.
                strXslt.Append("     <xsl:call-template name=""Header""/> ").Append(Environment.NewLine)
                strXslt.Append("     <xsl:call-template name=""Body""/> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' Header: a full-width table whose first row shows the count. A second row is
                ' added only for users with edit access, through Actions.
                strXslt.Append("   <xsl:template name=""Header""> ").Append(Environment.NewLine)
                strXslt.Append("     <table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""2""> ").Append(Environment.NewLine)
                strXslt.Append("       <tr> ").Append(Environment.NewLine)
                ' The number in parentheses is the TaxonomyItemCount element copied as text. If
                ' the element is missing, the parentheses are empty, e.g. "My Friends ()".
                strXslt.Append(
                    "         <td width=""100%"" valign=""middle"" class=""HeaderSpan"">My Friends (<xsl:value-of select=""result/TaxonomyData/TaxonomyItemCount""/>)</td> ").Append(
                    Environment.NewLine)
                strXslt.Append("       </tr> ").Append(Environment.NewLine)
                ' The test compares the text of result/editaccess with the literal 'true'. Any
                ' other value, including 'True' or a missing element, hides the Actions row.
                strXslt.Append(
                    "       <xsl:if test=""result/editaccess='true'""><xsl:call-template name=""Actions""/></xsl:if> ").Append(Environment.NewLine)
                strXslt.Append("     </table> ").Append(Environment.NewLine)
                strXslt.Append("      ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' Breadcrumbs takes every TaxonomyName anywhere in the input (the // path) in
                ' document order and emits one list item per name. The name is used both as the
                ' link title and as its text.
                strXslt.Append("   <xsl:template name=""Breadcrumbs""> ").Append(Environment.NewLine)
                strXslt.Append("     <ul id=""UserTaxonomyBreadcrumbs""> ").Append(Environment.NewLine)
                strXslt.Append("       <xsl:for-each select=""//TaxonomyName""> ").Append(Environment.NewLine)
                strXslt.Append("         <li> ").Append(Environment.NewLine)
                ' Returning false from onclick stops the "#" href from moving the page, so each
                ' crumb is shown but cannot be followed.
                strXslt.Append("           <a href=""#"" onclick=""return false;""> ").Append(Environment.NewLine)
                strXslt.Append("             <xsl:attribute name=""title""> ").Append(Environment.NewLine)
                strXslt.Append("               <xsl:value-of select="".""" & "/> ").Append(Environment.NewLine)
                strXslt.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                strXslt.Append("             <xsl:value-of select="".""" & "/> ").Append(Environment.NewLine)
                strXslt.Append("           </a> ").Append(Environment.NewLine)
                ' following-sibling limits the separator to names that have another TaxonomyName
                ' after them under the same parent. The last name, e.g. the third of three, gets
                ' none.
                strXslt.Append(
                    "           <xsl:if test=""following-sibling::TaxonomyName"">Â»</xsl:if> ").Append(Environment.NewLine)
                strXslt.Append("         </li> ").Append(Environment.NewLine)
                strXslt.Append("       </xsl:for-each> ").Append(Environment.NewLine)
                strXslt.Append("     </ul> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' In this layout Actions emits a table row, not a block element, because it is
                ' called from inside the Header table. Moving the call outside that table would
                ' leave a stray tr.
                strXslt.Append("   <xsl:template name=""Actions""> ").Append(Environment.NewLine)
                strXslt.Append("     <tr> ").Append(Environment.NewLine)
                strXslt.Append("       <td> ").Append(Environment.NewLine)
                ' The toggle target id must match the AddFolderPanel table id built from the same
                ' [[ekkey]] token. If either string changes alone, the link stops finding the
                ' panel.
                strXslt.Append(
                    "         <a id=""AddFolder"" href=""javascript:toggleVisibility('[[ekkey]]_addfolderpanel');"" title=""Add Folder"">Add Folder</a>&#160; ").Append(Environment.NewLine)
                ' Removal passes the action name and the [[ekkey]] token to pdhdlr. The checkbox
                ' ids produced by Fldr and Content share the same token prefix.
                strXslt.Append(
                    "         <a id=""remove"" href=""javascript:pdhdlr('remove', '[[ekkey]]');"" title=""Remove Selected Item(s)"">Remove Selected Item(s)</a> ").Append(Environment.NewLine)
                ' The add-folder panel is placed inside the same cell as the two links, so it is
                ' rendered only where Actions is, that is only with edit access.
                strXslt.Append("         <xsl:call-template name=""AddFolderPanel""/> ").Append(Environment.NewLine)
                strXslt.Append("       </td> ").Append(Environment.NewLine)
                strXslt.Append("     </tr> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' The panel starts hidden through inline display:none. The Add Folder and Close
                ' links both call toggleVisibility with its id to show or hide it.
                strXslt.Append("   <xsl:template name=""AddFolderPanel""> ").Append(Environment.NewLine)
                strXslt.Append(
                    "     <table id=""[[ekkey]]_addfolderpanel"" class=""addfolderpanel"" style=""display:none;""> ").Append(Environment.NewLine)
                strXslt.Append("       <thead> ").Append(Environment.NewLine)
                strXslt.Append("         <tr> ").Append(Environment.NewLine)
                strXslt.Append("           <th colspan=""2"">Add Folder:</th> ").Append(Environment.NewLine)
                strXslt.Append("         </tr> ").Append(Environment.NewLine)
                strXslt.Append("       </thead> ").Append(Environment.NewLine)
                strXslt.Append("       <tfoot> ").Append(Environment.NewLine)
                strXslt.Append("         <tr> ").Append(Environment.NewLine)
                strXslt.Append("           <th> ").Append(Environment.NewLine)
                ' The Add link calls pdhdlr with 'add'. The folder name and description inputs
                ' below carry ids from the same [[ekkey]] prefix, with the _fName and _fDesc
                ' suffixes.
                strXslt.Append(
                    "             <a title=""Add"" href=""javascript:pdhdlr('add', '[[ekkey]]');"">Add</a> ").Append(Environment.NewLine)
                strXslt.Append(
                    "             <a title=""Close"" href=""javascript:toggleVisibility('[[ekkey]]_addfolderpanel');"">Close</a> ").Append(Environment.NewLine)
                strXslt.Append("           </th> ").Append(Environment.NewLine)
                strXslt.Append("         </tr> ").Append(Environment.NewLine)
                strXslt.Append("       </tfoot> ").Append(Environment.NewLine)
                strXslt.Append("       <tbody> ").Append(Environment.NewLine)
                strXslt.Append("         <tr> ").Append(Environment.NewLine)
                strXslt.Append("           <th>Folder Name:</th> ").Append(Environment.NewLine)
                strXslt.Append("           <td> ").Append(Environment.NewLine)
                strXslt.Append(
                    "             <input type=""text"" id=""[[ekkey]]_fName"" name=""[[ekkey]]_fName""/> ").Append(Environment.NewLine)
                strXslt.Append("           </td> ").Append(Environment.NewLine)
                strXslt.Append("         </tr> ").Append(Environment.NewLine)
                strXslt.Append("         <tr> ").Append(Environment.NewLine)
                strXslt.Append("           <th>Description:</th> ").Append(Environment.NewLine)
                strXslt.Append("           <td> ").Append(Environment.NewLine)
                strXslt.Append(
                    "             <textarea name=""[[ekkey]]_fDesc"" id=""[[ekkey]]_fDesc"" cols=""35"" rows=""4""/> ").Append(Environment.NewLine)
                strXslt.Append("           </td> ").Append(Environment.NewLine)
                strXslt.Append("         </tr> ").Append(Environment.NewLine)
                strXslt.Append("       </tbody> ").Append(Environment.NewLine)
                strXslt.Append("     </table> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' Body lists subfolders first, then items in three type groups in a fixed order.
                ' Items whose TaxonomyItemType is none of '2', '7' or '1' produce no row.
                strXslt.Append("   <xsl:template name=""Body""> ").Append(Environment.NewLine)
                strXslt.Append(
                    "     <table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""5""> ").Append(Environment.NewLine)
                ' Each child folder element becomes the context node for Fldr, so TaxonomyId and
                ' TaxonomyName in that template refer to the child folder, not to the folder being
                ' shown.
                strXslt.Append(
                    "       <xsl:for-each select=""result/TaxonomyData/Taxonomy/TaxonomyData""> ").Append(Environment.NewLine)
                strXslt.Append("         <xsl:call-template name=""Fldr""> ").Append(Environment.NewLine)
                strXslt.Append("           <xsl:with-param name=""Class"" select=""'Folder'""/> ").Append(Environment.NewLine)
                strXslt.Append(
                    "           <xsl:with-param name=""Image"" select=""'[[ekimgpath]]folder.png'""/> ").Append(Environment.NewLine)
                strXslt.Append("         </xsl:call-template> ").Append(Environment.NewLine)
                strXslt.Append("       </xsl:for-each> ").Append(Environment.NewLine)
                ' Rows are grouped by type, not kept in input order. For items typed 1, 2, 7 in
                ' that order, the output order is 2, 7, 1. Within one group the input order is
                ' kept.
                strXslt.Append(
                    "       <xsl:for-each select=""result/TaxonomyData/TaxonomyItems/TaxonomyItemData[child::TaxonomyItemType='2']""> ").Append(Environment.NewLine)
                ' Type '2' items go through Content with Class 'User'. In this layout that Class
                ' value is what turns the link into a profiles.aspx URL.
                strXslt.Append("         <xsl:call-template name=""Content""> ").Append(Environment.NewLine)
                strXslt.Append("           <xsl:with-param name=""Class"" select=""'User'""/> ").Append(Environment.NewLine)
                strXslt.Append("           <xsl:with-param name=""Image"" select=""'[[ekimgpath]]user.png'""/> ").Append(Environment.NewLine)
                strXslt.Append("         </xsl:call-template> ").Append(Environment.NewLine)
                strXslt.Append("       </xsl:for-each> ").Append(Environment.NewLine)
                strXslt.Append(
                    "       <xsl:for-each select=""result/TaxonomyData/TaxonomyItems/TaxonomyItemData[child::TaxonomyItemType='7']""> ").Append(Environment.NewLine)
                ' Type '7' items use the same Content template. Only Class and Image differ, so
                ' their links fall to the '#' branch.
                strXslt.Append("         <xsl:call-template name=""Content""> ").Append(Environment.NewLine)
                strXslt.Append("           <xsl:with-param name=""Class"" select=""'Group'""/> ").Append(Environment.NewLine)
                strXslt.Append("           <xsl:with-param name=""Image"" select=""'[[ekimgpath]]group.png'""/> ").Append(Environment.NewLine)
                strXslt.Append("         </xsl:call-template> ").Append(Environment.NewLine)
                strXslt.Append("       </xsl:for-each> ").Append(Environment.NewLine)
                strXslt.Append(
                    "       <xsl:for-each select=""result/TaxonomyData/TaxonomyItems/TaxonomyItemData[child::TaxonomyItemType='1']""> ").Append(Environment.NewLine)
                ' Type '1' items are also drawn by Content. The Image value keeps the
                ' [[ekimgpath]] token as a prefix, e.g. "[[ekimgpath]]content.png", until that
                ' token is replaced.
                strXslt.Append("         <xsl:call-template name=""Content""> ").Append(Environment.NewLine)
                strXslt.Append(
                    "           <xsl:with-param name=""Class"" select=""'Content'""/> ").Append(Environment.NewLine)
                strXslt.Append(
                    "           <xsl:with-param name=""Image"" select=""'[[ekimgpath]]content.png'""/> ").Append(Environment.NewLine)
                strXslt.Append("         </xsl:call-template> ").Append(Environment.NewLine)
                strXslt.Append("       </xsl:for-each> ").Append(Environment.NewLine)
                strXslt.Append("     </table > ").Append(Environment.NewLine)
                ' A second table follows the listing and is emitted whatever the edit access or
                ' item count. Even with no folders or items, the "See All My Friends" link still
                ' appears.
                strXslt.Append("       <table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""5""> ").Append(Environment.NewLine)
                strXslt.Append("       <tr> ").Append(Environment.NewLine)
                strXslt.Append(
                    "         <td valign=""top"" align=""right"" class=""BlueLinkSmallNormal"" style=""border-bottom: 1px solid #cccccc;           " &
                    " padding-bottom: 12px;""> ").Append(Environment.NewLine)
                strXslt.Append("           <a href=""allfriends.aspx"">See All My Friends</a> ").Append(Environment.NewLine)
                strXslt.Append("         </td> ").Append(Environment.NewLine)
                strXslt.Append("       </tr> ").Append(Environment.NewLine)
                strXslt.Append("     </table> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("    ").Append(Environment.NewLine)
                ' Fldr draws one folder as a table row of up to three cells: an optional checkbox,
                ' the folder image, and the linked title with its description.
                strXslt.Append("     <xsl:template name=""Fldr""> ").Append(Environment.NewLine)
                strXslt.Append("     <xsl:param name=""Class""/> ").Append(Environment.NewLine)
                strXslt.Append("     <xsl:param name=""Image""/> ").Append(Environment.NewLine)
                strXslt.Append("       <tr> ").Append(Environment.NewLine)
                ' The leading slash makes the path start at the document root. This is needed
                ' because the context node here is a folder element, where a relative
                ' result/editaccess would find nothing and always hide the checkbox.
                strXslt.Append(
                    "         <xsl:if test=""/result/editaccess='true'""><td width=""2%"" valign=""top"" align=""right""><input type=""checkbox"" title=""Select To Delete""><xsl:attribute name=""id"">[[ekkey]]_f<xsl:value-of select=""TaxonomyId""/></xsl:attribute></input></td></xsl:if> ").Append(
                    Environment.NewLine)
                strXslt.Append("         <td width=""1%"" valign=""top""> ").Append(Environment.NewLine)
                strXslt.Append(
                    "           <img align=""left""><xsl:attribute name=""src""><xsl:value-of select=""$Image""/></xsl:attribute></img> ").Append(
                    Environment.NewLine)
                strXslt.Append("         </td> ").Append(Environment.NewLine)
                strXslt.Append("         <td valign=""top"" class=""ListName""> ").Append(Environment.NewLine)
                ' The href is a query string only, e.g. "?folder=15" for TaxonomyId 15, so the
                ' browser keeps the current page path and replaces its query.
                strXslt.Append(
                    "           <a title=""Folder""><xsl:attribute name=""href"">?folder=<xsl:value-of select=""TaxonomyId""/></xsl:attribute><span class=""TextBold""><xsl:call-template name=""GetTitle""/></span></a>&#160;<br /><xsl:call-template name=""GetDescription""/> ").Append(
                    Environment.NewLine)
                strXslt.Append("         </td> ").Append(Environment.NewLine)
                strXslt.Append("       </tr> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' Content draws one item row. The Class and Image parameters are the only
                ' difference between the User, Group and Content calls in Body.
                strXslt.Append("   <xsl:template name=""Content""> ").Append(Environment.NewLine)
                strXslt.Append("     <xsl:param name=""Class""/> ").Append(Environment.NewLine)
                strXslt.Append("     <xsl:param name=""Image""/> ").Append(Environment.NewLine)
                strXslt.Append("     <tr> ").Append(Environment.NewLine)
                ' Item checkbox ids join the item id and its type, e.g. "[[ekkey]]_i42_2" for item
                ' 42 of type 2. The "_f" prefix used for folders keeps the two kinds of ids apart.
                strXslt.Append(
                    "       <xsl:if test=""/result/editaccess='true'""><td width=""2%"" valign=""top"" align=""right""><input type=""checkbox"" title=""Select To Delete""><xsl:attribute name=""id"">[[ekkey]]_i<xsl:value-of select=""TaxonomyItemId""/>_<xsl:value-of select=""TaxonomyItemType""/></xsl:attribute></input></td></xsl:if> ").Append(
                    Environment.NewLine)
                strXslt.Append("       <td width=""1%"" valign=""top""> ").Append(Environment.NewLine)
                strXslt.Append(
                    "         <img align=""left""><xsl:attribute name=""src""><xsl:value-of select=""$Image""/></xsl:attribute></img> ").Append(
                    Environment.NewLine)
                strXslt.Append("       </td> ").Append(Environment.NewLine)
                strXslt.Append("       <td valign=""top"" class=""ListName""> ").Append(Environment.NewLine)
                ' Only Class 'User' produces a real link, e.g. "profiles.aspx?user=42". Every
                ' other Class gets "#".
                strXslt.Append(
                    "         <a><xsl:attribute name=""href""><xsl:choose><xsl:when test=""$Class='User'"">profiles.aspx?user=<xsl:value-of select=""TaxonomyItemId""/></xsl:when><xsl:otherwise>#</xsl:otherwise></xsl:choose></xsl:attribute><span class=""TextBold""><xsl:call-template name=""GetTitle""/></span></a>&#160;<br /> ").Append(
                    Environment.NewLine)
                strXslt.Append("       </td> ").Append(Environment.NewLine)
                strXslt.Append("     </tr> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' GetTitle prefers the item title and falls back to the folder name. Items carry
                ' TaxonomyItemTitle and folders carry TaxonomyName, so one template serves both.
                ' With neither present it outputs nothing.
                strXslt.Append("   <xsl:template name=""GetTitle""> ").Append(Environment.NewLine)
                strXslt.Append("     <xsl:choose> ").Append(Environment.NewLine)
                strXslt.Append("       <xsl:when test=""TaxonomyItemTitle""> ").Append(Environment.NewLine)
                ' disable-output-escaping copies the item title's markup characters as written.
                ' The folder-name branch below has no such attribute and is escaped normally.
                strXslt.Append(
                    "         <xsl:value-of select=""TaxonomyItemTitle"" disable-output-escaping=""yes""/> ").Append(Environment.NewLine)
                strXslt.Append("       </xsl:when> ").Append(Environment.NewLine)
                strXslt.Append("       <xsl:when test=""TaxonomyName""> ").Append(Environment.NewLine)
                strXslt.Append(
                    "         <xsl:value-of select=""TaxonomyName""/> ").Append(Environment.NewLine)
                strXslt.Append("       </xsl:when> ").Append(Environment.NewLine)
                strXslt.Append("     </xsl:choose> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' GetDescription follows the same order as GetTitle: item teaser, then folder
                ' description, and empty when neither element exists on the context node.
                strXslt.Append("   <xsl:template name=""GetDescription""> ").Append(Environment.NewLine)
                strXslt.Append("     <xsl:choose> ").Append(Environment.NewLine)
                strXslt.Append("       <xsl:when test=""TaxonomyItemTeaser""> ").Append(Environment.NewLine)
                ' As with the title, only the item teaser is written without escaping. A folder
                ' description is escaped.
                strXslt.Append(
                    "         <xsl:value-of select=""TaxonomyItemTeaser"" disable-output-escaping=""yes""/> ").Append(Environment.NewLine)
                strXslt.Append("       </xsl:when> ").Append(Environment.NewLine)
                strXslt.Append("       <xsl:when test=""TaxonomyDescription""> ").Append(Environment.NewLine)
                strXslt.Append(
                    "         <xsl:value-of select=""TaxonomyDescription""/> ").Append(Environment.NewLine)
                strXslt.Append("       </xsl:when> ").Append(Environment.NewLine)
                strXslt.Append("     </xsl:choose> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' Closing tag of the stylesheet root. Together with the opening append in this
                ' branch it makes the returned text one well-formed XSLT document.
                strXslt.Append(" </xsl:stylesheet> ").Append(Environment.NewLine)
            ' List layout, used for every value other than "flat list". It swaps tables for div,
            ' ul and li elements and changes the folder and item links.
            Case Else
                strXslt.Append(" <xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""> ").Append(Environment.NewLine)
                strXslt.Append("   <xsl:output method=""xml"" version=""1.0"" encoding=""UTF-8"" indent=""yes"" omit-xml-declaration=""yes"" standalone=""no""/> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                strXslt.Append("   <xsl:template match=""/""> ").Append(Environment.NewLine)
                strXslt.Append("     <script type=""text/javascript"" src=""[[ekapppath]]java/personaldirectory.js""/> ").Append(Environment.NewLine)
                strXslt.Append("     <input type=""hidden"" name=""[[ekkey]]_inode"" id=""[[ekkey]]_inode"" value=""[[eknode]]""/> ").Append(Environment.NewLine)
                strXslt.Append("     <input type=""hidden"" name=""ekapppath"" id=""ekapppath"" value=""[[ekapppath]]""/> ").Append(Environment.NewLine)
                ' As in the table layout, the CSS href is resolved now from the application path,
                ' while the script and hidden field keep the [[ekapppath]] token.
                strXslt.Append("     <link rel=""stylesheet"" type=""text/css"" href=""" & Me.RequestInformationRef.ApplicationPath & "csslib/personaldirectory.css""></link> ").Append(
                    Environment.NewLine)
                ' For "workarea" the Header call is left out, so the path label, Add Folder and
                ' Remove links and the add panel never render there, even with edit access. Header
                ' is still defined, just not called. The per-row checkboxes still appear, because
                ' Fldr and Content test editaccess themselves.
                If ("workarea" <> xslt) Then
                    strXslt.Append("     <xsl:call-template name=""Header""/> ").Append(Environment.NewLine)
                End If
                strXslt.Append("     <xsl:call-template name=""Body""/> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' Header in this layout shows the TaxonomyPath text inside a heading and then,
                ' with edit access, the Actions block. Unlike the table layout, no item count is
                ' shown.
                strXslt.Append("   <xsl:template name=""Header""> ").Append(Environment.NewLine)
                strXslt.Append("     <div id=""UserTaxonomyHeader""> ").Append(Environment.NewLine)
                strXslt.Append("       <h3> ").Append(Environment.NewLine)
                ' The label copies the TaxonomyPath value as text. An absent element gives an
                ' empty label, not an error.
                strXslt.Append("         <span class=""Label""><xsl:value-of select=""result/TaxonomyData/TaxonomyPath""/></span> ").Append(Environment.NewLine)
                strXslt.Append("         <span class=""Search""> ").Append(Environment.NewLine)
                strXslt.Append("           <span class=""SearchLabel""><!--Search--></span><!-- ").Append(Environment.NewLine)
                strXslt.Append("           <input type=""text"" id=""UserTaxonomySearch"" title=""Search""/> ").Append(Environment.NewLine)
                strXslt.Append(
                    "           <input type=""button"" id=""UserTaxonomySearchSubmit"" onclick=""alert('You clicked search!');return false;"" value="" Search ""/>--> ").Append(
                    Environment.NewLine)
                strXslt.Append("         </span> ").Append(Environment.NewLine)
                strXslt.Append("       </h3> ").Append(Environment.NewLine)
                strXslt.Append("       <!--xsl:call-template name=""Breadcrumbs""/--> ").Append(Environment.NewLine)
                ' Same root-relative edit-access test as the table layout. It works because Header
                ' is called from the root template, where the context node is the document.
                strXslt.Append(
                    "       <xsl:if test=""result/editaccess='true'""><xsl:call-template name=""Actions""/></xsl:if> ").Append(Environment.NewLine)
                strXslt.Append("     </div> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' Same breadcrumb logic as the table layout: one list item per TaxonomyName in the
                ' whole input, with a separator only between siblings.
                strXslt.Append("   <xsl:template name=""Breadcrumbs""> ").Append(Environment.NewLine)
                strXslt.Append("     <ul id=""UserTaxonomyBreadcrumbs""> ").Append(Environment.NewLine)
                strXslt.Append("       <xsl:for-each select=""//TaxonomyName""> ").Append(Environment.NewLine)
                strXslt.Append("         <li> ").Append(Environment.NewLine)
                strXslt.Append("           <a href=""#"" onclick=""return false;""> ").Append(Environment.NewLine)
                strXslt.Append("             <xsl:attribute name=""title""> ").Append(Environment.NewLine)
                strXslt.Append("               <xsl:value-of select="".""" & "/> ").Append(Environment.NewLine)
                strXslt.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                strXslt.Append("             <xsl:value-of select="".""" & "/> ").Append(Environment.NewLine)
                strXslt.Append("           </a> ").Append(Environment.NewLine)
                strXslt.Append(
                    "           <xsl:if test=""following-sibling::TaxonomyName"">Â»</xsl:if> ").Append(Environment.NewLine)
                strXslt.Append("         </li> ").Append(Environment.NewLine)
                strXslt.Append("       </xsl:for-each> ").Append(Environment.NewLine)
                strXslt.Append("     </ul> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' Actions here is a div with a paragraph of links, since Header in this layout is
                ' a div and not a table.
                strXslt.Append("   <xsl:template name=""Actions""> ").Append(Environment.NewLine)
                strXslt.Append("     <div id=""UserTaxonomyActions""> ").Append(Environment.NewLine)
                strXslt.Append("       <p> ").Append(Environment.NewLine)
                strXslt.Append(
                    "         <a id=""AddFolder"" href=""javascript:toggleVisibility('[[ekkey]]_addfolderpanel');"" title=""Add Folder"">Add Folder</a> ").Append(
                    Environment.NewLine)
                strXslt.Append(
                    "         <a id=""remove"" href=""javascript:pdhdlr('remove', '[[ekkey]]');"" title=""Remove Selected Item(s)"">Remove Selected Item(s)</a> ").Append(Environment.NewLine)
                strXslt.Append("       </p> ").Append(Environment.NewLine)
                ' The panel sits inside the Actions div, so, as in the other layout, it exists
                ' only when edit access is 'true' and Header is called.
                strXslt.Append("       <xsl:call-template name=""AddFolderPanel""/> ").Append(Environment.NewLine)
                strXslt.Append("     </div> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' The panel markup matches the table layout's exactly, including the ids, so the
                ' same script calls drive it in both layouts.
                strXslt.Append("   <xsl:template name=""AddFolderPanel""> ").Append(Environment.NewLine)
                strXslt.Append(
                    "     <table id=""[[ekkey]]_addfolderpanel"" class=""addfolderpanel"" style=""display:none;""> ").Append(Environment.NewLine)
                strXslt.Append("       <thead> ").Append(Environment.NewLine)
                strXslt.Append("         <tr> ").Append(Environment.NewLine)
                strXslt.Append("           <th colspan=""2"">Add Folder:</th> ").Append(Environment.NewLine)
                strXslt.Append("         </tr> ").Append(Environment.NewLine)
                strXslt.Append("       </thead> ").Append(Environment.NewLine)
                strXslt.Append("       <tfoot> ").Append(Environment.NewLine)
                strXslt.Append("         <tr> ").Append(Environment.NewLine)
                strXslt.Append("           <th> ").Append(Environment.NewLine)
                strXslt.Append(
                    "             <a title=""Add"" href=""javascript:pdhdlr('add', '[[ekkey]]');"">Add</a> ").Append(Environment.NewLine)
                strXslt.Append(
                    "             <a title=""Close"" href=""javascript:toggleVisibility('[[ekkey]]_addfolderpanel');"">Close</a> ").Append(Environment.NewLine)
                strXslt.Append("           </th> ").Append(Environment.NewLine)
                strXslt.Append("         </tr> ").Append(Environment.NewLine)
                strXslt.Append("       </tfoot> ").Append(Environment.NewLine)
                strXslt.Append("       <tbody> ").Append(Environment.NewLine)
                strXslt.Append("         <tr> ").Append(Environment.NewLine)
                strXslt.Append("           <th>Folder Name:</th> ").Append(Environment.NewLine)
                strXslt.Append("           <td> ").Append(Environment.NewLine)
                strXslt.Append(
                    "             <input type=""text"" id=""[[ekkey]]_fName"" name=""[[ekkey]]_fName""/> ").Append(Environment.NewLine)
                strXslt.Append("           </td> ").Append(Environment.NewLine)
                strXslt.Append("         </tr> ").Append(Environment.NewLine)
                strXslt.Append("         <tr> ").Append(Environment.NewLine)
                strXslt.Append("           <th>Description:</th> ").Append(Environment.NewLine)
                strXslt.Append("           <td> ").Append(Environment.NewLine)
                strXslt.Append(
                    "             <textarea name=""[[ekkey]]_fDesc"" id=""[[ekkey]]_fDesc"" cols=""35"" rows=""4""/> ").Append(Environment.NewLine)
                strXslt.Append("           </td> ").Append(Environment.NewLine)
                strXslt.Append("         </tr> ").Append(Environment.NewLine)
                strXslt.Append("       </tbody> ").Append(Environment.NewLine)
                strXslt.Append("     </table> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' Body wraps every folder and item in one ul. The order is the same as the table
                ' layout: folders, then types '2', '7' and '1'.
                strXslt.Append("   <xsl:template name=""Body""> ").Append(Environment.NewLine)
                strXslt.Append("     <div id=""UserTaxonomyBody""> ").Append(Environment.NewLine)
                strXslt.Append("       <ul> ").Append(Environment.NewLine)
                ' As in the table layout, each child folder becomes the context node for Fldr, and
                ' the for-each keeps their input order.
                strXslt.Append(
                    "         <xsl:for-each select=""result/TaxonomyData/Taxonomy/TaxonomyData""> ").Append(Environment.NewLine)
                strXslt.Append("           <xsl:call-template name=""Fldr""> ").Append(Environment.NewLine)
                strXslt.Append("             <xsl:with-param name=""Class"" select=""'Folder'""/> ").Append(Environment.NewLine)
                strXslt.Append(
                    "             <xsl:with-param name=""Image"" select=""'[[ekimgpath]]folder.png'""/> ").Append(Environment.NewLine)
                strXslt.Append("           </xsl:call-template> ").Append(Environment.NewLine)
                strXslt.Append("         </xsl:for-each> ").Append(Environment.NewLine)
                strXslt.Append(
                    "         <xsl:for-each select=""result/TaxonomyData/TaxonomyItems/TaxonomyItemData[child::TaxonomyItemType='2']""> ").Append(Environment.NewLine)
                strXslt.Append("           <xsl:call-template name=""Content""> ").Append(Environment.NewLine)
                strXslt.Append("             <xsl:with-param name=""Class"" select=""'User'""/> ").Append(Environment.NewLine)
                strXslt.Append("             <xsl:with-param name=""Image"" select=""'[[ekimgpath]]user.png'""/> ").Append(Environment.NewLine)
                strXslt.Append("           </xsl:call-template> ").Append(Environment.NewLine)
                strXslt.Append("         </xsl:for-each> ").Append(Environment.NewLine)
                strXslt.Append(
                    "         <xsl:for-each select=""result/TaxonomyData/TaxonomyItems/TaxonomyItemData[child::TaxonomyItemType='7']""> ").Append(Environment.NewLine)
                strXslt.Append("           <xsl:call-template name=""Content""> ").Append(Environment.NewLine)
                strXslt.Append("             <xsl:with-param name=""Class"" select=""'Group'""/> ").Append(Environment.NewLine)
                strXslt.Append("             <xsl:with-param name=""Image"" select=""'[[ekimgpath]]group.png'""/> ").Append(Environment.NewLine)
                strXslt.Append("           </xsl:call-template> ").Append(Environment.NewLine)
                strXslt.Append("         </xsl:for-each> ").Append(Environment.NewLine)
                strXslt.Append(
                    "         <xsl:for-each select=""result/TaxonomyData/TaxonomyItems/TaxonomyItemData[child::TaxonomyItemType='1']""> ").Append(Environment.NewLine)
                strXslt.Append("           <xsl:call-template name=""Content""> ").Append(Environment.NewLine)
                strXslt.Append(
                    "             <xsl:with-param name=""Class"" select=""'Content'""/> ").Append(Environment.NewLine)
                strXslt.Append(
                    "             <xsl:with-param name=""Image"" select=""'[[ekimgpath]]content.png'""/> ").Append(Environment.NewLine)
                strXslt.Append("           </xsl:call-template> ").Append(Environment.NewLine)
                strXslt.Append("         </xsl:for-each> ").Append(Environment.NewLine)
                strXslt.Append("       </ul> ").Append(Environment.NewLine)
                strXslt.Append("     </div> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("    ").Append(Environment.NewLine)
                ' In this layout Fldr uses the Class parameter. The {$Class} attribute value
                ' template writes it into the li class, e.g. class="Folder", so CSS can style each
                ' kind of row.
                strXslt.Append("     <xsl:template name=""Fldr""> ").Append(Environment.NewLine)
                strXslt.Append("     <xsl:param name=""Class""/> ").Append(Environment.NewLine)
                strXslt.Append("     <xsl:param name=""Image""/> ").Append(Environment.NewLine)
                strXslt.Append("     <li class=""{$Class}""> ").Append(Environment.NewLine)
                ' The checkbox sits directly in the li, before the image div. The absolute /result
                ' path is needed for the same reason as in the table layout, since the context is
                ' the folder.
                strXslt.Append(
                    "       <xsl:if test=""/result/editaccess='true'""><input type=""checkbox"" title=""Select To Delete""><xsl:attribute name=""id"">[[ekkey]]_f<xsl:value-of select=""TaxonomyId""/></xsl:attribute></input ></xsl:if> ").Append(
                    Environment.NewLine)
                strXslt.Append("       <div> ").Append(Environment.NewLine)
                strXslt.Append(
                    "         <img align=""left""><xsl:attribute name=""src""><xsl:value-of select=""$Image""/></xsl:attribute></img> ").Append(
                    Environment.NewLine)
                strXslt.Append("         <a title=""Folder Name""> ").Append(Environment.NewLine)
                ' The folder link takes its href from the folder's PersistantURL element, not from
                ' a query string. A folder without that element gets an empty href.
                strXslt.Append(
                    "           <xsl:attribute name=""href""><xsl:value-of select=""PersistantURL""/></xsl:attribute> ").Append(Environment.NewLine)
                strXslt.Append("           <xsl:call-template name=""GetTitle""/> ").Append(Environment.NewLine)
                strXslt.Append("         </a> ").Append(Environment.NewLine)
                strXslt.Append("         <span class=""Description""> ").Append(Environment.NewLine)
                strXslt.Append("           <xsl:call-template name=""GetDescription""/> ").Append(Environment.NewLine)
                strXslt.Append("         </span> ").Append(Environment.NewLine)
                strXslt.Append("       </div> ").Append(Environment.NewLine)
                strXslt.Append("     </li> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' Content in this layout matches Fldr in structure, but the li class comes from
                ' the Class argument, e.g. "User", "Group" or "Content".
                strXslt.Append("   <xsl:template name=""Content""> ").Append(Environment.NewLine)
                strXslt.Append("     <xsl:param name=""Class""/> ").Append(Environment.NewLine)
                strXslt.Append("     <xsl:param name=""Image""/> ").Append(Environment.NewLine)
                strXslt.Append("     <li class=""{$Class}""> ").Append(Environment.NewLine)
                ' The checkbox id scheme is the same as in the table layout: the _i prefix, then
                ' the item id and the type joined by an underscore.
                strXslt.Append(
                    "       <xsl:if test=""/result/editaccess='true'""><input type=""checkbox"" title=""Select To Delete""><xsl:attribute name=""id"">[[ekkey]]_i<xsl:value-of select=""TaxonomyItemId""/>_<xsl:value-of select=""TaxonomyItemType""/></xsl:attribute></input ></xsl:if> ").Append(
                    Environment.NewLine)
                strXslt.Append("       <div> ").Append(Environment.NewLine)
                strXslt.Append(
                    "         <img align=""left""><xsl:attribute name=""src""><xsl:value-of select=""$Image""/></xsl:attribute></img> ").Append(
                    Environment.NewLine)
                strXslt.Append("         <a title=""Folder Name""> ").Append(Environment.NewLine)
                ' Every item link in this layout is "#", including users, unlike the table layout,
                ' which links users to their profile.
                strXslt.Append("           <xsl:attribute name=""href"">#</xsl:attribute> ").Append(Environment.NewLine)
                strXslt.Append("           <xsl:call-template name=""GetTitle""/> ").Append(Environment.NewLine)
                strXslt.Append("         </a> ").Append(Environment.NewLine)
                strXslt.Append("         <span class=""Description""> ").Append(Environment.NewLine)
                strXslt.Append("           <xsl:call-template name=""GetDescription""/> ").Append(Environment.NewLine)
                strXslt.Append("         </span> ").Append(Environment.NewLine)
                strXslt.Append("       </div> ").Append(Environment.NewLine)
                strXslt.Append("     </li> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' Same title choice as the table layout: the unescaped item title first, otherwise
                ' the escaped folder name.
                strXslt.Append("   <xsl:template name=""GetTitle""> ").Append(Environment.NewLine)
                strXslt.Append("     <xsl:choose> ").Append(Environment.NewLine)
                strXslt.Append("       <xsl:when test=""TaxonomyItemTitle""> ").Append(Environment.NewLine)
                strXslt.Append(
                    "         <xsl:value-of select=""TaxonomyItemTitle"" disable-output-escaping=""yes""/> ").Append(Environment.NewLine)
                strXslt.Append("       </xsl:when> ").Append(Environment.NewLine)
                strXslt.Append("       <xsl:when test=""TaxonomyName""> ").Append(Environment.NewLine)
                strXslt.Append(
                    "         <xsl:value-of select=""TaxonomyName""/> ").Append(Environment.NewLine)
                strXslt.Append("       </xsl:when> ").Append(Environment.NewLine)
                strXslt.Append("     </xsl:choose> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' Same description choice as the table layout: the unescaped teaser first,
                ' otherwise the escaped folder description.
                strXslt.Append("   <xsl:template name=""GetDescription""> ").Append(Environment.NewLine)
                strXslt.Append("     <xsl:choose> ").Append(Environment.NewLine)
                strXslt.Append("       <xsl:when test=""TaxonomyItemTeaser""> ").Append(Environment.NewLine)
                strXslt.Append(
                    "         <xsl:value-of select=""TaxonomyItemTeaser"" disable-output-escaping=""yes""/> ").Append(Environment.NewLine)
                strXslt.Append("       </xsl:when> ").Append(Environment.NewLine)
                strXslt.Append("       <xsl:when test=""TaxonomyDescription""> ").Append(Environment.NewLine)
                strXslt.Append(
                    "         <xsl:value-of select=""TaxonomyDescription""/> ").Append(Environment.NewLine)
                strXslt.Append("       </xsl:when> ").Append(Environment.NewLine)
                strXslt.Append("     </xsl:choose> ").Append(Environment.NewLine)
                strXslt.Append("   </xsl:template> ").Append(Environment.NewLine)
                strXslt.Append("  ").Append(Environment.NewLine)
                ' Closes the list-layout stylesheet. Exactly one of the two branches runs, so the
                ' builder holds one stylesheet root.
                strXslt.Append(" </xsl:stylesheet> ").Append(Environment.NewLine)
        End Select
        ' The builder's text is the only output. Nothing here parses or compiles it, so a
        ' malformed fragment would show up only when the text is loaded as a stylesheet.
        Return (strXslt.ToString())
    End Function
#End Region

#End Region

End Class
