Imports Jallavik.Cms.Common
Imports Xunit

Public Class EkXmlTests

    ''' <summary>
    ''' The greeting parameter defaults to 'Hello', and each item becomes an li of the greeting, a
    ''' space and the item text, so "a" gives "&lt;li&gt;Hello a&lt;/li&gt;".
    ''' </summary>
    Private Const Xslt As String = "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">" &
        "<xsl:output method=""xml"" omit-xml-declaration=""yes""/>" &
        "<xsl:param name=""greeting"" select=""'Hello'""/>" &
        "<xsl:template match=""/""><ul><xsl:for-each select=""items/item""><li><xsl:value-of select=""concat($greeting, ' ', .)""/></li></xsl:for-each></ul></xsl:template>" &
        "</xsl:stylesheet>"

    <Fact>
    Public Sub XslTransformRunsAStylesheetOnXml()
        Dim result As String = EkXml.XSLTransform("<items><item>a</item><item>b</item></items>", Xslt)
        ' Trim drops any whitespace around the output, as the expected string has none.
        Assert.Equal("<ul><li>Hello a</li><li>Hello b</li></ul>", result.Trim())
        Dim args As New System.Xml.Xsl.XsltArgumentList()
        ' The parameter goes in under an empty namespace URI to match the unqualified xsl:param
        ' name, so "Hi" replaces the default.
        args.AddParam("greeting", String.Empty, "Hi")
        result = EkXml.XSLTransform("<items><item>a</item></items>", Xslt, False, False, args)
        Assert.Equal("<ul><li>Hi a</li></ul>", result.Trim())
    End Sub

    <Fact>
    Public Sub SaxonTransformRunsThroughTheStandIn()
        Dim result As String = EkXml.SaxonTransform("<items><item>a</item></items>", Xslt)
        ' Only the list item is checked, not the whole output.
        Assert.Contains("<li>Hello a</li>", result)
    End Sub

    <Fact>
    Public Sub BuiltInStylesheetIsWhiteListedUnderARootApplication()
        ' The same stylesheet passes twice: under application path "/" at the physical root, and
        ' under "/site/" with the physical root one folder above the site.
        Assert.True(EkXml.IsWhiteListFile("C:\site\ContentDesigner\CmsDataList.xslt", "/", "C:\site\", "www.example.org"))
        Assert.True(EkXml.IsWhiteListFile("C:\inetpub\site\ContentDesigner\CmsDataList.xslt", "/site/", "C:\inetpub\", "www.example.org"))
    End Sub

End Class
