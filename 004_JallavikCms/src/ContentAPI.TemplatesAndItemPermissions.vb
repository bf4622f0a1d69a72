' Converts results from the content engine behind EkContentRef into typed arrays of languages,
' templates, XML configurations, approvals and unassigned permissions. Most methods receive a
' 1-based VB Collection whose items are keyed row collections. They copy each row's fields into a
' new data object at the zero-based position x - 1. Each method passes any exception to
' EkException.ThrowException, and if that call returns, the method returns whatever it built so
' far. The two-argument GetAllXmlConfigurations and the FilterType-less GetPermissionsByItem
' overload add default arguments and delegate to their fuller overloads.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Content

Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Framework.Organization

Partial Public Class ContentAPI
    Inherits CommonApi

    ''' <summary>
    ''' Gets the languages the engine offers for adding or viewing the item with this Id, one
    ''' LanguageData per row.
    ''' </summary>
    Public Function DisplayAddViewLanguage(ByVal Id As Long) As LanguageData()

        Dim colLanguages As Microsoft.VisualBasic.Collection
        Dim ReturnObj As LanguageData() = Nothing

        Try
            colLanguages = EkContentRef.DisplayAddViewLanguage(Id)

            ' With zero rows ReturnObj stays Nothing rather than becoming an empty array, so
            ' callers must check for Nothing.
            If colLanguages.Count > 0 Then

                ReDim ReturnObj(colLanguages.Count - 1)
                Dim x As Integer = 0
                ' The Collection is 1-based and the array is 0-based. With 3 rows, ReDim creates
                ' slots 0..2, and row x = 1 fills slot 0 while row x = 3 fills slot 2.
                For x = 1 To colLanguages.Count
                    ReturnObj(x - 1) = New LanguageData
                    ' CInt and CStr throw when a column value can't be converted, and that
                    ' exception goes to the Catch block.
                    ReturnObj(x - 1).Id = CInt(colLanguages(x).Item("ID"))
                    ReturnObj(x - 1).LocalName = CStr(colLanguages(x).Item("LocalName"))
                    ReturnObj(x - 1).Name = CStr(colLanguages(x).Item("Name"))
                    ReturnObj(x - 1).Type = CStr(colLanguages(x).Item("Type"))
                    ReturnObj(x - 1).XmlLang = CStr(colLanguages(x).Item("XmlLang"))
                Next

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ReturnObj
    End Function

    ''' <summary>
    ''' OrderBy is passed to the engine unchanged. As with the language list, an empty result
    ''' returns Nothing.
    ''' </summary>
    Public Function GetAllTemplates(ByVal OrderBy As String) As TemplateData()

        Dim ReturnObj As TemplateData() = Nothing

        Try
            Dim cTemplate As Collection = EkContentRef.GetAllTemplatesv2_0(OrderBy)
            If cTemplate.Count > 0 Then
                ReDim ReturnObj(cTemplate.Count - 1)
                Dim x As Integer = 0
                For x = 1 To cTemplate.Count
                    ReturnObj(x - 1) = New TemplateData
                    ReturnObj(x - 1).Id = CLng(cTemplate(x).Item("TemplateId"))

                    ' SubType arrives as a loosely typed value and is converted to Integer before
                    ' the enum cast. VB enum casts don't check the value, so a number with no
                    ' matching member is kept as is.
                    ReturnObj(x - 1).SubType = CType(CInt(cTemplate(x).Item("SubType")), Jallavik.Cms.Common.EkEnumeration.TemplateSubType)
                    ReturnObj(x - 1).FileName = CStr(cTemplate(x).Item("TemplateFileName"))
                    ReturnObj(x - 1).Description = CStr(cTemplate(x).Item("Description"))
                    ReturnObj(x - 1).TemplateName = CStr(cTemplate(x).Item("TemplateName"))
                    ReturnObj(x - 1).IsToolbarEnabled = CBool(cTemplate(x).Item("IsToolbarEnabled"))

                Next
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ReturnObj
    End Function

    ''' <summary>
    ''' Returns the engine's array directly. The Return Nothing after the Try is reached only if
    ''' ThrowException returns instead of throwing.
    ''' </summary>
    Public Function GetCommunityTemplate(ByVal type As Jallavik.Cms.Common.EkEnumeration.TemplateType) As TemplateData()
        Try
            Return EkContentRef.GetCommunityTemplate(type)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns one TemplateData for the folder, not an array.
    ''' </summary>
    Public Function GetTemplatesByFolderId(ByVal Id As Long) As TemplateData
        Dim ReturnObj As TemplateData = Nothing

        Try

            ReturnObj = EkContentRef.GetTemplateByFolderID(Id)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return ReturnObj
    End Function

    Public Function GetAllXmlConfigurations(ByVal OrderBy As String) As XmlConfigData()
        ' Passing Nothing gives a Nullable without a value, so the fuller overload takes the
        ' unfiltered engine call.
        Return Me.GetAllXmlConfigurations(OrderBy, Nothing)
    End Function

    Public Function GetAllXmlConfigurations(ByVal OrderBy As String, ByVal Type As Nullable(Of Jallavik.Cms.Common.EkEnumeration.XmlConfigType)) As XmlConfigData()
        Dim xmlConfig As New List(Of XmlConfigData)

        Try
            Dim objContent As EkContent = Me.EkContentRef
            Dim collectionData As Collection

            ' The engine has separate overloads for filtered and unfiltered lookups, so the type
            ' is passed only when one was supplied.
            If Type.HasValue Then
                collectionData = objContent.GetAllXmlConfigurations(OrderBy, Type)
            Else
                collectionData = objContent.GetAllXmlConfigurations(OrderBy)
            End If

            ' Results build up in a List, so an empty result gives an empty array here rather than
            ' Nothing.
            If collectionData.Count > 0 Then
                Dim X As Integer = 0
                For X = 1 To collectionData.Count
                    Dim newCollection As New XmlConfigData
                    newCollection.Id = CLng(collectionData.Item(X).Item("collectionId"))
                    newCollection.Title = CStr(collectionData.Item(X).Item("CollectionTitle"))
                    newCollection.Description = CStr(collectionData.Item(X).Item("CollectionDescription"))
                    newCollection.EditXslt = CStr(collectionData.Item(X).Item("EditXslt"))
                    newCollection.SaveXslt = CStr(collectionData.Item(X).Item("SaveXslt"))
                    newCollection.Xslt1 = CStr(collectionData.Item(X).Item("Xslt1"))
                    newCollection.Xslt2 = CStr(collectionData.Item(X).Item("Xslt2"))
                    newCollection.Xslt3 = CStr(collectionData.Item(X).Item("Xslt3"))
                    newCollection.Xslt4 = CStr(collectionData.Item(X).Item("Xslt4"))
                    newCollection.Xslt5 = CStr(collectionData.Item(X).Item("Xslt5"))
                    newCollection.XmlSchema = CStr(collectionData.Item(X).Item("XmlSchema"))
                    newCollection.XmlNameSpace = CStr(collectionData.Item(X).Item("XmlNameSpace"))
                    ' DateCreated and the display dates are kept as strings. LastEditDate is the
                    ' only field converted with CDate, which throws into the Catch if the value
                    ' isn't a date.
                    newCollection.DateCreated = CStr(collectionData.Item(X).Item("DateCreated"))
                    newCollection.XmlAdvConfig = CStr(collectionData.Item(X).Item("XmlAdvConfig"))
                    newCollection.DisplayDateCreated = CStr(collectionData.Item(X).Item("DisplayDateCreated"))
                    newCollection.LastEditDate = CDate(collectionData.Item(X).Item("LastEditDate"))
                    newCollection.DisplayLastEditDate = CStr(collectionData.Item(X).Item("DisplayLastEditDate"))
                    newCollection.EditorFirstName = CStr(collectionData.Item(X).Item("EditorFName"))
                    newCollection.EditorLastName = CStr(collectionData.Item(X).Item("EditorLName"))
                    newCollection.PhysicalPath = CStr(collectionData.Item(X).Item("PhysicalPath"))
                    newCollection.LogicalPath = CStr(collectionData.Item(X).Item("LogicalPath"))
                    newCollection.DefaultXslt = CStr(collectionData.Item(X).Item("DefaultXslt"))
                    xmlConfig.Add(newCollection)
                Next

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return xmlConfig.ToArray
    End Function

    ''' <summary>
    ''' Asks the engine for the approvers of an item. It passes the item Id and request type in an
    ''' options Collection, not as separate parameters.
    ''' </summary>
    Public Function GetItemApprovals(ByVal Id As Long, ByVal ItemType As String) As ApprovalItemData()

        Dim colApproval As Microsoft.VisualBasic.Collection
        Dim ReturnObj As ApprovalItemData() = Nothing

        Try
            Dim objApprovals As EkContent = Me.EkContentRef
            Dim options As New Collection()

            ' The keys "ItemID" and "RequestType" are how GetItemApprovalsv2_0 receives these
            ' values from the options Collection.
            options.Add(Id, "ItemID", Nothing, Nothing)
            options.Add(ItemType, "RequestType", Nothing, Nothing)

            ' get the list of item approvals
            colApproval = objApprovals.GetItemApprovalsv2_0(options)

            If colApproval.Count > 0 Then
                ReDim ReturnObj(colApproval.Count - 1)
                Dim x As Integer = 0
                For x = 1 To colApproval.Count
                    ReturnObj(x - 1) = New ApprovalItemData
                    ' Convert.ToString maps Nothing to an empty string. So a missing or blank
                    ' numeric column leaves UserId at its default instead of making CLng fail. The
                    ' same guard is used for each numeric field below.
                    If (Convert.ToString(GetValue(colApproval(x), "UserID", Nothing)) <> "") Then
                        ReturnObj(x - 1).UserId = CLng(GetValue(colApproval(x), "UserID", Nothing))
                    End If
                    If (Convert.ToString(GetValue(colApproval(x), "UserGroupID", Nothing)) <> "") Then
                        ReturnObj(x - 1).GroupId = CLng(GetValue(colApproval(x), "UserGroupID", Nothing))
                    End If
                    ' String columns are copied without the blank check, because CStr doesn't need
                    ' a number.
                    ReturnObj(x - 1).UserName = CStr(GetValue(colApproval(x), "UserName", Nothing))
                    ReturnObj(x - 1).GroupName = CStr(GetValue(colApproval(x), "UserGroupName", Nothing))
                    ReturnObj(x - 1).DisplayUserName = CStr(GetValue(colApproval(x), "DisplayUserName", Nothing))
                    ReturnObj(x - 1).DisplayUserGroupName = CStr(GetValue(colApproval(x), "DisplayUserGroupName", Nothing))
                    ReturnObj(x - 1).UserDomain = CStr(GetValue(colApproval(x), "Domain", Nothing))
                    ReturnObj(x - 1).UserGroupDomain = CStr(GetValue(colApproval(x), "UserGroupDomain", Nothing))
                    If (Convert.ToString(GetValue(colApproval(x), "ContentId", Nothing)) <> "") Then
                        ReturnObj(x - 1).ContentId = CLng(GetValue(colApproval(x), "ContentId", Nothing))
                    End If
                    If (Convert.ToString(GetValue(colApproval(x), "FolderId", Nothing)) <> "") Then
                        ReturnObj(x - 1).FolderId = CLng(GetValue(colApproval(x), "FolderId", Nothing))
                    End If
                    ' The row key is spelled "ApprovalLangauge", and so is the property. Both must
                    ' stay as they are to match the engine's row.
                    If (Convert.ToString(GetValue(colApproval(x), "ApprovalLangauge", Nothing)) <> "") Then
                        ReturnObj(x - 1).ApprovalLangauge = CInt(GetValue(colApproval(x), "ApprovalLangauge", Nothing))
                    End If
                    If (Convert.ToString(GetValue(colApproval(x), "ApprovalOrder", Nothing)) <> "") Then
                        ReturnObj(x - 1).ApprovalOrder = CInt(GetValue(colApproval(x), "ApprovalOrder", Nothing))
                    End If
                Next
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try


        Return ReturnObj
    End Function

    ' Security permission
    Public Function GetPermissionsByItem( _
ByVal Id As Long, _
ByVal ItemType As String, _
ByVal UserId As Long, _
ByVal UserGroupList As String, _
Optional ByVal PermissionType As PermissionUserType = PermissionUserType.All, _
Optional ByVal PermissionRequest As PermissionRequestType = PermissionRequestType.All, _
Optional ByVal pagingInfo As PagingInfo = Nothing) As UserGroupData()
        ' Supplies "All" as the FilterType and forwards every other argument unchanged.
        Return Me.GetPermissionsByItem( _
Id, _
ItemType, _
UserId, _
UserGroupList, _
"All", _
PermissionType, _
PermissionRequest, _
pagingInfo)
    End Function

    ''' <summary>
    ''' Returns users or groups that have no permission on the item yet. This happens only when
    ''' PermissionRequest is UnAssigned. Every other request gives an empty array.
    ''' </summary>
    Public Function GetPermissionsByItem( _
ByVal Id As Long, _
ByVal ItemType As String, _
ByVal UserId As Long, _
ByVal UserGroupList As String, _
ByVal FilterType As String, _
Optional ByVal PermissionType As PermissionUserType = PermissionUserType.All, _
Optional ByVal PermissionRequest As PermissionRequestType = PermissionRequestType.All, _
Optional ByVal pagingInfo As PagingInfo = Nothing) As UserGroupData()
        Dim ReturnObj As New List(Of UserGroupData)
        Try
            ' A missing pagingInfo gets a new one built from the request's configured page size.
            ' The engine call then always receives a paging object.
            If pagingInfo Is Nothing Then
                pagingInfo = New PagingInfo(Me.RequestInformationRef.PagingSize)
            End If

            Dim objGroup As EkContent = Me.EkContentRef


            ' Both conditions are checked together. Cms with UnAssigned lists ordinary users
            ' (UserTypes.User). Membership with UnAssigned lists community members. The defaults
            ' All/All match neither branch, so ReturnObj stays the empty list.
            If PermissionType = PermissionUserType.Cms And PermissionRequest = PermissionRequestType.UnAssigned Then
                ReturnObj = objGroup.GetUnassignedPermissionList(Id, ItemType, UserTypes.User, pagingInfo, FilterType)
            ElseIf PermissionType = PermissionUserType.Membership And PermissionRequest = PermissionRequestType.UnAssigned Then
                ReturnObj = objGroup.GetUnassignedPermissionList(Id, ItemType, UserTypes.Community_Member, pagingInfo, FilterType)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        ' Converts the engine's list, or the initial empty list, to an array for the caller.
        Return ReturnObj.ToArray()
    End Function

End Class
