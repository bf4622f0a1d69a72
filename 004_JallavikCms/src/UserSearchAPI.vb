' Runs user searches through the shared search provider and turns the returned DataTable into
' UserSearchData records. Generic document columns are mapped onto user fields, and each user's
' distance from the requester's position is computed. A second entry point builds taxonomy tree
' XML from category search results and returns an empty string on any failure. The class holds no
' state between calls.
Imports System
Imports System.Collections.Generic
Imports System.Web
Imports Jallavik.Cms.WebSearch
Imports Jallavik.Cms.WebSearch.SearchData
Imports System.Linq
Imports Jallavik.Cms.Common

Public Class UserSearchAPI

    Public Sub New()

    End Sub

    Public Sub Initialize()

    End Sub

    Public Function Search(ByVal searchRequest As SearchRequestData, ByVal context As HttpContext, ByRef resultCount As Integer) As UserSearchData()
        Dim userResults As UserSearchData()
        Try
            ' The object type is overwritten here whatever the caller set, so this method always
            ' searches for users.
            searchRequest.SearchObjectType = SearchData.SearchForType.User
            resultCount = 0

            ' The provider's DataTable goes straight into the mapping below, which uses the
            ' request's coordinates and metadata list.
            Dim searchResult = Manager.Provider.Search(searchRequest, context, resultCount, Nothing)

            userResults = MakeUserSearchResponseData(searchResult, searchRequest)

            Return userResults

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function MakeUserSearchResponseData(ByVal table As DataTable, ByVal searchRequest As SearchRequestData) As UserSearchData()
        Dim userData As New List(Of UserSearchData)
        Dim data As UserSearchData
        ' An empty array, never Nothing, is returned when the table is Nothing or has no rows.
        If (IsNothing(table) = False) Then
            If table.Rows.Count > 0 Then
                For i As Integer = 0 To table.Rows.Count - 1
                    data = New UserSearchData
                    ' Each column is copied only when it is not DBNull, so a missing value leaves
                    ' that field at its UserSearchData default.
                    If Not Convert.IsDBNull(table.Rows(i).Item("ContentID64")) Then
                        data.UserID = CType(table.Rows(i).Item("ContentID64"), Long)
                    End If
                    If Not Convert.IsDBNull(table.Rows(i).Item("EDescription")) Then
                        data.Avatar = CType(table.Rows(i).Item("EDescription"), String)
                    End If
                    If Not Convert.IsDBNull(table.Rows(i).Item("DocSubject")) Then
                        data.DisplayName = CType(table.Rows(i).Item("DocSubject"), String)
                    End If
                    If Not Convert.IsDBNull(table.Rows(i).Item("DocAuthor")) Then
                        data.FirstName = CType(table.Rows(i).Item("DocAuthor"), String)
                    End If
                    If Not Convert.IsDBNull(table.Rows(i).Item("DocLastAuthor")) Then
                        data.LastName = CType(table.Rows(i).Item("DocLastAuthor"), String)
                    End If
                    If Not Convert.IsDBNull(table.Rows(i).Item("DocKeywords")) Then

                        ' Keywords are split on commas without trimming, so "a, b" yields "a" and
                        ' " b".
                        data.PersonalTags = CType(table.Rows(i).Item("DocKeywords"), String).Split(","c)
                    End If

                    If Not Convert.IsDBNull(table.Rows(i).Item("FolderName")) Then
                        data.UserName = CType(table.Rows(i).Item("FolderName"), String)
                    End If
                    If Not Convert.IsDBNull(table.Rows(i).Item("MapLatitude")) Then
                        data.Latitude = CType(table.Rows(i).Item("MapLatitude"), Double)
                    End If
                    If Not Convert.IsDBNull(table.Rows(i).Item("MapLongitude")) Then
                        data.Longitude = CType(table.Rows(i).Item("MapLongitude"), Double)
                    End If
                    If Not Convert.IsDBNull(table.Rows(i).Item("MapAddress")) Then
                        data.Address = CType(table.Rows(i).Item("MapAddress"), String)
                    End If
                    If Not Convert.IsDBNull(table.Rows(i).Item("FolderId64")) Then
                        ' The numeric FolderId64 value is converted to Boolean, so 0 becomes False
                        ' and any other number becomes True.
                        data.PrivateProfile = CType(table.Rows(i).Item("FolderId64"), Boolean)
                    End If
                    If Not Convert.IsDBNull(table.Rows(i).Item("docappname")) Then
                        data.EmailAddress = table.Rows(i).Item("docappname").ToString().Split()(0)
                    End If
                    If Not Convert.IsDBNull(table.Rows(i).Item("ExpiryType")) Then
                        data.IsUserOrGroup = CInt(table.Rows(i).Item("ExpiryType"))
                    End If
                    ' Distance is computed for every row, including rows whose map columns were
                    ' DBNull. In that case the record's unset latitude and longitude are used.
                    data.Distance = SearchManager.Distance(searchRequest.CurrentLatitude, searchRequest.CurrentLongitude, data.Latitude, data.Longitude)
                    userData.Add(data)
                Next

                ' The results are sorted only when the metadata list has more than one entry and
                ' the first name is exactly the lowercase "maplatitude". Otherwise the provider's
                ' row order is kept.
                If searchRequest.MetaDataNameList IsNot Nothing AndAlso
                        searchRequest.MetaDataNameList.Length > 1 AndAlso
                        searchRequest.MetaDataNameList(0).MetaName = "maplatitude" Then
                    Dim comparer As IComparer(Of UserSearchData) = New UserResponseComparer()
                    userData.Sort(comparer)
                End If

            End If
        End If
        Return userData.ToArray
    End Function
#Region "Counting Search "
    Public Function SearchForCategories(ByVal searchRequest As SearchRequestData, context As HttpContext, ByVal searchCategories As String) As String
        Dim resultString As String = String.Empty
        Try
            ''Set xml string for the treeview control based on the current search conditions. 
            resultString = Utils.GetTaxonomyTreeXml(Manager.Provider.SearchForCategories(searchRequest, context), searchCategories)


        Catch ex As Exception
            ' Any failure in the provider call or in building the XML is swallowed, and the caller
            ' gets an empty string.
            resultString = String.Empty
        Finally
            ' Assigning to the function name inside Finally sets the return value on both the
            ' success path and the failure path.
            SearchForCategories = resultString
        End Try
    End Function


#End Region

End Class
