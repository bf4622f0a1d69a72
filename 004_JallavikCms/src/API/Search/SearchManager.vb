' Exposes search entry points that hand each query to an underlying search component, then call
' restoreActualUserID with the Search instance type in a Finally block. That call therefore runs
' whether the search returns or throws, and any exception still reaches the caller. The two
' Execute overloads and the first two text Search overloads go through the inherited searchAPI
' field, filled from SearchAPIInstance just before each call. Every other overload first
' overwrites the request object's UserId with the id read from a fresh CommonApi's
' RequestInformationRef. It then forwards to a new Jallavik.Cms.SearchManager, passing result
' counts and extra tables through as ByRef parameters.
Imports Jallavik.Cms.WebSearch
Imports System.Data

Namespace API.Search

    ''' <summary>
    ''' Inherits Common, which supplies the searchAPI field, SearchAPIInstance and
    ''' restoreActualUserID that every member here relies on.
    ''' </summary>
    Public Class SearchManager
        Inherits Jallavik.Cms.API.Common

        ''' <summary>
        ''' Overridable, so a subclass can replace user search. The Return inside Try evaluates the
        ''' search before the Finally runs, so the restore step always comes after the search has
        ''' finished.
        ''' </summary>
        Public Overridable Function Execute(ByVal condition As Jallavik.Cms.UserSearchCondition) As Jallavik.Cms.UserData()

            Try
                ' searchAPI is an inherited instance field reassigned on every call rather than a
                ' local, so each call uses whatever SearchAPIInstance yields at that moment.
                searchAPI = Me.SearchAPIInstance
                Return searchAPI.Execute(condition)
            Finally
                Me.restoreActualUserID(Jallavik.Cms.API.CmsApi.InstanceType.Search)
            End Try
        End Function

        ''' <summary>
        ''' Content counterpart of the user Execute, with the same fetch, delegate and restore order
        ''' and the same Overridable hook.
        ''' </summary>
        Public Overridable Function Execute(ByVal condition As Jallavik.Cms.ContentSearchCondition) As Cms.ContentData()
            Try
                searchAPI = Me.SearchAPIInstance
                Return searchAPI.Execute(condition)
            Finally
                Me.restoreActualUserID(Jallavik.Cms.API.CmsApi.InstanceType.Search)
            End Try
        End Function

        ''' <summary>
        ''' resultCount is ByRef but is only handed on; this method never writes it, so its value
        ''' afterwards depends entirely on the search API.
        ''' </summary>
        Public Function Search(ByVal searchText As String, ByVal context As System.Web.HttpContext, ByRef resultCount As Integer) As Jallavik.Cms.WebSearch.SearchData.SearchResponseData()
            Try
                searchAPI = Me.SearchAPIInstance
                Return searchAPI.Search(searchText, context, resultCount)
            Finally
                Me.restoreActualUserID(Jallavik.Cms.API.CmsApi.InstanceType.Search)
            End Try
        End Function
        ''' <summary>
        ''' Same as the three-argument text search, but it also hands on two ByRef DataTable slots
        ''' that the search API may fill with suggested and private results alongside the main
        ''' array.
        ''' </summary>
        Public Function Search(ByVal searchText As String, ByVal context As System.Web.HttpContext, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable, ByRef privateResultTable As DataTable) As Jallavik.Cms.WebSearch.SearchData.SearchResponseData()

            Try
                searchAPI = Me.SearchAPIInstance
                Return searchAPI.Search(searchText, context, resultCount, suggestedResultTable, privateResultTable)
            Finally
                Me.restoreActualUserID(Jallavik.Cms.API.CmsApi.InstanceType.Search)
            End Try
        End Function

        ''' <summary>
        ''' Map search. index and count are passed unchanged for paging, and the caller's mapReqData
        ''' object is modified because its UserId is overwritten before the search.
        ''' </summary>
        Public Function Search(ByVal mapReqData As WebSearch.SearchData.MapRequestData, ByVal context As System.Web.HttpContext, ByVal index As Integer, ByVal count As Integer, ByRef resultCount As Integer) As Jallavik.Cms.WebSearch.SearchData.MapResponseData()
            Dim MapResponseData() As Jallavik.Cms.WebSearch.SearchData.MapResponseData
            Try
                ' A new CommonApi is created per call only to read the current request's user id;
                ' any UserId the caller had set on mapReqData is replaced.
                Dim request As New CommonApi
                mapReqData.UserId = request.RequestInformationRef.UserId

                ' Works through a new instance of Jallavik.Cms.SearchManager rather than
                ' searchAPI, so SearchAPIInstance is not fetched here, yet the Finally still calls
                ' restoreActualUserID.
                Dim newSearchMgr As New Jallavik.Cms.SearchManager()
                MapResponseData = newSearchMgr.Search(mapReqData, context, index, count, resultCount)
            Finally
                Me.restoreActualUserID(Jallavik.Cms.API.CmsApi.InstanceType.Search)
            End Try

            ' Reached only when the search did not throw; on an exception the Finally runs and the
            ' exception propagates with nothing returned.
            Return MapResponseData
        End Function
        ''' <summary>
        ''' Map search that also hands the suggested and private result tables through by reference,
        ''' after the same UserId stamping.
        ''' </summary>
        Public Function Search(ByVal mapReqData As WebSearch.SearchData.MapRequestData, ByVal context As System.Web.HttpContext, ByVal index As Integer, ByVal count As Integer, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable, ByRef privateResultTable As DataTable) As Jallavik.Cms.WebSearch.SearchData.MapResponseData()
            Dim MapResponseData() As Jallavik.Cms.WebSearch.SearchData.MapResponseData
            Try
                Dim request As New CommonApi
                mapReqData.UserId = request.RequestInformationRef.UserId

                Dim newSearchMgr As New Jallavik.Cms.SearchManager()
                MapResponseData = newSearchMgr.Search(mapReqData, context, index, count, resultCount, suggestedResultTable, privateResultTable)
            Finally
                Me.restoreActualUserID(Jallavik.Cms.API.CmsApi.InstanceType.Search)
            End Try

            Return MapResponseData
        End Function

        ''' <summary>
        ''' Text search driven by a SearchRequestData object instead of a raw string; the request's
        ''' UserId is set from the current request before forwarding.
        ''' </summary>
        Public Function Search(ByVal searchReqData As WebSearch.SearchData.SearchRequestData, ByVal context As System.Web.HttpContext, ByRef resultCount As Integer) As Jallavik.Cms.WebSearch.SearchData.SearchResponseData()
            Dim responseData() As Jallavik.Cms.WebSearch.SearchData.SearchResponseData
            Try
                Dim request As New CommonApi
                searchReqData.UserId = request.RequestInformationRef.UserId

                Dim newSearchMgr As New Jallavik.Cms.SearchManager()
                responseData = newSearchMgr.Search(searchReqData, context, resultCount)
            Finally
                Me.restoreActualUserID(Jallavik.Cms.API.CmsApi.InstanceType.Search)
            End Try

            Return responseData
        End Function
        ''' <summary>
        ''' Variant with only the suggested-results table; no private table is passed to the inner
        ''' search.
        ''' </summary>
        Public Function Search(ByVal searchReqData As WebSearch.SearchData.SearchRequestData, ByVal context As System.Web.HttpContext, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable) As Jallavik.Cms.WebSearch.SearchData.SearchResponseData()
            Dim responseData() As Jallavik.Cms.WebSearch.SearchData.SearchResponseData
            Try
                Dim request As New CommonApi
                searchReqData.UserId = request.RequestInformationRef.UserId

                Dim newSearchMgr As New Jallavik.Cms.SearchManager()
                responseData = newSearchMgr.Search(searchReqData, context, resultCount, suggestedResultTable)
            Finally
                Me.restoreActualUserID(Jallavik.Cms.API.CmsApi.InstanceType.Search)
            End Try

            Return responseData
        End Function
        ''' <summary>
        ''' Full variant passing both table slots; the caller's searchReqData keeps the overwritten
        ''' UserId after the call.
        ''' </summary>
        Public Function Search(ByVal searchReqData As WebSearch.SearchData.SearchRequestData, ByVal context As System.Web.HttpContext, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable, ByRef privateResultTable As DataTable) As Jallavik.Cms.WebSearch.SearchData.SearchResponseData()
            Dim responseData() As Jallavik.Cms.WebSearch.SearchData.SearchResponseData
            Try
                Dim request As New CommonApi
                searchReqData.UserId = request.RequestInformationRef.UserId

                Dim newSearchMgr As New Jallavik.Cms.SearchManager()
                responseData = newSearchMgr.Search(searchReqData, context, resultCount, suggestedResultTable, privateResultTable)
            Finally
                Me.restoreActualUserID(Jallavik.Cms.API.CmsApi.InstanceType.Search)
            End Try

            Return responseData
        End Function

        ''' <summary>
        ''' Returns category strings instead of result records; index and count are passed as given
        ''' for paging, and resultCount comes back only as the inner call sets it.
        ''' </summary>
        Public Function SearchForCategories(ByVal searchReqData As WebSearch.SearchData.SearchRequestData, ByVal context As System.Web.HttpContext, ByVal index As Integer, ByVal count As Integer, ByRef resultCount As Integer) As String()
            Dim responseData() As String
            Try
                Dim request As New CommonApi
                searchReqData.UserId = request.RequestInformationRef.UserId

                Dim newSearchMgr As New Jallavik.Cms.SearchManager()
                responseData = newSearchMgr.SearchForCategories(searchReqData, context, index, count, resultCount)
            Finally
                Me.restoreActualUserID(Jallavik.Cms.API.CmsApi.InstanceType.Search)
            End Try

            Return responseData
        End Function
        ''' <summary>
        ''' Category search that also passes the suggested and private table slots by reference.
        ''' </summary>
        Public Function SearchForCategories(ByVal searchReqData As WebSearch.SearchData.SearchRequestData, ByVal context As System.Web.HttpContext, ByVal index As Integer, ByVal count As Integer, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable, ByRef privateResultTable As DataTable) As String()
            Dim responseData() As String
            Try
                Dim request As New CommonApi
                searchReqData.UserId = request.RequestInformationRef.UserId

                Dim newSearchMgr As New Jallavik.Cms.SearchManager()
                responseData = newSearchMgr.SearchForCategories(searchReqData, context, index, count, resultCount, suggestedResultTable, privateResultTable)
            Finally
                Me.restoreActualUserID(Jallavik.Cms.API.CmsApi.InstanceType.Search)
            End Try

            Return responseData
        End Function

        ''' <summary>
        ''' Returns the results as a DataSet; searchParams is handed to the inner SearchTable
        ''' untouched, so its format is set there.
        ''' </summary>
        Public Function SearchTable(ByVal searchReqData As WebSearch.SearchData.SearchRequestData, ByVal searchParams As String, ByVal context As System.Web.HttpContext, ByRef resultCount As Integer) As DataSet
            Dim table As DataSet
            Try
                Dim request As New CommonApi
                searchReqData.UserId = request.RequestInformationRef.UserId

                Dim newSearchMgr As New Jallavik.Cms.SearchManager()
                table = newSearchMgr.SearchTable(searchReqData, searchParams, context, resultCount)
            Finally
                Me.restoreActualUserID(Jallavik.Cms.API.CmsApi.InstanceType.Search)
            End Try

            Return table
        End Function
        ''' <summary>
        ''' DataSet variant that also forwards both ByRef table slots.
        ''' </summary>
        Public Function SearchTable(ByVal searchReqData As WebSearch.SearchData.SearchRequestData, ByVal searchParams As String, ByVal context As System.Web.HttpContext, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable, ByRef privateResultTable As DataTable) As DataSet
            Dim table As DataSet
            Try
                Dim request As New CommonApi
                searchReqData.UserId = request.RequestInformationRef.UserId

                Dim newSearchMgr As New Jallavik.Cms.SearchManager()
                table = newSearchMgr.SearchTable(searchReqData, searchParams, context, resultCount, suggestedResultTable, privateResultTable)
            Finally
                Me.restoreActualUserID(Jallavik.Cms.API.CmsApi.InstanceType.Search)
            End Try

            Return table
        End Function

        ''' <summary>
        ''' IndexSearchRequestData overload with the same UserId stamping and forwarding, and only a
        ''' ByRef result count.
        ''' </summary>
        Public Function Search(ByVal indexSearchReqData As WebSearch.SearchData.IndexSearchRequestData, ByVal context As System.Web.HttpContext, ByRef resultCount As Integer) As Jallavik.Cms.WebSearch.SearchData.SearchResponseData()
            Dim responseData() As Jallavik.Cms.WebSearch.SearchData.SearchResponseData
            Try
                Dim request As New CommonApi
                indexSearchReqData.UserId = request.RequestInformationRef.UserId

                Dim newSearchMgr As New Jallavik.Cms.SearchManager()
                responseData = newSearchMgr.Search(indexSearchReqData, context, resultCount)
            Finally
                Me.restoreActualUserID(Jallavik.Cms.API.CmsApi.InstanceType.Search)
            End Try

            Return responseData
        End Function

    End Class
End Namespace
