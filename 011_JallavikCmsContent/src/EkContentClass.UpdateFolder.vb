' Updates a folder by copying a FolderData request into a keyed VB Collection and passing it to
' UpdateFolderPropertiesv2_0, which does the actual update. Most request fields are copied under
' fixed key names. Others are first derived: library directories, a default XML configuration,
' mutually exclusive publish flags, cleaned domain names and comma-joined taxonomy and flag ids.
Imports Jallavik.Cms.Common
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Drawing.Drawing2D
Imports System.Collections.ObjectModel
Imports System.Web.HttpContext
Imports Jallavik.Cms.Content.EkContentEvent.EkEvents
Imports Jallavik.Cms
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.API.Content
Imports Jallavik.Cms.API
Imports Jallavik.Cms.ObjectFactory
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Metadata
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Interfaces.QueryStringParser
Imports Jallavik.Cms.Framework.Application

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

    ''' <summary>
    ''' Update a folder with details
    ''' </summary>
    ''' <param name="request">Folder details</param>
    Public Sub UpdateFolder(ByVal request As FolderData)
        ' Collection keys must be unique, so adding any key twice throws. Each branch below adds
        ' each of its keys exactly once.
        Dim myCollection As New Collection
        With myCollection
            .Add(request.Name, "FolderName")
            .Add(request.Description, "FolderDescription")
            .Add(request.ParentId, "ParentID")
            .Add(request.TemplateFileName, "TemplateFileName")
            .Add(request.StyleSheet, "StyleSheet")
            .Add(request.SitemapInherited, "SitemapPathInherit")
            .Add(request.SitemapPath, "SitemapPath")
            .Add(request.Id, "FolderID")
            .Add(request.MetaInherited, "InheritMetadata")
            .Add(request.MetaInheritedFrom, "InheritMetadataFrom")
            .Add(request.IsContentSearchableInherited, "IsContentSearchableInherited")
            .Add(request.IsContentSearchableInheritedFrom, "IsContentSearchableInheritedFrom")
            .Add(request.IscontentSearchable, "IscontentSearchable")

            .Add(request.DisplaySettings, "DisplaySettings")
            .Add(request.IsDisplaySettingsInherited, "IsDisplaySettingsInherited")
            .Add(request.DisplaySettingsInheritedFrom, "DisplaySettingsInheritedFrom")

            .Add(request.IsAliasInherited, "InheritAlias")
            .Add(request.AliasInheritedFrom, "InheritAliasFrom")
            .Add(request.AliasRequired, "AliasRequired")
            Dim LibraryManager As New Jallavik.Cms.Library.EkLibrary(m_RequestInfo)
            Dim libReturn As Collection
            Dim settingsKey As String
            ' The image and file directory settings come from the library settings, not from the
            ' request. Each is passed through TellaraMapPath and stored under an Abs key.
            libReturn = LibraryManager.GetLibrarySettingsv2_0()
            settingsKey = libReturn.Item("ImageDirectory")
            .Add(Jallavik.Cms.Common.EkFunctions.TellaraMapPath(settingsKey), "AbsImageDirectory")
            settingsKey = libReturn.Item("FileDirectory")
            .Add(Jallavik.Cms.Common.EkFunctions.TellaraMapPath(settingsKey), "AbsFileDirectory")
            .Add(request.IsXmlInherited, "XmlInherited")

            Dim xmlConfig As XmlConfigData = Nothing
            If request.XmlConfiguration IsNot Nothing Then
                ' Only the first configuration marked IsDefault is sent. If there is none, or the
                ' list is Nothing, the XmlConfiguration key is left out.
                xmlConfig = request.XmlConfiguration.FirstOrDefault(Function(n) n.IsDefault)
            End If
            If xmlConfig IsNot Nothing Then
                .Add(xmlConfig.Id, "XmlConfiguration")
            End If

            ' PDF takes precedence. When both request flags are set, only PublishPdfActive is
            ' stored as True.
            If request.PublishPdfActive Then
                .Add(True, "PublishPdfActive")
                .Add(False, "PublishHtmlActive")
            ElseIf request.PublishHtmlActive Then
                .Add(False, "PublishPdfActive")
                .Add(True, "PublishHtmlActive")
            Else
                .Add(False, "PublishPdfActive")
                .Add(False, "PublishHtmlActive")
            End If

            ' The stored flag is the inverse of request.Inherited, so a folder that does not
            ' inherit gets True.
            If request.Inherited = False Then
                .Add(True, "break_inherit_button")
            Else
                .Add(False, "break_inherit_button")
            End If

            ' In VB a Nothing string compares equal to "", so a Nothing domain counts as empty
            ' here. At least one domain must be non-empty for the domain keys to be written.
            If request.IsDomainFolder AndAlso ((request.DomainProduction <> "") Or (request.DomainStaging <> "")) Then
                .Add(True, "IsDomainFolder")
                Dim strDomainStaging As String = request.DomainStaging
                Dim strDomainProduction As String = request.DomainProduction
                If (strDomainStaging Is Nothing) Then
                    strDomainStaging = ""
                End If
                If (strDomainProduction Is Nothing) Then
                    strDomainProduction = ""
                End If
                ' Only one trailing slash is removed, so a value ending in "//" keeps one slash.
                If strDomainStaging.EndsWith("/") Then
                    strDomainStaging = strDomainStaging.Substring(0, strDomainStaging.Length - 1)
                End If
                If strDomainProduction.EndsWith("/") Then
                    strDomainProduction = strDomainProduction.Substring(0, strDomainProduction.Length - 1)
                End If

                ' An empty staging domain falls back to production. For example, production
                ' "host/" with staging Nothing stores "host" under both keys.
                If (strDomainStaging = "") Then
                    strDomainStaging = strDomainProduction
                End If

                .Add(strDomainStaging, "DomainStaging")
                .Add(strDomainProduction, "DomainProduction")
            Else
                ' In this branch no DomainStaging or DomainProduction keys are added.
                ' IsDomainFolder may still be True when both domains are empty.
                .Add(request.IsDomainFolder, "IsDomainFolder")
            End If

            .Add(request.TaxonomyInherited, "InheritTaxonomy")
            .Add(request.TaxonomyInheritedFrom, "InheritTaxonomyFrom")
            .Add(request.CategoryRequired, "CategoryRequired")
            Dim taxObj As TaxonomyBaseData
            Dim strTax As String = ""
            ' Taxonomy ids are joined with commas and no trailing separator. For example, ids 4
            ' and 9 give "4,9". A Nothing or empty array gives "".
            If (Not (request.FolderTaxonomy) Is Nothing) AndAlso request.FolderTaxonomy.Length > 0 Then
                For Each taxObj In request.FolderTaxonomy
                    If (strTax.Length = 0) Then
                        strTax = strTax & CStr(taxObj.TaxonomyId)
                    Else
                        strTax = strTax & "," & CStr(taxObj.TaxonomyId)
                    End If
                Next
            End If
            .Add(strTax, "TaxonomyList")
            .Add(request.FlagInherited, "InheritFlag")
            .Add(request.FlagInheritedFrom, "InheritFlagFrom")
            Dim flagObj As FlagDefData
            Dim strFlag As String = ""
            ' Flag ids are joined the same way as the taxonomy ids above.
            If (Not (request.FolderFlags) Is Nothing) AndAlso request.FolderFlags.Length > 0 Then
                For Each flagObj In request.FolderFlags
                    If strFlag.Length = 0 Then
                        strFlag &= CStr(flagObj.ID)
                    Else
                        strFlag &= "," & CStr(flagObj.ID)
                    End If
                Next
            End If
            ' Passing Nothing for the before and after positions appends the item like a plain
            ' Add.
            .Add(strFlag, "FlagList", Nothing, Nothing)
        End With
        ' Every key added above is consumed by UpdateFolderPropertiesv2_0. This method itself
        ' neither writes nor returns anything.
        Me.UpdateFolderPropertiesv2_0(myCollection)
    End Sub
End Class
