' Wraps category operations around the content API object: load, read, import, create, update,
' delete, clone, adding and removing items and sync folders, reordering, and path lookup. Each
' method assigns ContentApiInstance to contentAPI and runs restoreActualUserID for the Content
' instance type in Finally, so the restore follows normal returns and exceptions alike.
' Value-returning methods copy the call result into a local and return it after the Try block;
' exceptions are not caught. None of the members carries an access modifier, and in a VB class
' that makes them Public.
Namespace API.Content
    ''' <summary>
    ''' Provides a mechanism for creating, retrieving and updating categories that can
    ''' be used to arbitrarily organize content within the CMS.  Categories are
    ''' modeled in a tree structure.
    ''' </summary>
    ''' <seealso cref="Jallavik.Cms.Framework.Content.TaxonomyManager"/>
    Public Class Taxonomy
        Inherits Content

        ''' <summary>
        ''' request is ByRef, so if LoadTaxonomy assigns a different object to it, the caller's
        ''' variable sees the new reference.
        ''' </summary>
        Function LoadTaxonomy(ByRef request As TaxonomyRequest) As TaxonomyData
            Dim responceData As TaxonomyData = Nothing
            Try
                contentAPI = ContentApiInstance
                responceData = contentAPI.LoadTaxonomy(request)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return responceData
        End Function

        ''' <summary>
        ''' Returns the id from ImportTaxonomy. The overload below also forwards a list of
        ''' TaxonomyType values.
        ''' </summary>
        Function ImportTaxonomy(ByVal TaxonomyXml As String, ByVal Title As String) As Long
            Dim taxId As Long = -1
            Try
                contentAPI = ContentApiInstance
                taxId = contentAPI.ImportTaxonomy(TaxonomyXml, Title)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return taxId
        End Function

        Function ImportTaxonomy(ByVal TaxonomyXml As String, ByVal Title As String, ByVal config As List(Of Jallavik.Cms.Common.EkEnumeration.TaxonomyType)) As Long
            Dim taxId As Long = -1
            Try
                contentAPI = ContentApiInstance
                taxId = contentAPI.ImportTaxonomy(TaxonomyXml, Title, config)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return taxId
        End Function

        ''' <summary>
        ''' The Long returned is whatever CreateTaxonomy produces for the supplied TaxonomyData.
        ''' </summary>
        Function CreateTaxonomy(ByVal request As TaxonomyData) As Long
            Dim id As Long = 0
            Try
                contentAPI = ContentApiInstance
                id = contentAPI.CreateTaxonomy(request)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return id
        End Function

        Sub UpdateTaxonomy(ByVal request As TaxonomyData)
            Try
                contentAPI = ContentApiInstance
                contentAPI.UpdateTaxonomy(request)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub

        Sub DeleteTaxonomy(ByVal request As TaxonomyRequest)
            Try
                contentAPI = ContentApiInstance
                contentAPI.DeleteTaxonomy(request)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub

        ''' <summary>
        ''' Same ByRef shape as LoadTaxonomy, but it forwards to ReadTaxonomy, a separate member of
        ''' the API object.
        ''' </summary>
        Function ReadTaxonomy(ByRef request As TaxonomyRequest) As TaxonomyData
            Dim responseData As TaxonomyData = Nothing
            Try
                contentAPI = ContentApiInstance
                responseData = contentAPI.ReadTaxonomy(request)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return responseData
        End Function

        ''' <summary>
        ''' Two AddTaxonomyItem overloads exist, and the compile-time type of the argument decides
        ''' which runs. A TaxonomyRequest binds here; a TaxonomyContentRequest binds to the overload
        ''' further down.
        ''' </summary>
        Sub AddTaxonomyItem(ByVal request As TaxonomyRequest)
            Try
                contentAPI = ContentApiInstance
                contentAPI.AddTaxonomyItem(request)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub

        Sub RemoveTaxonomyItem(ByVal request As TaxonomyRequest)
            Try
                contentAPI = ContentApiInstance
                contentAPI.RemoveTaxonomyItem(request)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub

        ''' <summary>
        ''' Takes a TaxonomySyncRequest, the same request type RemoveTaxonomyFolder uses, rather
        ''' than TaxonomyRequest.
        ''' </summary>
        Sub AddTaxonomySyncFolder(ByVal request As TaxonomySyncRequest)
            Try
                contentAPI = ContentApiInstance
                contentAPI.AddTaxonomySyncFolder(request)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub

        Sub RemoveTaxonomyFolder(ByVal request As TaxonomySyncRequest)
            Try
                contentAPI = ContentApiInstance
                contentAPI.RemoveTaxonomyFolder(request)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub

        ''' <summary>
        ''' Looks categories up from a content id. Returns TaxonomyBaseData elements rather than
        ''' full TaxonomyData.
        ''' </summary>
        Function ReadAllAssignedCategory(ByVal contentid As Long) As TaxonomyBaseData()
            Dim responseData As TaxonomyBaseData() = Nothing

            Try
                contentAPI = ContentApiInstance
                responseData = contentAPI.ReadAllAssignedCategory(contentid)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return responseData
        End Function

        Sub AddTaxonomyItem(ByVal request As TaxonomyContentRequest)
            Try
                contentAPI = ContentApiInstance
                contentAPI.AddTaxonomyItem(request)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub

        Sub ReOrderTaxonomyItems(ByVal request As TaxonomyRequest)
            Try
                contentAPI = ContentApiInstance
                contentAPI.ReOrderTaxonomyItems(request)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub

        ''' <summary>
        ''' Returns 0 when no lookup is made. A Nothing path makes Trim throw
        ''' NullReferenceException, and the Finally still runs.
        ''' </summary>
        Function GetTaxonomyIdByPath(ByVal path As String) As Long
            Dim id As Long = 0
            Try
                contentAPI = ContentApiInstance
                ' Only paths longer than one character after trimming are looked up. "  /  " trims
                ' to "/" (length 1) and yields 0; "/A" (length 2) is forwarded. The original
                ' untrimmed string is what gets passed on.
                If path.Trim().Length > 1 Then
                    id = contentAPI.GetTaxonomyIdByPath(path)
                End If
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return id
        End Function

        ''' <summary>
        ''' All six arguments go through unchanged, including Depth and the WithItems and
        ''' DeleteSource flags. The id returned comes from CloneTaxonomy.
        ''' </summary>
        Function CloneTaxonomy(ByVal sourceId As Long, ByVal destinationId As Long, ByVal LanguageId As Integer, ByVal Depth As Integer, ByVal WithItems As Boolean, ByVal DeleteSource As Boolean) As Long
            Dim responseId As Long = -1

            Try
                contentAPI = ContentApiInstance
                responseId = contentAPI.CloneTaxonomy(sourceId, destinationId, LanguageId, Depth, WithItems, DeleteSource)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return responseId
        End Function
    End Class
End Namespace
