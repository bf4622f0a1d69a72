' Turns a flat collection of folder records into a nested folder tree, and passes form submissions
' to pluggable form strategies before and after they happen. The recursive helper copies one
' folder's fields and adds a subtree for each direct child. The strategy list is loaded once and
' shared by both submit hooks. Option Strict Off is needed for the late-bound indexing of folder
' records.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports Jallavik.Cms.API.Collection.TypeMapper
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Extensibility
Imports Jallavik.Cms.Extensibility.Collection
Imports Jallavik.Cms.Extensibility.Content
Imports Jallavik.Cms.Framework.Cache
Imports Jallavik.Cms.Interfaces.Settings
Imports Jallavik.Cms.Settings
Imports Jallavik.Cms.Workarea.PermissionData

Imports System
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Reflection

Partial Public Class EkModule

#Region "FOLDER ACCESS ROUTINES"

	''' <summary>
	''' Returns a collection with at most one entry: the matching folder's fields keyed by name,
	''' followed by unkeyed recursive results for each direct child. For example, records A(id 1,
	''' parent 0) and B(id 2, parent 1) with inFolderid 1 give [A fields, [B fields]]. It returns an
	''' empty collection when no record matches.
	''' </summary>
	Private Function pGetFoldRecurs(ByVal inFolderid As Long, ByVal inCol As Collection) As Collection
        Dim iRes As New Collection
        Dim oItem As Object
        Dim oChild As Object
		Dim bDone As Boolean
		Dim cFold As New Collection

		bDone = False
		For Each oItem In inCol
            ' Only items whose runtime type is Collection are read as folder records; any other
            ' item is skipped.
            Select Case oItem.GetType().Name.ToLower()
                Case "collection"
                    If (oItem("folder_id") = inFolderid) Then
                        cFold = New Collection
                        cFold.Add(oItem("folder_id"), "folder_id")
                        cFold.Add(oItem("parent_id"), "parent_id")
                        cFold.Add(oItem("folder_name"), "folder_name")
                        cFold.Add(oItem("folder_description"), "folder_description")
                        cFold.Add(oItem("inherit_permissions"), "inherit_permissions")
                        cFold.Add(oItem("inherit_permissions_from"), "inherit_permissions_from")
                        cFold.Add(oItem("inherit_xml"), "inherit_xml")
                        cFold.Add(oItem("inherit_xml_from"), "inherit_xml_from")
                        cFold.Add(oItem("private_content"), "private_content")
                        cFold.Add(oItem("style_sheet"), "style_sheet")
                        cFold.Add(oItem("approval_method"), "approval_method")
                        cFold.Add(oItem("inherit_meta"), "inherit_meta")
                        cFold.Add(oItem("inherit_meta_from"), "inherit_meta_from")
                        For Each oChild In inCol
                            Select Case oChild.GetType().Name.ToLower()
                                Case "collection"
                                    ' The self-id check keeps a record that names itself as its
                                    ' parent from recursing into itself without end.
                                    If (oChild("parent_id") = inFolderid) And (oChild("folder_id") <> inFolderid) Then
                                        cFold.Add(Me.pGetFoldRecurs(oChild("folder_id"), inCol))
                                    End If
                            End Select
                        Next
                        iRes.Add(cFold)
                        ' Stops at the first match, so later records with the same folder_id are
                        ' ignored.
                        Exit For
                    End If
            End Select
		Next

		Return (iRes)

	End Function

#End Region

#Region "Events"

    Private _formStrategyList As List(Of Extensibility.Content.FormStrategy)

    Protected ReadOnly Property FormStrategyList() As List(Of Extensibility.Content.FormStrategy)
        Get
            ' The list is fetched under the "Form" key on first access and reused by this instance
            ' after that.
            If Me._formStrategyList Is Nothing Then
                Me._formStrategyList = ObjectFactory.GetStrategyList(Of Extensibility.Content.FormStrategy)("Form")
            End If
            Return Me._formStrategyList
        End Get
    End Property

    Protected Sub OnBeforeFormSubmit(ByVal formData As FormData, ByVal submittedFormData As FormSubmittedData, ByVal formXml As String)
        Dim cmsEventArgs As Extensibility.CmsEventArgs
        For Each strategy As Extensibility.Content.FormStrategy In Me.FormStrategyList
            ' New event args are built for each strategy, so one strategy's changes to the args
            ' are not seen by the next.
            cmsEventArgs = New Extensibility.CmsEventArgs(submittedFormData.FormDataID, Me.m_RequestInfo)
            strategy.OnBeforeSubmit(formData, submittedFormData, formXml, cmsEventArgs)
            ' Called right after each strategy with the name OnBeforeFormSubmit; if it throws, the
            ' remaining strategies do not run.
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, cmsEventArgs)
        Next
    End Sub

    Protected Sub OnAfterFormSubmit(ByVal formData As FormData, ByVal submittedFormData As FormSubmittedData, ByVal formXml As String)
        Dim cmsEventArgs As Extensibility.CmsEventArgs
        For Each strategy As Extensibility.Content.FormStrategy In Me.FormStrategyList
            cmsEventArgs = New Extensibility.CmsEventArgs(submittedFormData.FormDataID, Me.m_RequestInfo)
            ' Unlike the before hook, no cancel check follows each after-submit call.
            strategy.OnAfterSubmit(formData, submittedFormData, formXml, cmsEventArgs)
        Next
    End Sub

#End Region

End Class
