Partial Public Class ContentAPI
    Inherits CommonApi

#Region " Members "

#End Region

#Region " Methods "

#Region "Jallavik Methods"
    ''' <summary>
    ''' Produces the XSLT for a highly configurable rating system.
    ''' </summary>
    Private Function ContentRatingXSLT(ByVal contentID As Long, ByVal scUniqueID As String, ByVal xslt As String, ByVal Moderate As Boolean, ByVal ListMode As Integer) As String
        ' Builds the stylesheet as plain text, one Append per line. contentID, scUniqueID and the
        ' path properties are copied into the text now, not read by the stylesheet at transform
        ' time, so a built stylesheet belongs to one content item and one control. Everything
        ' inserted must keep the stylesheet well formed. scUniqueID and the paths must not contain
        ' a double quote, a less-than sign or an ampersand. They must not contain an apostrophe
        ' either, because scUniqueID sits inside JavaScript string literals in the handlers.
        ' Attribute values on literal result elements are attribute value templates, so a brace in
        ' any of them is read as an XPath expression.
        Dim retStr As New Text.StringBuilder
        ' String.ToLower uses the current culture, so under a culture with different casing rules,
        ' such as Turkish, an upper-case name like "REVIEW LIST" lowers to different letters and
        ' falls through to Case Else. Apart from case the match is exact, with no trimming, so a
        ' name with a stray space also lands in Case Else. A Nothing xslt throws
        ' NullReferenceException here before anything is built.
        Select Case xslt.ToLower
            ' Only this mode reads result/items, one entry per review. The other modes read the
            ' single result/general element.
            Case "review list"
                'DEPRECATED: This is here for backward compatibility, the only way to use this is to save and existing configuration as ratingxslt with this string in the name field
                retStr.Append("  <xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""> ").Append(Environment.NewLine)
                ' The indentation and line breaks appended throughout are whitespace-only text
                ' between stylesheet tags. XSLT strips that text, so the layout of these strings
                ' never reaches the page. Text next to other characters, such as a space after
                ' &#160;, is kept.
                retStr.Append("    <xsl:template match=""/""> ").Append(Environment.NewLine)
                ' In this mode the template writes nothing but the table: no script element, no
                ' hidden inputs and no event handlers, so the output only displays reviews. Of the
                ' values it could read, this mode uses only ListMode and AppPath. It never touches
                ' contentID, scUniqueID, ApplicationPath or AppImgPath.
                retStr.Append("   ").Append(Environment.NewLine)
                ' The table spans the full width with no border. Most rows have one cell. When
                ' ListMode is 2, the status row gains a second cell while the header and spacer
                ' rows keep one.
                retStr.Append("      <table border=""0"" width=""100%""> ").Append(Environment.NewLine)
                retStr.Append("        <tr> ").Append(Environment.NewLine)
                ' Here the context node is still the document root, so the leading slash makes no
                ' difference; it only matters inside the for-each below. The header row is written
                ' once, outside the loop, with its label in bold.
                retStr.Append("          <td align=""left""><b><xsl:value-of select=""/result/resourceStrings/stringReviews""/></b></td> ").Append(Environment.NewLine)
                retStr.Append("        </tr> ").Append(Environment.NewLine)
                ' Inside the for-each the context node is each item, so rating, state, userid and
                ' review are read from the item. The resource strings need the leading slash to
                ' reach the document root. When result/items holds no item, the loop writes
                ' nothing and only the header row remains.
                retStr.Append("        <xsl:for-each select=""result/items/item""> ").Append(Environment.NewLine)
                ' Each item starts with a spacer row whose only content is a non-breaking space.
                ' This leaves a blank line between the header and the first review, and between
                ' one review and the next.
                retStr.Append("          <tr> ").Append(Environment.NewLine)
                ' Uses &#160; rather than a named HTML entity because the stylesheet is parsed as
                ' XML, where only the five predefined entities exist. A named entity such as nbsp
                ' would stop the stylesheet from loading.
                retStr.Append("            <td>&#160;</td> ").Append(Environment.NewLine)
                retStr.Append("          </tr> ").Append(Environment.NewLine)
                ' The status row is written for every item. When ListMode is not 2 and state is
                ' neither 0 nor 2, it holds a single empty cell.
                retStr.Append("          <tr> ").Append(Environment.NewLine)
                ' When ListMode is 2 the row gets an extra first cell linking the title to
                ' contentquicklink. Any other value, including 0 and 1, leaves only the status
                ' cell.
                If ListMode = 2 Then
                    ' The anchor's href comes from xsl:attribute, added before the title text,
                    ' since an attribute cannot be added once content has been written to the
                    ' element. Both contentquicklink and contenttitle are read from the current
                    ' item, so each review can link to a different content item. A missing
                    ' contentquicklink gives an empty href, and a missing contenttitle gives empty
                    ' link text.
                    retStr.Append("            <td align=""left""><a><xsl:attribute name=""href""><xsl:value-of select=""contentquicklink""/></xsl:attribute><xsl:value-of select=""contenttitle""/></a></td> ").Append(Environment.NewLine)
                End If
                ' The status cell itself is written on every item; only what goes inside it
                ' depends on state.
                retStr.Append("            <td align=""left""> ").Append(Environment.NewLine)
                ' The tab characters built into these strings are whitespace too. They are
                ' stripped along with the spaces and line breaks and never change the output.
                retStr.Append("  " & vbTab & vbTab & "<xsl:choose> ").Append(Environment.NewLine)
                ' A state of 0 shows the pending label and a state of 2 the rejected label. Any
                ' other state, or a missing one, leaves the cell blank.
                retStr.Append("                 " & vbTab & vbTab & "<xsl:when test=""state=0""> ").Append(Environment.NewLine)
                ' The pending label is red but not bold, and is preceded by a non-breaking space.
                retStr.Append("  " & vbTab & vbTab & vbTab & "&#160;<font color=""red""><xsl:value-of select=""/result/resourceStrings/stringPendingApproval""/></font> ").Append(Environment.NewLine)
                retStr.Append("  " & vbTab & vbTab & vbTab & "</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                    <xsl:when test=""state=2""> ").Append(Environment.NewLine)
                ' The rejected label is wrapped in b inside the red font, so it is bold as well as
                ' red, unlike the pending label.
                retStr.Append("        &#160;<font color=""red""><b><xsl:value-of select=""/result/resourceStrings/stringRejected""/></b></font> ").Append(Environment.NewLine)
                retStr.Append("        </xsl:when> ").Append(Environment.NewLine)
                retStr.Append("  " & vbTab & vbTab & "</xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  " & vbTab & "</td></tr> ").Append(Environment.NewLine)
                ' The stars get a row and cell of their own, under the status row and above the
                ' attribution.
                retStr.Append("            <tr><td align=""left""> ").Append(Environment.NewLine)
                ' Ten images draw half stars on a 0 to 10 scale. Odd ids use the left-half icons,
                ' even ids the right-half ones, and image n is filled when rating is above n minus
                ' 1. A rating of 7 fills ri1 through ri7: three whole stars and the left half of
                ' the fourth. A rating that is missing or not a number fails both tests and gives
                ' an empty src.
                retStr.Append("              <img id=""ri1"" alt=""""> ").Append(Environment.NewLine)
                ' Each src is produced by xsl:attribute so that a choose can pick the file at
                ' transform time. An attribute value template in a literal src could hold an
                ' expression but not a choose.
                retStr.Append("                <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("                  <xsl:choose> ").Append(Environment.NewLine)
                ' AppPath is joined to images/ui/icons with no separator, so it must end in a
                ' slash. This list draws png icons from that folder, while the other modes use gif
                ' files under AppImgPath. A raw less-than is not allowed in an XML attribute
                ' value, so "&lt;" is required in these tests; "&gt;" is escaped too, though XML
                ' would accept it raw.
                retStr.Append("                    <xsl:when test=""rating&gt;0"">" & AppPath & "images/ui/icons/starLeft.png</xsl:when> ").Append(Environment.NewLine)
                ' The filled test comes first and takes every rating above 0, so this empty test
                ' only decides ratings of 0 or below. A rating of 0.5 is above 0, so ri1 shows
                ' starLeft and the first half star looks filled.
                retStr.Append("                    <xsl:when test=""rating&lt;1"">" & AppPath & "images/ui/icons/starEmptyLeft.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                  </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("              </img> ").Append(Environment.NewLine)
                retStr.Append("              <img id=""ri2"" alt=""""> ").Append(Environment.NewLine)
                retStr.Append("                <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("                  <xsl:choose> ").Append(Environment.NewLine)
                ' A rating of exactly 1 fails the test above 1 and meets the less-than-2 test. So
                ' ri2 shows starEmptyRight and the row reads as half a star.
                retStr.Append("                    <xsl:when test=""rating&gt;1"">" & AppPath & "images/ui/icons/starRight.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                    <xsl:when test=""rating&lt;2"">" & AppPath & "images/ui/icons/starEmptyRight.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                  </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("              </img> ").Append(Environment.NewLine)
                retStr.Append("              <img id=""ri3"" alt=""""> ").Append(Environment.NewLine)
                retStr.Append("                <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("                  <xsl:choose> ").Append(Environment.NewLine)
                ' From here the pattern repeats: each image raises both thresholds by one and
                ' alternates left and right icons. A rating of 2 fills ri1 and ri2, one whole
                ' star, and leaves ri3 empty.
                retStr.Append("                    <xsl:when test=""rating&gt;2"">" & AppPath & "images/ui/icons/starLeft.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                    <xsl:when test=""rating&lt;3"">" & AppPath & "images/ui/icons/starEmptyLeft.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                  </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("              </img> ").Append(Environment.NewLine)
                retStr.Append("              <img id=""ri4"" alt=""""> ").Append(Environment.NewLine)
                retStr.Append("                <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("                  <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                    <xsl:when test=""rating&gt;3"">" & AppPath & "images/ui/icons/starRight.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                    <xsl:when test=""rating&lt;4"">" & AppPath & "images/ui/icons/starEmptyRight.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                  </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("              </img> ").Append(Environment.NewLine)
                retStr.Append("              <img id=""ri5"" alt=""""> ").Append(Environment.NewLine)
                retStr.Append("                <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("                  <xsl:choose> ").Append(Environment.NewLine)
                ' A rating of 5 fills ri5, the left half of the third star, and leaves ri6 empty,
                ' so the row reads two and a half stars.
                retStr.Append("                    <xsl:when test=""rating&gt;4"">" & AppPath & "images/ui/icons/starLeft.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                    <xsl:when test=""rating&lt;5"">" & AppPath & "images/ui/icons/starEmptyLeft.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                  </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("              </img> ").Append(Environment.NewLine)
                retStr.Append("              <img id=""ri6"" alt=""""> ").Append(Environment.NewLine)
                retStr.Append("                <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("                  <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                    <xsl:when test=""rating&gt;5"">" & AppPath & "images/ui/icons/starRight.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                    <xsl:when test=""rating&lt;6"">" & AppPath & "images/ui/icons/starEmptyRight.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                  </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("              </img> ").Append(Environment.NewLine)
                retStr.Append("              <img id=""ri7"" alt=""""> ").Append(Environment.NewLine)
                retStr.Append("                <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("                  <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                    <xsl:when test=""rating&gt;6"">" & AppPath & "images/ui/icons/starLeft.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                    <xsl:when test=""rating&lt;7"">" & AppPath & "images/ui/icons/starEmptyLeft.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                  </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("              </img> ").Append(Environment.NewLine)
                retStr.Append("              <img id=""ri8"" alt=""""> ").Append(Environment.NewLine)
                retStr.Append("                <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("                  <xsl:choose> ").Append(Environment.NewLine)
                ' A rating of 7.5 passes the test above 7 and fills ri8 as well, so a fractional
                ' rating rounds up to the next half star. A rating of 7.5 shows as four whole
                ' stars.
                retStr.Append("                    <xsl:when test=""rating&gt;7"">" & AppPath & "images/ui/icons/starRight.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                    <xsl:when test=""rating&lt;8"">" & AppPath & "images/ui/icons/starEmptyRight.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                  </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("              </img> ").Append(Environment.NewLine)
                retStr.Append("              <img id=""ri9"" alt=""""> ").Append(Environment.NewLine)
                retStr.Append("                <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("                  <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                    <xsl:when test=""rating&gt;8"">" & AppPath & "images/ui/icons/starLeft.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                    <xsl:when test=""rating&lt;9"">" & AppPath & "images/ui/icons/starEmptyLeft.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                  </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("              </img> ").Append(Environment.NewLine)
                retStr.Append("              <img id=""ri10"" alt=""""> ").Append(Environment.NewLine)
                retStr.Append("                <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("                  <xsl:choose> ").Append(Environment.NewLine)
                ' Only a rating above 9 fills this last half; a rating of 9 shows four and a half
                ' stars. A rating above 10 passes every filled test and shows all ten halves,
                ' since nothing caps the value.
                retStr.Append("                    <xsl:when test=""rating&gt;9"">" & AppPath & "images/ui/icons/starRight.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                    <xsl:when test=""rating&lt;10"">" & AppPath & "images/ui/icons/starEmptyRight.png</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                  </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("              </img> ").Append(Environment.NewLine)
                retStr.Append("            </td> ").Append(Environment.NewLine)
                retStr.Append("          </tr> ").Append(Environment.NewLine)
                retStr.Append("          <tr> ").Append(Environment.NewLine)
                ' The attribution and the review text share this one cell, separated by a br.
                retStr.Append("            <td align=""left""> ").Append(Environment.NewLine)
                ' xsl:text keeps the single space between the label and the name. A bare space
                ' between the two elements would be whitespace-only and stripped, running the
                ' words together.
                retStr.Append("                  <xsl:value-of select=""/result/resourceStrings/stringBy""/><xsl:text> </xsl:text><xsl:choose> ").Append(Environment.NewLine)
                ' userid is compared as a number, so a missing, empty or zero userid shows the
                ' anonymous label instead of a display name.
                retStr.Append("                    <xsl:when test=""userid&gt;0""><xsl:value-of select=""userdisplayname""/></xsl:when> ").Append(Environment.NewLine)
                ' userdisplayname is read only when userid is positive. An item that has a display
                ' name but a userid of 0, or none, still shows the anonymous label.
                retStr.Append("                    <xsl:otherwise><xsl:value-of select=""/result/resourceStrings/stringAnon""/></xsl:otherwise> ").Append(Environment.NewLine)
                retStr.Append("                  </xsl:choose> ").Append(Environment.NewLine)
                ' The br moves the review body onto its own line under the attribution.
                retStr.Append("              <br/> ").Append(Environment.NewLine)
                ' value-of writes the review as a text node, so markup typed into a review is not
                ' emitted as elements.
                retStr.Append("              <xsl:value-of select=""review""/> ").Append(Environment.NewLine)
                retStr.Append("            </td> ").Append(Environment.NewLine)
                retStr.Append("          </tr> ").Append(Environment.NewLine)
                ' Each pass writes four rows for the item: spacer, status, stars, then attribution
                ' and review. The for-each has no xsl:sort, so reviews appear in the order of the
                ' item elements in result/items.
                retStr.Append("        </xsl:for-each> ").Append(Environment.NewLine)
                retStr.Append("      </table> ").Append(Environment.NewLine)
                retStr.Append("    </xsl:template> ").Append(Environment.NewLine)
                ' The review list stylesheet ends with its single template. Nothing in it reads
                ' result/general, which every other mode reads.
                retStr.Append("  </xsl:stylesheet> ").Append(Environment.NewLine)
            ' Form mode: the rating and review go to the server through the submit button. Unlike
            ' the AJAX modes, it writes _rating, _ratingid, _wasSubmitted and a review textarea.
            Case "5 stars"
                ' None of the stylesheets built here has an xsl:output element, so how the result
                ' is serialized is left to the processor's defaults.
                retStr.Append("  <xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""> ").Append(Environment.NewLine)
                ' This root template is the only template in the stylesheet. Relative paths such
                ' as result/general are read from the root, so they find data only when the
                ' document element is named result.
                retStr.Append("   <xsl:template match=""/""> ").Append(Environment.NewLine)
                retStr.Append("  ").Append(Environment.NewLine)
                ' ApplicationPath is joined to "java/" with no separator, so it must end in a
                ' slash. The same value goes into ekapppath below.
                retStr.Append(" <script type=""text/javascript"" src=""" & ApplicationPath & "java/rating5star.js""></script> ").Append(Environment.NewLine)
                retStr.Append("      ").Append(Environment.NewLine)
                ' The value comes from xsl:attribute, which must be the first thing added to the
                ' input. Any text or child element output before it is an error in XSLT 1.0. The
                ' line breaks between these tags do not count, because whitespace-only text is
                ' stripped from the stylesheet.
                retStr.Append("     <input type=""hidden"" name=""" & scUniqueID & "ekrelected"" id=""" & scUniqueID & "ekrelected""> ").Append(Environment.NewLine)
                retStr.Append("       <xsl:attribute name=""value""> ").Append(Environment.NewLine)
                retStr.Append("         <xsl:choose> ").Append(Environment.NewLine)
                ' rated is compared with the string '1', so only the exact text 1, with no
                ' surrounding whitespace, selects the user's own rating. Any other value,
                ' including a missing rated element, seeds ekrelected with 0.
                retStr.Append("           <xsl:when test=""result/general/rated='1'""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:value-of select=""result/general/myrating""/> ").Append(Environment.NewLine)
                retStr.Append("           </xsl:when> ").Append(Environment.NewLine)
                retStr.Append("           <xsl:otherwise> ").Append(Environment.NewLine)
                ' This text node holds the 0 together with the spaces and line breaks around it.
                ' Because it is not whitespace-only, the processor keeps all of it, so the hidden
                ' value is a padded 0 rather than the bare text "0". The myrating branch above
                ' writes its value with no padding.
                retStr.Append("             0 ").Append(Environment.NewLine)
                retStr.Append("           </xsl:otherwise> ").Append(Environment.NewLine)
                retStr.Append("         </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("       </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("     </input> ").Append(Environment.NewLine)
                ' contentID comes from the parameter, not from the transformed XML, so the
                ' stylesheet must be built for the same content item the data describes.
                retStr.Append("     <input type=""hidden"" name=""" & scUniqueID & "ekcontentid"" id=""" & scUniqueID & "ekcontentid"" value=""" & contentID & """ /> ").Append(Environment.NewLine)
                ' _rating always takes myrating, whatever rated says, so it is empty when myrating
                ' is missing. ekrelected above uses myrating only when rated is '1'.
                retStr.Append("     <input type=""hidden"" name=""" & scUniqueID & "_rating"" id=""" & scUniqueID & "_rating""><xsl:attribute name=""value""> ").Append(Environment.NewLine)
                ' The whitespace around this value-of is whitespace-only text and is stripped, so
                ' _rating holds the text of myrating exactly, with no padding.
                retStr.Append("         <xsl:value-of select=""result/general/myrating""/> ").Append(Environment.NewLine)
                retStr.Append("       </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("     </input> ").Append(Environment.NewLine)
                ' _ratingid is filled from ratingid in the same way. When ratingid is missing, the
                ' input is still written, with an empty value.
                retStr.Append("     <input type=""hidden"" name=""" & scUniqueID & "_ratingid"" id=""" & scUniqueID & "_ratingid""> ").Append(Environment.NewLine)
                retStr.Append("       <xsl:attribute name=""value""> ").Append(Environment.NewLine)
                retStr.Append("         <xsl:value-of select=""result/general/ratingid""/> ").Append(Environment.NewLine)
                retStr.Append("       </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("     </input> ").Append(Environment.NewLine)
                ' ekkey, ekapppath and ekimgpath use the same fixed id in every widget, while the
                ' other fields carry the scUniqueID prefix. ekkey holds scUniqueID itself.
                retStr.Append("     <input type=""hidden"" name=""ekkey"" id=""ekkey"" value=""" & scUniqueID & """ /> ").Append(Environment.NewLine)
                ' ekapppath holds the same ApplicationPath that was joined to the script src
                ' above.
                retStr.Append("     <input type=""hidden"" name=""ekapppath"" id=""ekapppath"" value=""" & ApplicationPath & """ /> ").Append(Environment.NewLine)
                ' ekimgpath holds AppImgPath, the same prefix that is joined to every star file
                ' name in this stylesheet.
                retStr.Append("     <input type=""hidden"" name=""ekimgpath"" id=""ekimgpath"" value=""" & AppImgPath & """ /> ").Append(Environment.NewLine)
                ' _wasSubmitted is always written empty; this method never puts a value in it.
                retStr.Append("     <input type=""hidden"" name=""" & scUniqueID & "_wasSubmitted"" id=""" & scUniqueID & "_wasSubmitted"" value="""" /> ").Append(Environment.NewLine)
                ' The choose wraps all the visible output of this mode; only the script and the
                ' hidden inputs above sit outside it.
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                ' userrated is compared with the number 1, so XPath converts the text first, and "
                ' 1" or "1.0" also match, unlike the string tests on rated. When it matches, the
                ' accepted message replaces the whole table, so no stars, textarea or buttons are
                ' written. The hidden fields above are emitted either way.
                retStr.Append("     <xsl:when test=""result/general/userrated=1""> ").Append(Environment.NewLine)
                ' The accepted message is written as bare text, not inside any element.
                retStr.Append("       <xsl:value-of select=""/result/resourceStrings/stringYourReviewAccepted""/> ").Append(Environment.NewLine)
                retStr.Append("     </xsl:when> ").Append(Environment.NewLine)
                retStr.Append("     <xsl:otherwise> ").Append(Environment.NewLine)
                ' The form table has two rows: the rating label with the stars, then the review
                ' label with the textarea and buttons.
                retStr.Append("     <table width=""100%""> ").Append(Environment.NewLine)
                retStr.Append("       <tr> ").Append(Environment.NewLine)
                ' This blank first cell spans both rows, so the label and content columns of the
                ' two rows start one cell in from the left edge.
                retStr.Append("         <td rowspan=""2"">&#160;</td> ").Append(Environment.NewLine)
                ' The label column is fixed at 108 and the content column at 1254. The second row
                ' repeats both widths, so the two rows line up.
                retStr.Append("         <td width=""108""> ").Append(Environment.NewLine)
                ' The colon is literal text after the resource string, so it follows the label
                ' whatever language stringYourRating holds.
                retStr.Append("           <b><xsl:value-of select=""/result/resourceStrings/stringYourRating""/>:</b> ").Append(Environment.NewLine)
                retStr.Append("         </td> ").Append(Environment.NewLine)
                retStr.Append("         <td width=""1254""> ").Append(Environment.NewLine)
                ' Five images stand for whole stars on a 0 to 10 scale, two units per star, which
                ' is why the ids and the index passed to rhdlr run 2, 4, 6, 8, 10. Image n is
                ' filled when the value is above n minus 2, so odd values round up. A myrating of
                ' 3 fills ri2 and ri4, two stars. An average of 7 fills ri2 through ri8, four
                ' stars.
                retStr.Append("           <img id=""" & scUniqueID & "ri2"" alt="""" onclick=""rhdlr('" & scUniqueID & "',2,'select');"" onmouseover=""rhdlr('" & scUniqueID & "',2,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',2,'out');""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("               <xsl:choose> ").Append(Environment.NewLine)
                ' Order inside each choose matters because the tests overlap and the first true
                ' one wins. For this image a myrating of 1 passes both "&gt;0" and "&lt;2". In
                ' this order it shows star_s; with the tests swapped it would show star_e. A value
                ' that is missing or not a number fails every test, and with no otherwise the src
                ' comes out empty.
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;0"">" & AppImgPath & "star_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;2"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                ' The _s icons show the user's own rating and the _f icons the average. Which set
                ' is used depends only on rated, so once rated is '1' the stars never reflect the
                ' average.
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&gt;0"">" & AppImgPath & "star_f.gif</xsl:when> ").Append(Environment.NewLine)
                ' When rated is missing, or holds anything but the exact text '0' or '1', all four
                ' tests fail. With no otherwise, this image then gets an empty src.
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&lt;2"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("               </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("           </img> ").Append(Environment.NewLine)
                ' Every image sends its own value to rhdlr on click, mouse over and mouse out,
                ' together with scUniqueID, so each call names both the widget and the star.
                retStr.Append("           <img id=""" & scUniqueID & "ri4"" alt="""" onclick=""rhdlr('" & scUniqueID & "',4,'select');"" onmouseover=""rhdlr('" & scUniqueID & "',4,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',4,'out');""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("               <xsl:choose> ").Append(Environment.NewLine)
                ' A myrating of 3 passes the test above 2 and shows star_s here. A myrating of 2
                ' fails it, meets the less-than-4 test and shows star_e, so 2 reads as one star.
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;2"">" & AppImgPath & "star_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;4"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                ' The average is not rounded before testing. An average of 2.5 passes the test
                ' above 2, so this second star is filled and 2.5 reads as two stars.
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&gt;2"">" & AppImgPath & "star_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&lt;4"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("               </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("           </img> ").Append(Environment.NewLine)
                retStr.Append("           <img id=""" & scUniqueID & "ri6"" alt="""" onclick=""rhdlr('" & scUniqueID & "',6,'select');"" onmouseover=""rhdlr('" & scUniqueID & "',6,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',6,'out');""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("               <xsl:choose> ").Append(Environment.NewLine)
                ' A myrating of 5 passes the test above 4 and fills this third star, so 5 shows as
                ' three stars.
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;4"">" & AppImgPath & "star_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;6"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&gt;4"">" & AppImgPath & "star_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&lt;6"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("               </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("           </img> ").Append(Environment.NewLine)
                retStr.Append("           <img id=""" & scUniqueID & "ri8"" alt="""" onclick=""rhdlr('" & scUniqueID & "',8,'select');"" onmouseover=""rhdlr('" & scUniqueID & "',8,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',8,'out');""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("               <xsl:choose> ").Append(Environment.NewLine)
                ' A myrating of 6 stops at this star. It is not above 6, so it meets the
                ' less-than-8 test, ri8 shows star_e and three stars remain filled.
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;6"">" & AppImgPath & "star_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;8"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&gt;6"">" & AppImgPath & "star_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&lt;8"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("               </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("           </img> ").Append(Environment.NewLine)
                ' A myrating of 9 or 10 fills this fifth star; 8 or less leaves it empty.
                retStr.Append("           <img id=""" & scUniqueID & "ri10"" alt="""" onclick=""rhdlr('" & scUniqueID & "',10,'select');"" onmouseover=""rhdlr('" & scUniqueID & "',10,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',10,'out');""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("               <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;8"">" & AppImgPath & "star_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;10"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                ' An average just over 8, such as 8.1, passes this test and fills all five stars.
                ' An average of exactly 8 leaves the fifth star empty.
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&gt;8"">" & AppImgPath & "star_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&lt;10"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("               </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("           </img> ").Append(Environment.NewLine)
                retStr.Append("         </td> ").Append(Environment.NewLine)
                retStr.Append("       </tr> ").Append(Environment.NewLine)
                retStr.Append("       <tr> ").Append(Environment.NewLine)
                ' valign top keeps the review label level with the top of the ten-row textarea
                ' beside it.
                retStr.Append("         <td width=""108"" valign=""top""> ").Append(Environment.NewLine)
                retStr.Append("           <b><xsl:value-of select=""/result/resourceStrings/stringYourReview""/>:</b> ").Append(Environment.NewLine)
                retStr.Append("         </td> ").Append(Environment.NewLine)
                retStr.Append("         <td width=""1254""> ").Append(Environment.NewLine)
                ' The textarea is prefilled with the stored review, written as text rather than
                ' markup.
                retStr.Append("           <textarea rows=""10"" cols=""51"" id=""" & scUniqueID & "_actualValue"" name=""" & scUniqueID & "_actualValue""><xsl:value-of select=""result/general/review""/></textarea> ").Append(Environment.NewLine)
                retStr.Append("           <br/> ").Append(Environment.NewLine)
                ' The terms block is written as an XML comment inside the stylesheet. The XSLT
                ' processor drops stylesheet comments, so none of it reaches the page, not even as
                ' an HTML comment. Enabling it means deleting the opening and closing markers from
                ' these appended strings. While it stays a comment, scUniqueID is written inside
                ' it. XML forbids two hyphens in a row inside a comment, so a scUniqueID
                ' containing "--" makes the whole stylesheet fail to load.
                retStr.Append("           <!-- uncomment out these lines if you want to add a terms and conditions that needs to be accepted." & vbTab & " ").Append(Environment.NewLine)
                ' The checkbox in the commented block follows the same scUniqueID naming as the
                ' live fields, so enabling the block gives each widget its own _agree box.
                retStr.Append("           <input type=""checkbox"" id=""" & scUniqueID & "_agree"" name=""" & scUniqueID & "_agree"" />&#160;I agree to the following: ").Append(Environment.NewLine)
                retStr.Append("         <p style=""text-indent:30px;""> ").Append(Environment.NewLine)
                retStr.Append("           lorem ipsum aventura lorem ipsum lorem ipsum aventura lorem ipsum lorem ipsum aventura ").Append(Environment.NewLine)
                retStr.Append("           lorem ipsum lorem ipsum aventura lorem ipsum lorem ipsum aventura lorem ipsum ").Append(Environment.NewLine)
                retStr.Append("         </p> ").Append(Environment.NewLine)
                retStr.Append("         &#160;&#160; ").Append(Environment.NewLine)
                retStr.Append("           --> ").Append(Environment.NewLine)
                ' Returning the result of ValidateReviewForm from onclick lets it cancel the
                ' submit by returning false. The Clear button returns false itself, so its click
                ' has no default action.
                retStr.Append("           <input type=""submit"" onclick=""javascript:return ValidateReviewForm('" & scUniqueID & "');"" ><xsl:attribute name=""value""><xsl:value-of select=""/result/resourceStrings/stringSubmit""/></xsl:attribute></input>&#160;&#160;<input type=""button"" onclick=""javascript:ClearReviewForm('" & scUniqueID & "'); return false;"" ><xsl:attribute name=""value""><xsl:value-of select=""/result/resourceStrings/stringClear""/></xsl:attribute></input> ").Append(Environment.NewLine)
                retStr.Append("         </td> ").Append(Environment.NewLine)
                retStr.Append("       </tr> ").Append(Environment.NewLine)
                retStr.Append("     </table> ").Append(Environment.NewLine)
                retStr.Append("       </xsl:otherwise> ").Append(Environment.NewLine)
                retStr.Append("     </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("      ").Append(Environment.NewLine)
                retStr.Append("   </xsl:template> ").Append(Environment.NewLine)
                retStr.Append(" </xsl:stylesheet> ").Append(Environment.NewLine)
            Case "5 stars with increments" 'filled star half or quarter steps
                ' Same hidden fields, ids and form as "5 stars", but with ten half-star images and
                ' rating5starinc.js.
                retStr.Append(" <xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">  ").Append(Environment.NewLine)
                retStr.Append("   <xsl:template match=""/""> ").Append(Environment.NewLine)
                retStr.Append("  ").Append(Environment.NewLine)
                ' This is the same script file that the Case Else widget loads. There the images
                ' pass 'click'; here they pass 'select'.
                retStr.Append(" <script type=""text/javascript"" src=""" & ApplicationPath & "java/rating5starinc.js""></script> ").Append(Environment.NewLine)
                retStr.Append("  ").Append(Environment.NewLine)
                retStr.Append("     <input type=""hidden"" name=""" & scUniqueID & "ekrelected"" id=""" & scUniqueID & "ekrelected""> ").Append(Environment.NewLine)
                retStr.Append("       <xsl:attribute name=""value""> ").Append(Environment.NewLine)
                retStr.Append("         <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("           <xsl:when test=""result/general/rated='1'""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:value-of select=""result/general/myrating""/> ").Append(Environment.NewLine)
                retStr.Append("           </xsl:when> ").Append(Environment.NewLine)
                retStr.Append("           <xsl:otherwise> ").Append(Environment.NewLine)
                retStr.Append("             0 ").Append(Environment.NewLine)
                retStr.Append("           </xsl:otherwise> ").Append(Environment.NewLine)
                retStr.Append("         </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("       </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("     </input> ").Append(Environment.NewLine)
                retStr.Append("     <input type=""hidden"" name=""" & scUniqueID & "ekcontentid"" id=""" & scUniqueID & "ekcontentid"" value=""" & contentID & """ /> ").Append(Environment.NewLine)
                retStr.Append("     <input type=""hidden"" name=""" & scUniqueID & "_rating"" id=""" & scUniqueID & "_rating""><xsl:attribute name=""value""> ").Append(Environment.NewLine)
                retStr.Append("         <xsl:value-of select=""result/general/myrating""/> ").Append(Environment.NewLine)
                retStr.Append("       </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("     </input> ").Append(Environment.NewLine)
                retStr.Append("     <input type=""hidden"" name=""" & scUniqueID & "_ratingid"" id=""" & scUniqueID & "_ratingid""> ").Append(Environment.NewLine)
                retStr.Append("       <xsl:attribute name=""value""> ").Append(Environment.NewLine)
                retStr.Append("         <xsl:value-of select=""result/general/ratingid""/> ").Append(Environment.NewLine)
                retStr.Append("       </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("     </input> ").Append(Environment.NewLine)
                retStr.Append("     <input type=""hidden"" name=""ekkey"" id=""ekkey"" value=""" & scUniqueID & """ /> ").Append(Environment.NewLine)
                retStr.Append("     <input type=""hidden"" name=""ekapppath"" id=""ekapppath"" value=""" & ApplicationPath & """ /> ").Append(Environment.NewLine)
                retStr.Append("     <input type=""hidden"" name=""ekimgpath"" id=""ekimgpath"" value=""" & AppImgPath & """ /> ").Append(Environment.NewLine)
                retStr.Append("     <input type=""hidden"" name=""" & scUniqueID & "_wasSubmitted"" id=""" & scUniqueID & "_wasSubmitted"" value="""" /> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                ' userrated is tested as a number here too, so the same values decide whether this
                ' form is replaced by the accepted message.
                retStr.Append("     <xsl:when test=""result/general/userrated=1""> ").Append(Environment.NewLine)
                retStr.Append("       <xsl:value-of select=""/result/resourceStrings/stringYourReviewAccepted""/> ").Append(Environment.NewLine)
                retStr.Append("     </xsl:when> ").Append(Environment.NewLine)
                retStr.Append("     <xsl:otherwise> ").Append(Environment.NewLine)
                retStr.Append("     <table width=""100%""> ").Append(Environment.NewLine)
                retStr.Append("       <tr> ").Append(Environment.NewLine)
                retStr.Append("         <td rowspan=""2"">&#160;</td> ").Append(Environment.NewLine)
                retStr.Append("         <td width=""108""> ").Append(Environment.NewLine)
                retStr.Append("           <b><xsl:value-of select=""/result/resourceStrings/stringYourRating""/>:</b> ").Append(Environment.NewLine)
                retStr.Append("         </td> ").Append(Environment.NewLine)
                retStr.Append("         <td width=""1254""> ").Append(Environment.NewLine)
                ' Ten images alternate left halves on odd ids and right halves on even ids. Image
                ' n is filled when the value is above n minus 1, so every unit of the 0 to 10
                ' scale shows as half a star. A myrating of 0 leaves all ten empty. An average of
                ' 7 fills ri1 through ri7 with the _f icons, three and a half stars.
                retStr.Append("           <img id=""" & scUniqueID & "ri1"" alt="""" onclick=""rhdlr('" & scUniqueID & "',1,'select');"" onmouseover=""rhdlr('" & scUniqueID & "',1,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',1,'out');""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("               <xsl:choose> ").Append(Environment.NewLine)
                ' The same order rule holds for half stars. A myrating of 0.5 passes the test
                ' above 0 and shows star_l_s, and only values of 0 or below reach star_l_e.
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;0"">" & AppImgPath & "star_l_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;1"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                ' Odd images use the _l files and even images the _r files. Within each choose,
                ' both below-threshold tests pick the _e file for that side.
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&gt;0"">" & AppImgPath & "star_l_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&lt;1"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("               </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("           </img> ").Append(Environment.NewLine)
                retStr.Append("           <img id=""" & scUniqueID & "ri2"" alt="""" onclick=""rhdlr('" & scUniqueID & "',2,'select');"" onmouseover=""rhdlr('" & scUniqueID & "',2,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',2,'out');""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("               <xsl:choose> ").Append(Environment.NewLine)
                ' A myrating of 1 fails the test above 1 and meets the less-than-2 test. So ri2
                ' shows star_r_e, and 1 reads as exactly half a star.
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;1"">" & AppImgPath & "star_r_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;2"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&gt;1"">" & AppImgPath & "star_r_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&lt;2"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("               </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("           </img> ").Append(Environment.NewLine)
                retStr.Append("           <img id=""" & scUniqueID & "ri3"" alt="""" onclick=""rhdlr('" & scUniqueID & "',3,'select');"" onmouseover=""rhdlr('" & scUniqueID & "',3,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',3,'out');""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("               <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;2"">" & AppImgPath & "star_l_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;3"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&gt;2"">" & AppImgPath & "star_l_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&lt;3"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("               </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("           </img> ").Append(Environment.NewLine)
                retStr.Append("           <img id=""" & scUniqueID & "ri4"" alt="""" onclick=""rhdlr('" & scUniqueID & "',4,'select');"" onmouseover=""rhdlr('" & scUniqueID & "',4,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',4,'out');""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("               <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;3"">" & AppImgPath & "star_r_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;4"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&gt;3"">" & AppImgPath & "star_r_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&lt;4"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("               </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("           </img> ").Append(Environment.NewLine)
                retStr.Append("           <img id=""" & scUniqueID & "ri5"" alt="""" onclick=""rhdlr('" & scUniqueID & "',5,'select');"" onmouseover=""rhdlr('" & scUniqueID & "',5,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',5,'out');""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("               <xsl:choose> ").Append(Environment.NewLine)
                ' An average of 4.5 passes the test above 4 and fills this left half. It then
                ' fails the test above 5 on ri6, so it shows as two and a half stars: values
                ' between steps round up to the next half.
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;4"">" & AppImgPath & "star_l_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;5"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&gt;4"">" & AppImgPath & "star_l_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&lt;5"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("               </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("           </img> ").Append(Environment.NewLine)
                retStr.Append("           <img id=""" & scUniqueID & "ri6"" alt="""" onclick=""rhdlr('" & scUniqueID & "',6,'select');"" onmouseover=""rhdlr('" & scUniqueID & "',6,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',6,'out');""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("               <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;5"">" & AppImgPath & "star_r_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;6"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&gt;5"">" & AppImgPath & "star_r_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&lt;6"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("               </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("           </img> ").Append(Environment.NewLine)
                retStr.Append("           <img id=""" & scUniqueID & "ri7"" alt="""" onclick=""rhdlr('" & scUniqueID & "',7,'select');"" onmouseover=""rhdlr('" & scUniqueID & "',7,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',7,'out');""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("               <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;6"">" & AppImgPath & "star_l_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;7"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&gt;6"">" & AppImgPath & "star_l_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&lt;7"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("               </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("           </img> ").Append(Environment.NewLine)
                retStr.Append("           <img id=""" & scUniqueID & "ri8"" alt="""" onclick=""rhdlr('" & scUniqueID & "',8,'select');"" onmouseover=""rhdlr('" & scUniqueID & "',8,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',8,'out');""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("               <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;7"">" & AppImgPath & "star_r_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;8"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&gt;7"">" & AppImgPath & "star_r_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&lt;8"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("               </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("           </img> ").Append(Environment.NewLine)
                retStr.Append("           <img id=""" & scUniqueID & "ri9"" alt="""" onclick=""rhdlr('" & scUniqueID & "',9,'select');"" onmouseover=""rhdlr('" & scUniqueID & "',9,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',9,'out');""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("               <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;8"">" & AppImgPath & "star_l_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;9"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&gt;8"">" & AppImgPath & "star_l_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&lt;9"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("               </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("           </img> ").Append(Environment.NewLine)
                retStr.Append("           <img id=""" & scUniqueID & "ri10"" alt="""" onclick=""rhdlr('" & scUniqueID & "',10,'select');"" onmouseover=""rhdlr('" & scUniqueID & "',10,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',10,'out');""> ").Append(Environment.NewLine)
                retStr.Append("             <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("               <xsl:choose> ").Append(Environment.NewLine)
                ' Only values above 9 fill this last right half. A myrating of 10 fills all ten
                ' images, five whole stars.
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;9"">" & AppImgPath & "star_r_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;10"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&gt;9"">" & AppImgPath & "star_r_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("                 <xsl:when test=""result/general/rated='0' and result/general/average&lt;10"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("               </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("             </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append("           </img> ").Append(Environment.NewLine)
                retStr.Append("         </td> ").Append(Environment.NewLine)
                retStr.Append("       </tr> ").Append(Environment.NewLine)
                retStr.Append("       <tr> ").Append(Environment.NewLine)
                retStr.Append("         <td width=""108"" valign=""top""> ").Append(Environment.NewLine)
                retStr.Append("           <b><xsl:value-of select=""/result/resourceStrings/stringYourReview""/>:</b> ").Append(Environment.NewLine)
                retStr.Append("         </td> ").Append(Environment.NewLine)
                retStr.Append("         <td width=""1254""> ").Append(Environment.NewLine)
                ' The textarea uses the same _actualValue id and name as in '5 stars', so both
                ' forms carry the review under the same field.
                retStr.Append("           <textarea rows=""10"" cols=""51"" id=""" & scUniqueID & "_actualValue"" name=""" & scUniqueID & "_actualValue""><xsl:value-of select=""result/general/review""/></textarea> ").Append(Environment.NewLine)
                retStr.Append("           <br/> ").Append(Environment.NewLine)
                retStr.Append("           <!-- uncomment out these lines if you want to add a terms and conditions that needs to be accepted." & vbTab & " ").Append(Environment.NewLine)
                retStr.Append("           <input type=""checkbox"" id=""" & scUniqueID & "_agree"" name=""" & scUniqueID & "_agree"" />&#160;I agree to the following: ").Append(Environment.NewLine)
                retStr.Append("         <p style=""text-indent:30px;""> ").Append(Environment.NewLine)
                retStr.Append("           lorem ipsum aventura lorem ipsum lorem ipsum aventura lorem ipsum lorem ipsum aventura ").Append(Environment.NewLine)
                retStr.Append("           lorem ipsum lorem ipsum aventura lorem ipsum lorem ipsum aventura lorem ipsum ").Append(Environment.NewLine)
                retStr.Append("         </p> ").Append(Environment.NewLine)
                ' The closing comment marker shares this string with the two non-breaking spaces.
                ' Enabling the block means removing only the marker from this line and the opener
                ' above.
                retStr.Append("         &#160;&#160; --> ").Append(Environment.NewLine)
                retStr.Append("           <input type=""submit"" onclick=""javascript:return ValidateReviewForm('" & scUniqueID & "');"" ><xsl:attribute name=""value""><xsl:value-of select=""/result/resourceStrings/stringSubmit""/></xsl:attribute></input>&#160;&#160;<input type=""button"" onclick=""javascript:ClearReviewForm(); return false;"" ><xsl:attribute name=""value""><xsl:value-of select=""/result/resourceStrings/stringClear""/></xsl:attribute></input> ").Append(Environment.NewLine)
                retStr.Append("         </td> ").Append(Environment.NewLine)
                retStr.Append("       </tr> ").Append(Environment.NewLine)
                retStr.Append("     </table> ").Append(Environment.NewLine)
                retStr.Append("       </xsl:otherwise> ").Append(Environment.NewLine)
                retStr.Append("     </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:template> ").Append(Environment.NewLine)
                retStr.Append(" </xsl:stylesheet> ").Append(Environment.NewLine)
            ' This case, the comment mode and Case Else follow one layout: the script, hidden
            ' fields including _israted, clickable star images, then the average text.
            Case "ajax 5 stars" 'ajaxic
                ' AJAX mode: no form or submit button. It writes _israted instead of _rating and
                ' _ratingid, and follows the stars with the average text.
                retStr.Append(" <xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">  ").Append(Environment.NewLine)
                retStr.Append("   <xsl:template match=""/"">  ").Append(Environment.NewLine)
                retStr.Append("   ").Append(Environment.NewLine)
                retStr.Append(" <script type=""text/javascript"" src=""" & ApplicationPath & "java/rating5star.js""></script>  ").Append(Environment.NewLine)
                retStr.Append("   ").Append(Environment.NewLine)
                ' The AJAX modes seed ekrelected with the average when rated is not '1'. The form
                ' modes seed it with 0.
                retStr.Append(" <input type=""hidden"" name=""" & scUniqueID & "ekrelected"" id=""" & scUniqueID & "ekrelected"">  ").Append(Environment.NewLine)
                retStr.Append("  <xsl:attribute name=""value"">  ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose>  ").Append(Environment.NewLine)
                ' Both branches write their value tight inside the when and otherwise tags, so
                ' ekrelected holds myrating or average with no padding.
                retStr.Append("    <xsl:when test=""result/general/rated='1'""><xsl:value-of select=""result/general/myrating""/></xsl:when>  ").Append(Environment.NewLine)
                ' A fractional average such as 7.5 goes into ekrelected as written, not rounded to
                ' one of the star values 2 to 10.
                retStr.Append("    <xsl:otherwise><xsl:value-of select=""result/general/average""/></xsl:otherwise>  ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose>  ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute>  ").Append(Environment.NewLine)
                retStr.Append(" </input>  ").Append(Environment.NewLine)
                retStr.Append(" <input type=""hidden"" name=""ekkey"" id=""ekkey"" value=""" & scUniqueID & """ />  ").Append(Environment.NewLine)
                retStr.Append(" <input type=""hidden"" name=""ekapppath"" id=""ekapppath"" value=""" & ApplicationPath & """ />  ").Append(Environment.NewLine)
                retStr.Append(" <input type=""hidden"" name=""ekimgpath"" id=""ekimgpath"" value=""" & AppImgPath & """ />  ").Append(Environment.NewLine)
                ' The value is 1 only when rated is exactly '1'; otherwise it is 0, including when
                ' rated is missing.
                retStr.Append(" <input type=""hidden"" name=""" & scUniqueID & "_israted"" id=""" & scUniqueID & "_israted"">  ").Append(Environment.NewLine)
                retStr.Append("   <xsl:attribute name=""value"">  ").Append(Environment.NewLine)
                retStr.Append("     <xsl:choose>  ").Append(Environment.NewLine)
                retStr.Append("       <xsl:when test=""result/general/rated='1'"">1</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("       <xsl:otherwise>0</xsl:otherwise>  ").Append(Environment.NewLine)
                retStr.Append("     </xsl:choose>  ").Append(Environment.NewLine)
                retStr.Append("   </xsl:attribute>  ").Append(Environment.NewLine)
                retStr.Append(" </input>  ").Append(Environment.NewLine)
                ' contentID is a Long, so it is written as plain decimal digits, with no
                ' characters that need escaping in the attribute.
                retStr.Append(" <input type=""hidden"" name=""" & scUniqueID & "ekcontentid"" id=""" & scUniqueID & "ekcontentid"" value=""" & contentID & """ />  ").Append(Environment.NewLine)
                ' Each image passes its value on the 0 to 10 scale, so clicking the third star
                ' sends 6. This mode passes 'click', where the "5 stars" form loads the same
                ' script file and passes 'select'.
                retStr.Append(" <img id=""" & scUniqueID & "ri2"" alt="""" onclick=""rhdlr('" & scUniqueID & "',2,'click');"" onmouseover=""rhdlr('" & scUniqueID & "',2,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',2,'out');"">  ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src"">  ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose>  ").Append(Environment.NewLine)
                ' With rated '1' and a myrating of 4, ri2 and ri4 show star_s. ri6 meets its
                ' less-than-6 test and shows star_e, so two stars are filled.
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;0"">" & AppImgPath & "star_s.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;2"">" & AppImgPath & "star_e.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;0"">" & AppImgPath & "star_f.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;2"">" & AppImgPath & "star_e.gif</xsl:when>  ").Append(Environment.NewLine)
                ' Only this mode ends each choose with an otherwise. A missing rated, or a value
                ' that fails both numeric tests, therefore still shows an empty star instead of an
                ' img with an empty src.
                retStr.Append("   <xsl:otherwise>" & AppImgPath & "star_e.gif</xsl:otherwise>").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose>  ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute>  ").Append(Environment.NewLine)
                ' Here one image's closing tag shares a string with the next opening tag. This
                ' makes no difference to the output: whitespace-only text between images is
                ' stripped in every mode, so the stylesheet never writes a space between star
                ' images.
                retStr.Append(" </img><img id=""" & scUniqueID & "ri4"" alt="""" onclick=""rhdlr('" & scUniqueID & "',4,'click');"" onmouseover=""rhdlr('" & scUniqueID & "',4,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',4,'out');"">  ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src"">  ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;2"">" & AppImgPath & "star_s.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;4"">" & AppImgPath & "star_e.gif</xsl:when>  ").Append(Environment.NewLine)
                ' An average of 3 passes the test above 2 and shows star_f here. It then fails the
                ' test above 4 on ri6, so an average of 3 reads as two filled stars.
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;2"">" & AppImgPath & "star_f.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;4"">" & AppImgPath & "star_e.gif</xsl:when>  ").Append(Environment.NewLine)
                ' This otherwise also catches a rated of '1' whose myrating is missing or not a
                ' number. Such a value fails both myrating tests and then both rated='0' tests.
                retStr.Append("   <xsl:otherwise>" & AppImgPath & "star_e.gif</xsl:otherwise>").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose>  ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute>  ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri6"" alt="""" onclick=""rhdlr('" & scUniqueID & "',6,'click');"" onmouseover=""rhdlr('" & scUniqueID & "',6,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',6,'out');"">  ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src"">  ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;4"">" & AppImgPath & "star_s.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;6"">" & AppImgPath & "star_e.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;4"">" & AppImgPath & "star_f.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;6"">" & AppImgPath & "star_e.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("   <xsl:otherwise>" & AppImgPath & "star_e.gif</xsl:otherwise>").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose>  ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute>  ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri8"" alt="""" onclick=""rhdlr('" & scUniqueID & "',8,'click');"" onmouseover=""rhdlr('" & scUniqueID & "',8,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',8,'out');"">  ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src"">  ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;6"">" & AppImgPath & "star_s.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;8"">" & AppImgPath & "star_e.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;6"">" & AppImgPath & "star_f.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;8"">" & AppImgPath & "star_e.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("   <xsl:otherwise>" & AppImgPath & "star_e.gif</xsl:otherwise>").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose>  ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute>  ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri10"" alt="""" onclick=""rhdlr('" & scUniqueID & "',10,'click');"" onmouseover=""rhdlr('" & scUniqueID & "',10,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',10,'out');"">  ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src"">  ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose>  ").Append(Environment.NewLine)
                ' A myrating of 10 passes the test above 8 and fills the fifth star. A myrating of
                ' 8 fails it, meets the less-than-10 test and shows star_e.
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;8"">" & AppImgPath & "star_s.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;10"">" & AppImgPath & "star_e.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;8"">" & AppImgPath & "star_f.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;10"">" & AppImgPath & "star_e.gif</xsl:when>  ").Append(Environment.NewLine)
                retStr.Append("   <xsl:otherwise>" & AppImgPath & "star_e.gif</xsl:otherwise>").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose>  ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute>  ").Append(Environment.NewLine)
                ' staraverage is a separate field from average. The images test average on the 0
                ' to 10 scale, while this text shows staraverage followed by the out-of-5 label.
                ' The test hides the text when staraverage is -1 or lower. It also hides it when
                ' the element is missing, because comparing an empty node-set with a number is
                ' false.
                retStr.Append(" </img>&#160;<xsl:if test=""result/general/staraverage &gt; -1""><xsl:value-of select=""/result/resourceStrings/stringAverage""/><xsl:text> </xsl:text><xsl:value-of select=""result/general/staraverage""/><xsl:text> </xsl:text><xsl:value-of select=""/result/resourceStrings/stringOutOf5""/></xsl:if>").Append(Environment.NewLine)
                retStr.Append("   </xsl:template>  ").Append(Environment.NewLine)
                retStr.Append(" </xsl:stylesheet> ").Append(Environment.NewLine)
            ' The stars use the same thresholds as 'ajax 5 stars', but each choose ends without an
            ' otherwise. A missing or unexpected rated therefore leaves every src empty here.
            Case "ajax 5 stars comment"
                retStr.Append("  <xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:template match=""/""> ").Append(Environment.NewLine)
                retStr.Append("  ").Append(Environment.NewLine)
                ' The comment mode loads its own script and adds the hidden _mod field and the
                ' popup boxes that the other AJAX modes lack.
                retStr.Append(" <script type=""text/javascript"" src=""" & ApplicationPath & "java/rating5starComment.js""></script> ").Append(Environment.NewLine)
                retStr.Append("  ").Append(Environment.NewLine)
                retStr.Append(" <input type=""hidden"" name=""" & scUniqueID & "ekrelected"" id=""" & scUniqueID & "ekrelected""> ").Append(Environment.NewLine)
                retStr.Append("  <xsl:attribute name=""value""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                ' The seeding matches 'ajax 5 stars': myrating when rated is exactly '1', the
                ' average otherwise, each written with no padding.
                retStr.Append("    <xsl:when test=""result/general/rated='1'""><xsl:value-of select=""result/general/myrating""/></xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:otherwise><xsl:value-of select=""result/general/average""/></xsl:otherwise> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </input> ").Append(Environment.NewLine)
                retStr.Append(" <input type=""hidden"" name=""ekkey"" id=""ekkey"" value=""" & scUniqueID & """ /> ").Append(Environment.NewLine)
                retStr.Append(" <input type=""hidden"" name=""ekapppath"" id=""ekapppath"" value=""" & ApplicationPath & """ /> ").Append(Environment.NewLine)
                retStr.Append(" <input type=""hidden"" name=""ekimgpath"" id=""ekimgpath"" value=""" & AppImgPath & """ /> ").Append(Environment.NewLine)
                ' The value is the literal text [[mod]]. Nothing in this method replaces it, so
                ' the returned stylesheet still holds those characters.
                retStr.Append(" <input type=""hidden"" name=""" & scUniqueID & "_mod"" id=""" & scUniqueID & "_mod"" value=""[[mod]]"" /> ").Append(Environment.NewLine)
                retStr.Append(" <input type=""hidden"" name=""" & scUniqueID & "_israted"" id=""" & scUniqueID & "_israted""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:attribute name=""value""> ").Append(Environment.NewLine)
                retStr.Append("     <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("       <xsl:when test=""result/general/rated='1'""> ").Append(Environment.NewLine)
                ' As in the form modes' ekrelected, the 1 and 0 here keep the whitespace around
                ' them. In "ajax 5 stars" they sit tight inside the tags, so the two widgets write
                ' different _israted text for the same state.
                retStr.Append("         1 ").Append(Environment.NewLine)
                retStr.Append("       </xsl:when> ").Append(Environment.NewLine)
                retStr.Append("       <xsl:otherwise> ").Append(Environment.NewLine)
                retStr.Append("         0 ").Append(Environment.NewLine)
                retStr.Append("       </xsl:otherwise> ").Append(Environment.NewLine)
                retStr.Append("     </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </input> ").Append(Environment.NewLine)
                retStr.Append(" <input type=""hidden"" name=""" & scUniqueID & "ekcontentid"" id=""" & scUniqueID & "ekcontentid"" value=""" & contentID & """ /> ").Append(Environment.NewLine)
                ' Star clicks here pass 'rate'. 'click' is sent only by the popup's Send button,
                ' with -1 in place of a star value, which lies outside the 2 to 10 star values.
                retStr.Append(" <img id=""" & scUniqueID & "ri2"" alt="""" onclick=""rhdlr('" & scUniqueID & "',2,'rate');"" onmouseover=""rhdlr('" & scUniqueID & "',2,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',2,'out');""> ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;0"">" & AppImgPath & "star_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;2"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;0"">" & AppImgPath & "star_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;2"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri4"" alt="""" onclick=""rhdlr('" & scUniqueID & "',4,'rate');"" onmouseover=""rhdlr('" & scUniqueID & "',4,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',4,'out');""> ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;2"">" & AppImgPath & "star_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;4"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;2"">" & AppImgPath & "star_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;4"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri6"" alt="""" onclick=""rhdlr('" & scUniqueID & "',6,'rate');"" onmouseover=""rhdlr('" & scUniqueID & "',6,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',6,'out');""> ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;4"">" & AppImgPath & "star_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;6"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                ' An average of 5 passes the test above 4 and shows star_f on this third star. It
                ' then fails on ri8, so an average of 5 reads as three stars.
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;4"">" & AppImgPath & "star_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;6"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri8"" alt="""" onclick=""rhdlr('" & scUniqueID & "',8,'rate');"" onmouseover=""rhdlr('" & scUniqueID & "',8,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',8,'out');""> ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;6"">" & AppImgPath & "star_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;8"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;6"">" & AppImgPath & "star_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;8"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri10"" alt="""" onclick=""rhdlr('" & scUniqueID & "',10,'rate');"" onmouseover=""rhdlr('" & scUniqueID & "',10,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',10,'out');""> ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;8"">" & AppImgPath & "star_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;10"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;8"">" & AppImgPath & "star_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;10"">" & AppImgPath & "star_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                ' The rating_avg span is written even when the average is hidden, so the element
                ' is always on the page. In the default mode the span sits inside the test and is
                ' absent when staraverage is -1 or lower.
                retStr.Append(" </img>&#160;<span class=""rating_avg""><xsl:if test=""result/general/staraverage &gt; -1""><xsl:value-of select=""/result/resourceStrings/stringAverage""/><xsl:text> </xsl:text><xsl:value-of select=""result/general/staraverage""/><xsl:text> </xsl:text><xsl:value-of select=""/result/resourceStrings/stringOutOf5""/></xsl:if></span> ").Append(Environment.NewLine)
                ' The br ends the line of stars and average text before the two popup divs are
                ' declared.
                retStr.Append(" <br/> ").Append(Environment.NewLine)
                ' Both boxes start with visibility:hidden and absolute position, so they take no
                ' space in the page flow while hidden. Their ids carry scUniqueID, so each widget
                ' gets its own pair.
                retStr.Append("     <div id=""" & scUniqueID & "Popup"" class=""ratingFlyoutPopup"" style=""position: absolute;border: 1px solid black;background-color:white;padding:4px;visibility:hidden;""> ").Append(Environment.NewLine)
                ' The inner span and button ids are fixed strings, the same in every widget. Only
                ' the two divs and the textarea carry scUniqueID.
                retStr.Append("       <span id=""Flyout_lbOptText"" class=""OptionalText""><xsl:value-of select=""/result/resourceStrings/stringFeedback""/></span> ").Append(Environment.NewLine)
                retStr.Append("       <br/> ").Append(Environment.NewLine)
                ' Prefilled with the stored review as text, so reopening the popup shows the
                ' earlier comment.
                retStr.Append("       <textarea name=""" & scUniqueID & "_tbComments"" rows=""3"" cols=""24"" id=""" & scUniqueID & "_tbComments"" class=""Comment""><xsl:value-of select=""result/general/review""/></textarea> ").Append(Environment.NewLine)
                retStr.Append("       <br/> ").Append(Environment.NewLine)
                ' Send calls rhdlr with -1 and 'click'; Close calls dhdlr with the key and
                ' 'close'. The title tooltips are fixed text; only the button captions come from
                ' resourceStrings.
                retStr.Append("       <input type=""button"" name=""Flyout_btnSubmit"" onclick=""rhdlr('" & scUniqueID & "',-1,'click');"" id=""Flyout_btnSubmit"" title=""Send This Content"" class=""Button""><xsl:attribute name=""value""><xsl:value-of select=""/result/resourceStrings/stringSend""/></xsl:attribute></input>&#160;&#160;<input type=""button"" name=""Flyout_btnClose"" onclick=""dhdlr('" & scUniqueID & "','close');"" id=""ctl00_tb1_Flyout_btnClose"" title=""Close This Window"" class=""Button""><xsl:attribute name=""value""><xsl:value-of select=""/result/resourceStrings/stringClose""/></xsl:attribute></input> ").Append(Environment.NewLine)
                retStr.Append("     </div> ").Append(Environment.NewLine)
                ' The message box repeats the feedback box's inline style under its own class,
                ' ratingFlyoutPopupMsg. It holds only the thank-you label and a br, with no button
                ' of its own.
                retStr.Append("     <div id=""" & scUniqueID & "Popup_Msg"" class=""ratingFlyoutPopupMsg""  style=""position: absolute;border: 1px solid black;background-color:white;padding:4px;visibility:hidden;""> ").Append(Environment.NewLine)
                ' Like the label in the feedback box, this span's id is a fixed string, the same
                ' in every widget.
                retStr.Append("       <span id=""Flyout_msg_lbOptText"" class=""OptionalText""><xsl:value-of select=""/result/resourceStrings/stringThankYou""/></span> ").Append(Environment.NewLine)
                retStr.Append("       <br/> ").Append(Environment.NewLine)
                retStr.Append("     </div> ").Append(Environment.NewLine)
                retStr.Append(" </xsl:template> ").Append(Environment.NewLine)
                retStr.Append(" </xsl:stylesheet> ").Append(Environment.NewLine)
            ' This is the AJAX half-step widget, not the form built in the "5 stars with
            ' increments" case. Any name not matched above, including an empty string, ends here,
            ' so every non-Nothing name yields a complete stylesheet. It has no review box or
            ' submit button and writes no _rating, _ratingid or _wasSubmitted fields. It seeds
            ' ekrelected with the average when the user has not rated, and passes 'click' to
            ' rhdlr.
            Case Else '5 stars with increments
                retStr.Append(" <xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">  ").Append(Environment.NewLine)
                retStr.Append("   <xsl:template match=""/""> ").Append(Environment.NewLine)
                retStr.Append("  ").Append(Environment.NewLine)
                retStr.Append(" <script type=""text/javascript"" src=""" & ApplicationPath & "java/rating5starinc.js""></script> ").Append(Environment.NewLine)
                retStr.Append("  ").Append(Environment.NewLine)
                retStr.Append(" <input type=""hidden"" name=""" & scUniqueID & "ekrelected"" id=""" & scUniqueID & "ekrelected""> ").Append(Environment.NewLine)
                retStr.Append("  <xsl:attribute name=""value""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1'""><xsl:value-of select=""result/general/myrating""/></xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:otherwise><xsl:value-of select=""result/general/average""/></xsl:otherwise> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </input> ").Append(Environment.NewLine)
                retStr.Append(" <input type=""hidden"" name=""ekkey"" id=""ekkey"" value=""" & scUniqueID & """ /> ").Append(Environment.NewLine)
                retStr.Append(" <input type=""hidden"" name=""ekapppath"" id=""ekapppath"" value=""" & ApplicationPath & """ /> ").Append(Environment.NewLine)
                retStr.Append(" <input type=""hidden"" name=""ekimgpath"" id=""ekimgpath"" value=""" & AppImgPath & """ /> ").Append(Environment.NewLine)
                retStr.Append(" <input type=""hidden"" name=""" & scUniqueID & "_israted"" id=""" & scUniqueID & "_israted""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:attribute name=""value""> ").Append(Environment.NewLine)
                retStr.Append("     <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("       <xsl:when test=""result/general/rated='1'""> ").Append(Environment.NewLine)
                ' Padded with whitespace, the same as in the comment mode.
                retStr.Append("         1 ").Append(Environment.NewLine)
                retStr.Append("       </xsl:when> ").Append(Environment.NewLine)
                retStr.Append("       <xsl:otherwise> ").Append(Environment.NewLine)
                retStr.Append("         0 ").Append(Environment.NewLine)
                retStr.Append("       </xsl:otherwise> ").Append(Environment.NewLine)
                retStr.Append("     </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </input> ").Append(Environment.NewLine)
                retStr.Append(" <input type=""hidden"" name=""" & scUniqueID & "ekcontentid"" id=""" & scUniqueID & "ekcontentid"" value=""" & contentID & """ /> ").Append(Environment.NewLine)
                ' Ten half images, so the index passed to rhdlr equals the value on the 0 to 10
                ' scale: clicking the third image sends 3, one and a half stars.
                retStr.Append(" <img id=""" & scUniqueID & "ri1"" alt="""" onclick=""rhdlr('" & scUniqueID & "',1,'click');"" onmouseover=""rhdlr('" & scUniqueID & "',1,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',1,'out');""> ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                ' A myrating of 0 fails the test above 0 and meets the less-than-1 test, so ri1
                ' shows star_l_e. With no otherwise, a missing or unexpected rated gives an empty
                ' src instead.
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;0"">" & AppImgPath & "star_l_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;1"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;0"">" & AppImgPath & "star_l_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;1"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri2"" alt="""" onclick=""rhdlr('" & scUniqueID & "',2,'click');"" onmouseover=""rhdlr('" & scUniqueID & "',2,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',2,'out');""> ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                ' A myrating of 2 passes the test above 1 and fills this right half, so 2 reads as
                ' one whole star.
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;1"">" & AppImgPath & "star_r_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;2"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;1"">" & AppImgPath & "star_r_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;2"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri3"" alt="""" onclick=""rhdlr('" & scUniqueID & "',3,'click');"" onmouseover=""rhdlr('" & scUniqueID & "',3,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',3,'out');""> ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;2"">" & AppImgPath & "star_l_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;3"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;2"">" & AppImgPath & "star_l_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;3"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri4"" alt="""" onclick=""rhdlr('" & scUniqueID & "',4,'click');"" onmouseover=""rhdlr('" & scUniqueID & "',4,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',4,'out');""> ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;3"">" & AppImgPath & "star_r_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;4"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;3"">" & AppImgPath & "star_r_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;4"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri5"" alt="""" onclick=""rhdlr('" & scUniqueID & "',5,'click');"" onmouseover=""rhdlr('" & scUniqueID & "',5,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',5,'out');""> ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;4"">" & AppImgPath & "star_l_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;5"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;4"">" & AppImgPath & "star_l_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;5"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri6"" alt="""" onclick=""rhdlr('" & scUniqueID & "',6,'click');"" onmouseover=""rhdlr('" & scUniqueID & "',6,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',6,'out');""> ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;5"">" & AppImgPath & "star_r_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;6"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;5"">" & AppImgPath & "star_r_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;6"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri7"" alt="""" onclick=""rhdlr('" & scUniqueID & "',7,'click');"" onmouseover=""rhdlr('" & scUniqueID & "',7,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',7,'out');""> ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                ' An average of 6.5 passes the test above 6 and fills this left half with
                ' star_l_f. On ri8 it fails the test above 7 and shows star_r_e, so 6.5 reads as
                ' three and a half stars.
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;6"">" & AppImgPath & "star_l_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;7"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;6"">" & AppImgPath & "star_l_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;7"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri8"" alt="""" onclick=""rhdlr('" & scUniqueID & "',8,'click');"" onmouseover=""rhdlr('" & scUniqueID & "',8,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',8,'out');""> ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;7"">" & AppImgPath & "star_r_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;8"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;7"">" & AppImgPath & "star_r_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;8"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri9"" alt="""" onclick=""rhdlr('" & scUniqueID & "',9,'click');"" onmouseover=""rhdlr('" & scUniqueID & "',9,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',9,'out');""> ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;8"">" & AppImgPath & "star_l_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;9"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;8"">" & AppImgPath & "star_l_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;9"">" & AppImgPath & "star_l_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                retStr.Append(" </img><img id=""" & scUniqueID & "ri10"" alt="""" onclick=""rhdlr('" & scUniqueID & "',10,'click');"" onmouseover=""rhdlr('" & scUniqueID & "',10,'over')"" onmouseout=""rhdlr('" & scUniqueID & "',10,'out');""> ").Append(Environment.NewLine)
                retStr.Append(" <xsl:attribute name=""src""> ").Append(Environment.NewLine)
                retStr.Append("   <xsl:choose> ").Append(Environment.NewLine)
                ' Only a value above 9 fills this last right half. A value of exactly 9 leaves it
                ' empty and reads as four and a half stars.
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&gt;9"">" & AppImgPath & "star_r_s.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='1' and result/general/myrating&lt;10"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&gt;9"">" & AppImgPath & "star_r_f.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("    <xsl:when test=""result/general/rated='0' and result/general/average&lt;10"">" & AppImgPath & "star_r_e.gif</xsl:when> ").Append(Environment.NewLine)
                retStr.Append("   </xsl:choose> ").Append(Environment.NewLine)
                retStr.Append("  </xsl:attribute> ").Append(Environment.NewLine)
                ' Here the span is inside the test, so nothing is written when staraverage is -1
                ' or lower or missing.
                retStr.Append(" </img>&#160;<xsl:if test=""result/general/staraverage &gt; -1""><span class=""ratingText""><xsl:value-of select=""/result/resourceStrings/stringAverage""/><xsl:text> </xsl:text><xsl:value-of select=""result/general/staraverage""/><xsl:text> </xsl:text><xsl:value-of select=""/result/resourceStrings/stringOutOf5""/></span></xsl:if>").Append(Environment.NewLine)
                retStr.Append("   </xsl:template> ").Append(Environment.NewLine)
                retStr.Append(" </xsl:stylesheet> ").Append(Environment.NewLine)
        End Select
        ' Every non-Nothing name reaches some case, so the result is never an empty string.
        Return retStr.ToString
    End Function

#End Region

#End Region

End Class
