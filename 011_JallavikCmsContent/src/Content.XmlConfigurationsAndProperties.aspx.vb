Imports Jallavik.Cms
Imports Jallavik.Cms.Common

Partial Public Class EkContent
    Implements DataIO.IPermission

#Region " AddXmlConfiguration"

    Public Function AddXmlConfiguration(ByVal XmlData As Collection) As Long
        Dim RtnVal As Long
        Dim colAddXmlConfig As New Collection
        Dim colGetRecord As New Collection
        Dim colAllRecords As New Collection
        Dim PhysicalPath As String

        Dim allowed As Boolean = False
        Try
            If EkFunctions.DoesKeyExist(XmlData, "Type") AndAlso XmlData("Type") = EkEnumeration.XmlConfigType.CatalogDefinition Then
                allowed = IsAllowed(0, 0, "users", "IsAdmin", 0) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.AddEditCatalogDefinitions, m_RequestInfo.CallerId, False)
            Else
                allowed = IsAllowed(0, 0, "users", "IsAdmin", 0) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.AddEditXmlConfiguration, m_RequestInfo.CallerId, False)
            End If
            If Not allowed Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
            If EkFunctions.DoesKeyExist(XmlData, "Type") Then
                colAddXmlConfig.Add(XmlData("Type"), "Type")
            Else
                colAddXmlConfig.Add(CType(0, Jallavik.Cms.Common.EkEnumeration.XmlConfigType), "Type")
            End If
            If EkFunctions.DoesKeyExist(XmlData, "SecondType") Then
                colAddXmlConfig.Add(XmlData("SecondType"), "SecondType")
            Else
                ' When no SecondType is supplied, it is stored as CatalogEntryType value 0, just
                ' as a missing Type is stored as XmlConfigType 0.
                colAddXmlConfig.Add(CType(0, Jallavik.Cms.Common.EkEnumeration.CatalogEntryType), "SecondType")
            End If
            If EkFunctions.DoesKeyExist(XmlData, "PackageXslt") Then
                colAddXmlConfig.Add(Trim(XmlData("PackageXslt")), "PackageXslt")
            End If
            If EkFunctions.DoesKeyExist(XmlData, "FieldList") Then
                colAddXmlConfig.Add(Trim(XmlData("FieldList")), "FieldList")
            End If
            ' These keys are read without DoesKeyExist, so the caller must supply every one of
            ' them. A missing key makes the Collection indexer throw, and that exception reaches
            ' the Catch like any other failure.
            colAddXmlConfig.Add(Trim(XmlData("CollectionTitle")), "CollectionTitle")
            colAddXmlConfig.Add(Trim(XmlData("CollectionDescription")), "CollectionDescription")
            colAddXmlConfig.Add(Trim(XmlData("EditXslt")), "EditXslt")
            colAddXmlConfig.Add(Trim(XmlData("SaveXslt")), "SaveXslt")
            colAddXmlConfig.Add(Trim(XmlData("Xslt1")), "Xslt1")
            colAddXmlConfig.Add(Trim(XmlData("Xslt2")), "Xslt2")
            colAddXmlConfig.Add(Trim(XmlData("Xslt3")), "Xslt3")
            colAddXmlConfig.Add(Trim(XmlData("Xslt4")), "Xslt4")
            colAddXmlConfig.Add(Trim(XmlData("Xslt5")), "Xslt5")
            ' An empty DefaultXslt is stored as 0. Any other value goes through CLng, so
            ' non-numeric text throws. Unlike the update path, this does not check that the chosen
            ' Xslt slot holds anything.
            If Len(XmlData("DefaultXslt")) = 0 Then
                colAddXmlConfig.Add(0, "DefaultXslt")
            Else
                colAddXmlConfig.Add(CLng(XmlData("DefaultXslt")), "DefaultXslt")
            End If
            colAddXmlConfig.Add(Trim(XmlData("XmlSchema")), "XmlSchema")
            colAddXmlConfig.Add(Trim(XmlData("XmlNameSpace")), "XmlNameSpace")
            colAddXmlConfig.Add(Trim(XmlData("XmlAdvConfig")), "XmlAdvConfig")
            PhysicalPath = Trim(XmlData("PhysicalPath"))
            ' Guarantees a trailing backslash, so "C:\xml" becomes "C:\xml\". An empty path
            ' becomes "\" because Right of an empty string is "".
            If (Right(PhysicalPath, 1) <> "\") Then
                PhysicalPath = PhysicalPath & "\"
            End If

            colAddXmlConfig.Add(PhysicalPath, "PhysicalPath")
            ' LogicalPath always comes from the m_strXmlPath field. Any value the caller passes
            ' under that name is ignored.
            colAddXmlConfig.Add(Trim(m_strXmlPath), "LogicalPath")

            ' Rejects a duplicate title among existing configurations of the same Type only. It
            ' compares against the trimmed title, so a new "Books " clashes with a stored "Books".
            ' The same title under a different Type is allowed.
            colAllRecords = Me.pGetAllXmlConfigurations("title", colAddXmlConfig("Type"))
            For Each colGetRecord In colAllRecords
                If colGetRecord("CollectionTitle") = colAddXmlConfig("CollectionTitle") Then
                    Throw (New Exception(GetMessage("com: xml config title exists")))
                End If
            Next
            ' The Long returned by the data layer's AddXmlConfigurationV40 is passed back
            ' unchanged.
            RtnVal = Me.pAddXmlConfigurationV4(m_iCallerId, colAddXmlConfig)
            Return RtnVal
        Catch ex As Exception
            ' Every failure raised in the Try, including the permission and duplicate-title
            ' exceptions, is handed to EkException.ThrowException.
            EkException.ThrowException(ex)

        Finally
            colAddXmlConfig = Nothing
            colAllRecords = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Adds the caller's id, the editor's first and last names from the user record, and creation
    ''' and edit times to the collection it is given, then hands it to AddXmlConfigurationV40. It
    ''' changes the caller's collection, so passing the same collection twice would throw on the
    ''' duplicate UserID key.
    ''' </summary>
    Private Function pAddXmlConfigurationV4(ByVal UserID As Long, ByVal XmlData As Collection) As Long
        Dim RtnVal As Long
        Dim UserRecordColl As New Collection
        Dim UserRW As New DataIO.EkUserRW(m_RequestInfo)
        Try
            Dim _ContentRW As New DataIO.EkContentRW(m_RequestInfo)
            UserRecordColl = UserRW.GetUserByID(UserID, False, False)

            XmlData.Add(UserID, "UserID")
            XmlData.Add(UserRecordColl("FirstName"), "EditorFName")
            XmlData.Add(UserRecordColl("LastName"), "EditorLName")
            ' DateCreated and LastEditDate come from two separate UtcNow reads, so they can differ
            ' by a few ticks.
            XmlData.Add(System.DateTime.UtcNow, "DateCreated")
            XmlData.Add(System.DateTime.UtcNow, "LastEditDate")
            RtnVal = _ContentRW.AddXmlConfigurationV40(XmlData)

            Return RtnVal
        Catch ex As Exception
            EkException.ThrowException(ex)

        Finally
            UserRecordColl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds the same user and time fields as pAddXmlConfigurationV4. It differs by calling the data
    ''' layer's AddXmlConfiguration and returning its Boolean instead of a Long.
    ''' </summary>
    Private Function pAddXmlConfiguration(ByVal UserID As Long, ByVal XmlData As Collection) As Boolean
        Dim RtnVal As Boolean
        Dim UserRecordColl As New Collection
        Dim UserRW As New DataIO.EkUserRW(m_RequestInfo)
        Try
            Dim _ContentRW As New DataIO.EkContentRW(m_RequestInfo)
            UserRecordColl = UserRW.GetUserByID(UserID, False, False)

            XmlData.Add(UserID, "UserID")
            XmlData.Add(UserRecordColl("FirstName"), "EditorFName")
            XmlData.Add(UserRecordColl("LastName"), "EditorLName")
            XmlData.Add(System.DateTime.UtcNow, "DateCreated")
            XmlData.Add(System.DateTime.UtcNow, "LastEditDate")
            RtnVal = _ContentRW.AddXmlConfiguration(XmlData)

            Return RtnVal
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            UserRecordColl = Nothing
        End Try
    End Function

#End Region

#Region " UpdateXmlConfiguration"

    ''' <summary>
    ''' Uses the same permission rule as AddXmlConfiguration but edits the configuration named by
    ''' CollectionID. Optional keys are passed on only when present, with no defaults. No
    ''' duplicate-title check is made. DefaultXslt is kept only when it points at a filled Xslt
    ''' slot.
    ''' </summary>
    Public Function UpdateXmlConfiguration(ByVal XmlData As Collection) As Boolean
        Dim RtnVal As Boolean
        Dim colAddXmlConfig As New Collection
        Dim PhysicalPath As String
        Dim allowed As Boolean = False
        Try

            ' The role is chosen from the Type in the input, not from the stored configuration. A
            ' request without Type is therefore checked against AddEditXmlConfiguration.
            If EkFunctions.DoesKeyExist(XmlData, "Type") AndAlso XmlData("Type") = EkEnumeration.XmlConfigType.CatalogDefinition Then
                allowed = IsAllowed(0, 0, "users", "IsAdmin", 0) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.AddEditCatalogDefinitions, m_RequestInfo.CallerId, False)
            Else
                allowed = IsAllowed(0, 0, "users", "IsAdmin", 0) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.AddEditXmlConfiguration, m_RequestInfo.CallerId, False)
            End If
            If Not allowed Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
            ' CollectionID must be present and numeric, or CLng or the indexer throws before
            ' anything is written.
            colAddXmlConfig.Add(CLng(XmlData("CollectionID")), "CollectionID")
            colAddXmlConfig.Add(Trim(XmlData("CollectionTitle")), "CollectionTitle")
            colAddXmlConfig.Add(Trim(XmlData("CollectionDescription")), "CollectionDescription")
            colAddXmlConfig.Add(Trim(XmlData("EditXslt")), "EditXslt")
            colAddXmlConfig.Add(Trim(XmlData("SaveXslt")), "SaveXslt")
            colAddXmlConfig.Add(Trim(XmlData("Xslt1")), "Xslt1")
            colAddXmlConfig.Add(Trim(XmlData("Xslt2")), "Xslt2")
            colAddXmlConfig.Add(Trim(XmlData("Xslt3")), "Xslt3")
            colAddXmlConfig.Add(Trim(XmlData("Xslt4")), "Xslt4")
            colAddXmlConfig.Add(Trim(XmlData("Xslt5")), "Xslt5")
            colAddXmlConfig.Add(Trim(XmlData("XmlSchema")), "XmlSchema")
            colAddXmlConfig.Add(Trim(XmlData("XmlNameSpace")), "XmlNameSpace")
            colAddXmlConfig.Add(Trim(XmlData("XmlAdvConfig")), "XmlAdvConfig")
            ' Unlike the add path, a missing Type or SecondType is not defaulted to 0. The key is
            ' simply left out for the data layer.
            If EkFunctions.DoesKeyExist(XmlData, "Type") Then
                colAddXmlConfig.Add(XmlData("Type"), "Type")
            End If
            If EkFunctions.DoesKeyExist(XmlData, "SecondType") Then
                colAddXmlConfig.Add(XmlData("SecondType"), "SecondType")
            End If
            If EkFunctions.DoesKeyExist(XmlData, "PackageXslt") Then
                colAddXmlConfig.Add(Trim(XmlData("PackageXslt")), "PackageXslt")
            End If
            If EkFunctions.DoesKeyExist(XmlData, "FieldList") Then
                colAddXmlConfig.Add(Trim(XmlData("FieldList")), "FieldList")
            End If

            PhysicalPath = Trim(XmlData("PhysicalPath"))
            If (Right(PhysicalPath, 1) <> "\") Then
                PhysicalPath = PhysicalPath & "\"
            End If

            colAddXmlConfig.Add(PhysicalPath, "PhysicalPath")
            colAddXmlConfig.Add(Trim(m_strXmlPath), "LogicalPath")
            ' The slot key is built from the number. DefaultXslt "3" with Xslt3 "" stores 0, and
            ' "3" with Xslt3 "a.xsl" stores 3. A value of 6 reads Xslt6, which must then exist in
            ' XmlData. Empty, zero or negative values store 0.
            If Len(XmlData("DefaultXslt")) > 0 AndAlso CLng(XmlData("DefaultXslt")) > 0 Then
                If Len(XmlData("Xslt" & XmlData("DefaultXslt"))) = 0 Then
                    colAddXmlConfig.Add(0, "DefaultXslt")
                Else
                    colAddXmlConfig.Add(CLng(XmlData("DefaultXslt")), "DefaultXslt")
                End If
            Else
                colAddXmlConfig.Add(0, "DefaultXslt")
            End If
            RtnVal = Me.pUpdateXmlConfiguration(m_iCallerId, colAddXmlConfig)
            Return RtnVal
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            colAddXmlConfig = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds the editor fields like the add helpers but only sets LastEditDate, so the stored
    ''' creation date is not touched here.
    ''' </summary>
    Private Function pUpdateXmlConfiguration(ByVal UserID As Long, ByVal XmlData As Collection) As Boolean
        Dim RtnVal As Boolean
        Dim UserRecordColl As New Collection
        Dim UserRW As New DataIO.EkUserRW(m_RequestInfo)
        Try
            Dim _ContentRW As New DataIO.EkContentRW(m_RequestInfo)
            UserRecordColl = UserRW.GetUserByID(UserID, False, False)

            XmlData.Add(UserID, "UserID")
            XmlData.Add(UserRecordColl("FirstName"), "EditorFName")
            XmlData.Add(UserRecordColl("LastName"), "EditorLName")
            XmlData.Add(System.DateTime.UtcNow, "LastEditDate")
            RtnVal = _ContentRW.UpdateXmlConfiguration(XmlData)

            Return RtnVal
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            UserRecordColl = Nothing
        End Try
    End Function

#End Region

#Region " DeleteXmlConfiguration"

    ''' <summary>
    ''' Unlike add and update, the role check uses the type looked up for the stored configuration
    ''' through GetXMLConfigType. The order is: permission check, then removal of the index
    ''' configuration, then deletion of the configuration row.
    ''' </summary>
    Public Function DeleteXmlConfiguration(ByVal XmlID As Long) As Boolean
        Dim RtnVal As Boolean
        Dim allowed As Boolean = False
        Try
            If (GetXMLConfigType(XmlID) = EkEnumeration.XmlConfigType.CatalogDefinition) Then
                allowed = IsAllowed(0, 0, "users", "IsAdmin", 0) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.AddEditCatalogDefinitions, m_RequestInfo.CallerId, False)
            Else
                allowed = IsAllowed(0, 0, "users", "IsAdmin", 0) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.AddEditXmlConfiguration, m_RequestInfo.CallerId, False)
            End If

            If Not allowed Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
            ' Remove the index profile reference(s) of the document.  This will remove all XPath(s) from the xml index.  This will also remove the xmlconfig/index profile association.
            Dim xmlIndexingMgr As New EkXmlIndexing(m_RequestInfo)
            ' This runs before the configuration row is removed. If pDeleteXmlConfiguration then
            ' fails, the index association has already been taken away.
            xmlIndexingMgr.DeleteXmlIndexConfig(XmlID)

            RtnVal = Me.pDeleteXmlConfiguration(XmlID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return RtnVal
    End Function

    Private Function pDeleteXmlConfiguration(ByVal XmlID As Long) As Boolean
        Dim RtnVal As Boolean
        Try
            Dim _ContentRW As New DataIO.EkContentRW(m_RequestInfo)
            RtnVal = _ContentRW.DeleteXmlConfiguration(XmlID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return RtnVal
    End Function

#End Region

#Region " UpdateContent Methods"

    ''' <summary>
    ''' Allows admins, EditContent role members for this item, CatalogManagement members, and
    ''' AddEditCatalogDefinitions members when the item is a catalog entry. It loads the whole
    ''' content record, swaps its ContentTitle and writes the full record back through
    ''' UpdateContent.
    ''' </summary>
    Public Function UpdateContentTitle(ByVal cId As Long, ByVal Title As String) As Boolean
        Dim rtn As Boolean
        Dim contentD As New Collection

        Try
            If Not (IsAllowed(0, 0, "users", "IsAdmin", 0) OrElse IsARoleMemberForContent(EkEnumeration.CmsRoleIds.EditContent, cId, m_RequestInfo.CallerId, False) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.CatalogManagement, m_RequestInfo.CallerId, False) OrElse (GetContentType(cId) = EkEnumeration.CMSContentType.CatalogEntry AndAlso IsARoleMember(EkEnumeration.CmsRoleIds.AddEditCatalogDefinitions, m_RequestInfo.CallerId, False))) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
            Dim conRW As New DataIO.EkContentRW(m_RequestInfo)
            contentD = conRW.GetContentByID(cId, True, True, True)
            ' Remove comes before Add because Collection.Add throws on an existing key. The new
            ' title is stored as given, without trimming.
            contentD.Remove("ContentTitle")
            contentD.Add(Title, "ContentTitle")
            rtn = conRW.UpdateContent(contentD)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return rtn
    End Function

#End Region

    ''' <summary>
    ''' Uses the same permission set as UpdateContentTitle. It checks that a locally chosen
    ''' configuration exists, then passes exactly four numeric keys to pUpdateContentProperties.
    ''' ContentID, XmlInherited, CollectionID and IsSearchable must all be present and numeric.
    ''' </summary>
    Public Function UpdateContentProperties(ByVal Properties As Collection) As Boolean
        Dim RtnVal As Boolean
        Dim ContentLangData As New Collection
        Dim colAddProperties As New Collection
        Dim ContentId As Long
        Dim ContentType As Long = EkEnumeration.CMSContentType.Content
        Try
            ContentId = CLng(Properties("ContentID"))
            ContentType = GetContentType(ContentId)

            If Not (IsAllowed(0, 0, "users", "IsAdmin", 0) OrElse IsARoleMemberForContent(EkEnumeration.CmsRoleIds.EditContent, ContentId, m_RequestInfo.CallerId, False) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.CatalogManagement, m_RequestInfo.CallerId, False) OrElse (ContentType = EkEnumeration.CMSContentType.CatalogEntry AndAlso IsARoleMember(EkEnumeration.CmsRoleIds.AddEditCatalogDefinitions, m_RequestInfo.CallerId, False))) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            Else
                Dim _ContentRW As New DataIO.EkContentRW(m_RequestInfo)

                ' The existence check runs only for a local, non-zero choice. For example,
                ' XmlInherited 0 with CollectionID 12 throws when pGetXmlConfiguration(12) is
                ' empty. CollectionID 0 (unlink) and any inherited request skip the check.
                If CLng(Properties("XmlInherited")) = 0 AndAlso CLng(Properties("CollectionID")) <> 0 AndAlso pGetXmlConfiguration(CLng(Properties("CollectionID"))).Count = 0 Then
                    Throw (New Exception(GetMessage("com: xml config does not exist")))
                End If

                colAddProperties.Add(CLng(Properties("XmlInherited")), "XmlInherited")
                colAddProperties.Add(CLng(Properties("CollectionID")), "CollectionID")
                colAddProperties.Add(CLng(Properties("IsSearchable")), "IsSearchable")
                colAddProperties.Add(CLng(Properties("ContentID")), "ContentID")
            End If
            ' This is reached only when permission passed, since the other branch throws.
            RtnVal = pUpdateContentProperties(colAddProperties)
            Return RtnVal
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            colAddProperties = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the content and works out where an inherited configuration comes from. It removes any
    ''' existing local link and adds a new local link when one is requested. It then writes the
    ''' inheritance, searchable flag and edit time back to the content record and refreshes search
    ''' data. If the content is not found, nothing is written and False is returned.
    ''' </summary>
    Private Function pUpdateContentProperties(ByVal Properties As Collection) As Boolean
        Dim RtnVal As Boolean
        Dim InheritedID As Long
        Dim conRW As DataIO.EkContentRW
        Dim contentD As New Collection
        Dim folderD As New Collection
        Dim cntData As New Collection
        Try
            Dim inherited As Long = CLng(Properties("XmlInherited"))
            Dim cfgId As Long = CLng(Properties("CollectionID"))
            Dim cId As Long = CLng(Properties("ContentID"))

            If inherited Then
                InheritedID = 0
            End If
            conRW = New DataIO.EkContentRW(m_RequestInfo)
            contentD = conRW.GetContentByID(cId, False, True, True)
            'Change 11/01/08 need to link Xml Config to  new Content info
            If contentD.Count <> 0 Then
                If inherited Then
                    ' The source comes from the content's folder. If folder 20 itself inherits
                    ' from folder 5, InheritedID is 5. If folder 20 does not inherit, InheritedID
                    ' is 20.
                    folderD = conRW.GetFolderInfov2_0(CLng(contentD("FolderID")), True, False, False)
                    If CLng(folderD("XmlInherited")) Then
                        ' inherit from parent
                        InheritedID = CLng(folderD("XmlInheritedFrom"))
                    Else
                        ' inherit from self
                        InheritedID = CLng(folderD("FolderID"))
                    End If
                End If
                ' A current local link (XmlInherited 0 with a non-empty XmlConfiguration) is
                ' always removed first, whatever the new setting is. Relinking, even to the same
                ' configuration, therefore goes through delete and then link.
                If contentD("XmlConfiguration").Count > 0 Then
                    If contentD("XmlInherited") = 0 Then 'changing from local to inherit
                        ' break link
                        Dim xmlID As Long
                        xmlID = contentD("XmlConfiguration")("CollectionID")
                        cntData.Add(xmlID, "CollectionID")
                        cntData.Add(cId, "ContentID")
                        cntData.Add("", "FolderID")
                        conRW.DeleteXmlConfigToItemLink(cntData)
                        ' A fresh collection is needed so the link step below does not hit
                        ' duplicate ContentID, FolderID or CollectionID keys.
                        cntData = New Collection
                    End If
                End If

                ' With inherited 0 and cfgId 0, no new link is made. Because any old link was
                ' already removed, the item ends with no local configuration.
                If inherited = 0 AndAlso cfgId <> 0 Then
                    '  cfgid=0 unlink
                    '  cfgId other links config page to this document only
                    cntData.Add(cId, "ContentID")
                    cntData.Add("", "FolderID")
                    cntData.Add(cfgId, "CollectionID")
                    conRW.LinkXmlConfigToItem(cntData)
                End If

                ' Each field is removed and re-added because Collection keys must be unique.
                ' InheritedID stays 0 unless inheritance was requested and resolved above.
                contentD.Remove("XmlInherited")
                contentD.Add(inherited, "XmlInherited")
                contentD.Remove("XmlInheritedFrom")
                contentD.Add(InheritedID, "XmlInheritedFrom")
                contentD.Remove("IsSearchable")
                contentD.Add(CLng(Properties("IsSearchable")), "IsSearchable")
                contentD.Remove("LastEditDate")
                contentD.Add(System.DateTime.UtcNow, "LastEditDate")
                RtnVal = conRW.UpdateContent(contentD)
                'Update custom fields to use IsSearchable flag.
                Dim isSearchable As Integer = 1
                ' IsSearchable here is the value just written above, so PageBuilder search data
                ' follows the new setting. TryParse sets isSearchable to 0 on unparsable text,
                ' which fails the test.
                If contentD.Contains("ContentSubType") AndAlso contentD("ContentSubType") = EkEnumeration.CMSContentSubtype.PageBuilderData _
                    AndAlso contentD.Contains("IsSearchable") _
                    AndAlso Integer.TryParse(contentD("IsSearchable").ToString(), isSearchable) _
                    AndAlso isSearchable = 1 Then
                    WriteSearchDataForPagebuilder(contentD)
                End If
                ' Runs for every found content item after UpdateContent, whatever its subtype or
                ' searchable value.
                conRW.UpdateSearchable(contentD)
            End If

            Return RtnVal
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            conRW = Nothing
            contentD = Nothing
            folderD = Nothing
            cntData = Nothing
        End Try
    End Function

End Class
