Imports System.Reflection
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Xunit

''' <summary>
''' An index search request names its fields as ektitem elements (xpath, type, value type and
''' two range values, in that order) and their order in tellara_list.
''' </summary>
Public Class XmlIndexingTests

    ''' <summary>
    ''' ExtractIndexSearch is private, so it is invoked by reflection. Unwrapping
    ''' TargetInvocationException lets ThrowsAny see the method's own exception.
    ''' </summary>
    Private Shared Function Extract(ByVal requestXml As String) As Hashtable
        Dim method As MethodInfo = GetType(EkXmlIndexing).GetMethod("ExtractIndexSearch", BindingFlags.Instance Or BindingFlags.NonPublic)
        Try
            Return CType(method.Invoke(New EkXmlIndexing(New EkRequestInformation()), New Object() {requestXml}), Hashtable)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    <Fact>
    Public Sub FieldsAreNumberedInDocumentOrder()
        ' Ids come from tellara_list in order, so the first ektitem is tellara_1. Each of its
        ' values is stored under the id plus _xpath, _valuetype, _rangevalue1 or _rangevalue2. The
        ' second item's empty r2 still counts as one of its values.
        Dim fields As Hashtable = Extract(
            "<tellara_list ids=""tellara_1,tellara_2"" />" &
            "<ektitem><xpath>/root/Price</xpath><type>number</type><valueType>between</valueType><r1>10</r1><r2>20</r2></ektitem>" &
            "<ektitem><xpath>/root/Title</xpath><type>string</type><valueType>contains</valueType><r1>fish</r1><r2></r2></ektitem>")
        Assert.Equal("tellara_1,tellara_2", fields("tellara_list"))
        Assert.Equal("/root/Price", fields("tellara_1_xpath"))
        Assert.Equal("20", fields("tellara_1_rangevalue2"))
        Assert.Equal("/root/Title", fields("tellara_2_xpath"))
        Assert.Equal("contains", fields("tellara_2_valuetype"))
        Assert.Equal("fish", fields("tellara_2_rangevalue1"))
    End Sub

    <Fact>
    Public Sub AFieldWithoutItsFiveValuesIsRefused()
        ' This item has only xpath and type, so it lacks the valueType and the two range values.
        Assert.ThrowsAny(Of Exception)(Function() Extract("<ektitem><xpath>/root/Price</xpath><type>number</type></ektitem>"))
    End Sub

End Class
