Imports System.Configuration
Imports System.Web
Imports Jallavik.Cms.Common
Imports System.Xml

''' <summary>
''' Renders a navigation menu in stages. Menu data is fetched or read from the HTTP cache, then
''' written by hand into a raw XML tree. A copy of that tree is marked with the current selection
''' and trimmed by start level and depth, and an XSLT then turns it into markup. Four dirty flags,
''' one per stage, cascade downward, so a setter that touches an early stage also invalidates every
''' later one. Each build or process step returns early when its own flag is clean.
''' </summary>
Public Class FlexNavigation
    Inherits CommonApi

    ''' <summary>
    ''' Result wrapper returned by GetEcmMenu. Item holds the fetched menu tree. Count is set to 1
    ''' when Item is present and to 0 otherwise, including when the fetch threw.
    ''' </summary>
    Public Class MenuDataResult
        Inherits Common.Result
        Public Item As Common.MenuData
        Public Sub New()
            MyBase.New()
        End Sub
    End Class
    ''' <summary>
    ''' Raised by GetMenuMarkup after BuildMenuXml, ProcessXml and any fragment trimming, and before
    ''' the transform, whenever markup is rebuilt. Handlers may edit XmlDoc. Any node change, insert
    ''' or removal they make is caught by the handlers attached in HookXmlDocMonitor.
    ''' </summary>
    Public Event PreProcessXml(ByVal sender As Object, ByVal e As EventArgs)
    Public Event PostProcessXml(ByVal sender As Object, ByVal e As EventArgs)
#Region "Members"
    ''' <summary>
    ''' Last menu tree obtained from GetEcmMenu or from the cache. BuildMenuXml drops it when its
    ''' Item.ID no longer matches the current menu id.
    ''' </summary>
    Private m_menuData As FlexNavigation.MenuDataResult = Nothing
    ''' <summary>
    ''' Output of the last transform. GetTransformedMenu hands it back unchanged while the
    ''' result-string flag is clean.
    ''' </summary>
    Private m_text As String = ""
    Private m_enableSmartOpen As Boolean = True
    Private m_enableSmartSelect As Boolean = True
    Private m_autoCollapseBranches As Boolean = True
    Private m_startCollapsed As Boolean = True
    Private m_enableMouseOverPopUp As Boolean = False
    Private m_enableSubmenuLinkPathMatching As Boolean = True
    Private m_enableItemLinkPathMatching As Boolean = True
    Private m_enableSubmenuTemplateMatching As Boolean = True
    Private m_buttonFilePathMatchId As Long = -1
    ''' <summary>
    ''' The default of 1 makes FilterMenuXml keep only the items at ItemLevel 1, the children of
    ''' top-level submenus, as the new root. A value of 0 keeps the top level itself.
    ''' </summary>
    Private m_startLevel As Integer = 1
    ''' <summary>
    ''' Zero means no depth cut, because FilterMenuXml trims deeper levels only when this is above
    ''' zero.
    ''' </summary>
    Private m_menuDepth As Integer = 0
    Private m_masterControlId As String = ""
    Private m_MenuId As Long = 0
    Private m_startMenuId As Long = 0
    ''' <summary>
    ''' Submenu id that BuildMenuIdString embeds. BuildMenuXml resets it to 0, and
    ''' BuildMenuXmlHelper overwrites it each time it meets a submenu item.
    ''' </summary>
    Private m_SubmenuId As Long = 0
    Private m_SelectedMenuItem As String = ""
    Private m_querystringFilePath As String = ""
    Private m_ServerControlId As String = ""
    ''' <summary>
    ''' Either built from ControlID by GenerateStdHashCode or set directly through ControlHashCode.
    ''' It begins every MenuIdString and ItemIdString and is part of the XML and menu-data cache
    ''' keys.
    ''' </summary>
    Private m_ServerControlIdHashCode As String = ""
    Private m_wrappingClassName As String = ""
    ''' <summary>
    ''' Non-empty exactly when MasterControlId is non-empty. The same setter also sets
    ''' m_isSlaveControl.
    ''' </summary>
    Private m_masterControlIdHashCode As String = ""
    ''' <summary>
    ''' Tree produced by BuildMenuXml, either built fresh or parsed from the cached string.
    ''' ProcessXml never edits it; it reparses its OuterXml into m_xmlDoc, so each processing pass
    ''' starts from the unselected, unfiltered state.
    ''' </summary>
    Private m_rawXmlDoc As XmlDocument = Nothing
    ''' <summary>
    ''' Working copy that selection, filtering, fragment trimming, PreProcessXml handlers and the
    ''' transform all read or write.
    ''' </summary>
    Private m_xmlDoc As XmlDocument = Nothing
    ''' <summary>
    ''' Starts as an empty document. Until a stylesheet is loaded or assigned, GetTransformedMenu
    ''' returns the processed XML text itself.
    ''' </summary>
    Private m_xsltDoc As XmlDocument = New XmlDocument()
    Private m_displayXslt As String = ""
    ''' <summary>
    ''' BuildMenuXml writes this into the MenuFragment Info element. It is set by GetFlexMenu for
    ''' start levels above 1, by GetMenuFragment, and by FindStartMenu whenever StartMenuId is
    ''' non-zero.
    ''' </summary>
    Private m_menuFragment As Boolean = False
    Private m_ajaxEnabled As Boolean = False
    ''' <summary>
    ''' Set together with the two ids below by GetMenuFragment. ProcessMenuSelection uses them as
    ''' the selection source when the query string carries no ekfxmensel value.
    ''' </summary>
    Private m_webSrvCall_menuFragSelected As Boolean = False
    Private m_webSrvCall_menuFragId As Long = 0
    Private m_webSrvCall_submenuFragId As Long = 0
    ''' <summary>
    ''' Separator between the parts of an id string such as hash_menu_submenu_item.
    ''' ProcessMenuSelection splits ekfxmensel on this value, while BuildMenuIdString writes the
    ''' same underscore as a literal.
    ''' </summary>
    Private m_EkIdSubmenuDelimiter As String = "_"
    Private m_stylesheet As String = ""
    ''' <summary>
    ''' Measured in seconds. PutCache uses it as an absolute expiry counted from insertion, so the
    ''' default of 600 keeps an entry for ten minutes.
    ''' </summary>
    Private m_cacheInterval As Double = 600
    Private m_CacheWhenAuthenticated As Boolean = True
    Private m_languageId As Integer = 1033
    ''' <summary>
    ''' The four flags cascade in the order menu data, raw XML, processed XML, result string.
    ''' Marking one dirty through its SetDirty method also dirties every flag after it, while the
    ''' SetClean methods clear only their own flag. All start dirty, so the first render builds
    ''' every stage.
    ''' </summary>
    Private m_isDirty_menuData As Boolean = True
    Private m_isDirty_rawXml As Boolean = True
    Private m_isDirty_processedXml As Boolean = True
    Private m_isDirty_resultString As Boolean = True
    ''' <summary>
    ''' Set from MasterControlId. It makes ProcessXml call FilterMenuXmlForSlave instead of
    ''' FilterMenuXml, and makes ProcessMenuSelection fill the slave-related Info elements.
    ''' </summary>
    Private m_isSlaveControl As Boolean = False
    Private m_includeCssHardLink As Boolean = True
    Private m_includeJavascriptHardLink As Boolean = True
    Private m_SuppressAddEdit As Boolean = False
    Private m_useAliasRealId As Boolean = False
    Private m_logInfo As Boolean = False
    ''' <summary>
    ''' When true, GetMenuMarkup builds and processes the XML even when cached markup exists, so
    ''' PreProcessXml handlers always receive a document.
    ''' </summary>
    Private m_XmlRequired As Boolean = False
    ''' <summary>
    ''' Set by XmlChangedByCustomCode when a PreProcessXml handler touches m_xmlDoc. While true,
    ''' GetMenuMarkup transforms again and does not write the result to the markup cache.
    ''' </summary>
    Private m_XmlChangedByCustomCode As Boolean = False
    ''' <summary>
    ''' Prefix of the cache keys used by GetActiveSubmenuId and GetMenuAssociatedTemplates.
    ''' </summary>
    Private Const m_applicationCachePrefix As String = "JallavikFlexMenu"
#End Region

#Region "Properties"

    Public Property MenuId() As Long
        Get
            Return GetMenuId()
        End Get
        Set(value As Long)
            ' Assigning the current id returns at once, so no stage is invalidated.
            If value = GetMenuId() Then Return
            SetMenuId(value)
            ' Menu data is the first stage, so this also dirties raw XML, processed XML and the
            ' result string. The next BuildMenuXml that misses the XML cache fetches the new menu.
            SetDirty_menuData()
        End Set
    End Property
    ''' <summary>
    ''' Turns an id into the letter e followed by its String.GetHashCode value in lowercase hex,
    ''' left-padded with zeros to eight digits; a hex form of 1a2b becomes e00001a2b. Negative hash
    ''' codes already print as eight hex digits, so the Substring length is never negative. An empty
    ''' id gives an empty string.
    ''' </summary>
    Private Function GenerateStdHashCode(ByVal id As String) As String
        Dim controlIdHashCode As String = ""
        Dim hashCode As String = ""
        Const hashCodeStdLength As String = "00000000"
        If id.Length > 0 Then
            controlIdHashCode = Convert.ToString(id.GetHashCode, 16).ToString
            hashCode = "e" & hashCodeStdLength.Substring(0, 8 - controlIdHashCode.Length) & controlIdHashCode
        End If
        Return hashCode
    End Function

    Public Property ControlID() As String
        Get
            Return m_ServerControlId
        End Get
        Set(value As String)
            If String.Equals(value, m_ServerControlId) Then Return

            m_ServerControlId = value
            ' A new id gives a new hash, which changes every MenuIdString, ItemIdString and cache
            ' key. That is why raw XML is marked dirty below; an empty id clears the hash.
            If m_ServerControlId.Length > 0 Then
                m_ServerControlIdHashCode = GenerateStdHashCode(m_ServerControlId)
            Else
                m_ServerControlIdHashCode = ""
            End If
            SetDirty_rawXml()
        End Set
    End Property

    Public Property ControlHashCode() As String
        Get
            Return m_ServerControlIdHashCode
        End Get
        Set(value As String)
            If String.Equals(value, m_ServerControlIdHashCode) Then Return

            m_ServerControlIdHashCode = value
            If m_ServerControlIdHashCode.Length <> 0 Then
                ' Adds the leading e that GenerateStdHashCode would produce, so a caller-supplied
                ' abc becomes eabc while eabc is kept as is. An empty value stays empty.
                If Not m_ServerControlIdHashCode.StartsWith("e") Then
                    m_ServerControlIdHashCode = "e" & m_ServerControlIdHashCode
                End If
            End If
            SetDirty_rawXml()
        End Set
    End Property

    ''' <summary>
    ''' EnableSmartOpen and the properties that follow share one pattern. An unchanged value is
    ''' ignored; otherwise the value is stored and raw XML is dirtied, which cascades to processed
    ''' XML and the result string.
    ''' </summary>
    Public Property EnableSmartOpen() As Boolean
        Get
            Return m_enableSmartOpen
        End Get
        Set(value As Boolean)
            If value = m_enableSmartOpen Then Return
            m_enableSmartOpen = value
            SetDirty_rawXml()
        End Set
    End Property
    Public Property EnableSmartSelect() As Boolean
        Get
            Return m_enableSmartSelect
        End Get
        Set(value As Boolean)
            If value = m_enableSmartSelect Then Return
            m_enableSmartSelect = value
            SetDirty_rawXml()
        End Set
    End Property
    Public Property AutoCollapseBranches() As Boolean
        Get
            Return m_autoCollapseBranches
        End Get
        Set(value As Boolean)
            If value = m_autoCollapseBranches Then Return
            m_autoCollapseBranches = value
            SetDirty_rawXml()
        End Set
    End Property
    Public Property StartCollapsed() As Boolean
        Get
            Return m_startCollapsed
        End Get
        Set(value As Boolean)
            If value = m_startCollapsed Then Return
            m_startCollapsed = value
            SetDirty_rawXml()
        End Set
    End Property
    Public Property EnableMouseOverPopUp() As Boolean
        Get
            Return m_enableMouseOverPopUp
        End Get
        Set(value As Boolean)
            If value = m_enableMouseOverPopUp Then Return
            m_enableMouseOverPopUp = value
            SetDirty_rawXml()
        End Set
    End Property
    ''' <summary>
    ''' Read only by ProcessMenuSelection, where it enables matching the request PathAndQuery or
    ''' RawUrl against ItemQuickLink and Menu Link values. It also enables the itemid link pass.
    ''' </summary>
    Public Property EnableSubmenuLinkPathMatching() As Boolean
        Get
            Return m_enableSubmenuLinkPathMatching
        End Get
        Set(value As Boolean)
            If value = m_enableSubmenuLinkPathMatching Then Return
            m_enableSubmenuLinkPathMatching = value
            SetDirty_rawXml()
        End Set
    End Property
    ''' <summary>
    ''' Read only by ProcessMenuSelection, where it enables matching RawUrl against item ItemLink
    ''' values.
    ''' </summary>
    Public Property EnableItemLinkPathMatching() As Boolean
        Get
            Return m_enableItemLinkPathMatching
        End Get
        Set(value As Boolean)
            If value = m_enableItemLinkPathMatching Then Return
            m_enableItemLinkPathMatching = value
            SetDirty_rawXml()
        End Set
    End Property
    ''' <summary>
    ''' Read only by ProcessMenuSelection, where it enables matching the request path against the
    ''' templates associated with each menu.
    ''' </summary>
    Public Property EnableSubmenuTemplateMatching() As Boolean
        Get
            Return m_enableSubmenuTemplateMatching
        End Get
        Set(value As Boolean)
            If value = m_enableSubmenuTemplateMatching Then Return
            m_enableSubmenuTemplateMatching = value
            SetDirty_rawXml()
        End Set
    End Property
    ''' <summary>
    ''' Read by FilterMenuXml and by the slave steps of ProcessMenuSelection, written into the
    ''' StartLevel Info element, and part of the XML and menu-data cache keys.
    ''' </summary>
    Public Property StartLevel() As Integer
        Get
            Return m_startLevel
        End Get
        Set(value As Integer)
            If value = m_startLevel Then Return
            m_startLevel = value
            SetDirty_rawXml()
        End Set
    End Property
    ''' <summary>
    ''' GetFlexMenu may rewrite this through the property before building. A real change therefore
    ''' also dirties raw XML.
    ''' </summary>
    Public Property MenuDepth() As Integer
        Get
            Return m_menuDepth
        End Get
        Set(value As Integer)
            If value = m_menuDepth Then Return
            m_menuDepth = value
            SetDirty_rawXml()
        End Set
    End Property
    Public Property DisplayXslt() As String
        Get
            Return m_displayXslt
        End Get
        Set(value As String)
            If String.Equals(value, m_displayXslt) Then Return
            m_displayXslt = value
            SetDirty_rawXml()

            ' Besides remembering the path, the setter loads the stylesheet into m_xsltDoc
            ' immediately. An empty value, or one ending in the databind-only marker, returns
            ' before loading and leaves m_xsltDoc as it was.
            If m_displayXslt.Length = 0 Then Return
            If m_displayXslt.EndsWith("None - Databind Only") Then Return

            Try
                ' Remote http or https paths are loaded as given; other paths are made site-rooted
                ' and mapped by ValidateXsltPath. A load failure is logged rather than thrown.
                m_xsltDoc.Load(ValidateXsltPath(m_displayXslt))
            Catch ex As Exception
                EkException.LogException(ex, EventLogEntryType.Error)
            End Try
        End Set
    End Property
    Public Property XmlDoc() As XmlDocument
        Get
            Return m_xmlDoc
        End Get
        Set(value As XmlDocument)
            ' Marking processed XML clean keeps the next ProcessXml from replacing the assigned
            ' document with a fresh copy of the raw tree. Dirtying the result string makes
            ' GetTransformedMenu transform the new document.
            m_xmlDoc = value
            SetClean_processedXml()
            SetDirty_resultString()
        End Set
    End Property
    Public Property XsltDoc() As XmlDocument
        Get
            Return m_xsltDoc
        End Get
        Set(value As XmlDocument)
            ' The document is stored first, then DisplayXslt is cleared. Clearing takes that
            ' setter's early return for an empty path, so nothing is loaded over the new document,
            ' and the XslFileName Info element and cache keys stop naming the old file.
            m_xsltDoc = value
            DisplayXslt = ""
            SetDirty_rawXml()
        End Set
    End Property

    Public Property MasterControlId() As String
        Get
            Return m_masterControlId
        End Get
        Set(value As String)
            If String.Equals(value, m_masterControlId) Then Return
            m_masterControlId = value
            ' Any non-empty master id turns this instance into a slave, and an empty one turns it
            ' back into a normal menu.
            If m_masterControlId.Length > 0 Then
                m_masterControlIdHashCode = GenerateStdHashCode(m_masterControlId)
                m_isSlaveControl = True
            Else
                m_masterControlIdHashCode = ""
                m_isSlaveControl = False
            End If

            SetDirty_rawXml()
        End Set
    End Property

    Public Property Stylesheet() As String
        Get
            Return m_stylesheet
        End Get
        Set(value As String)
            If String.Equals(value, m_stylesheet) Then Return
            m_stylesheet = value
            SetDirty_rawXml()
        End Set
    End Property

    Public Property EnableAjax() As Boolean
        Get
            Return m_ajaxEnabled
        End Get
        Set(value As Boolean)
            If value = m_ajaxEnabled Then Return
            m_ajaxEnabled = value
            SetDirty_rawXml()
        End Set
    End Property
    Public Property CacheInterval() As Double
        Get
            Return m_cacheInterval
        End Get
        Set(value As Double)
            ' No stage is dirtied. The value is read by GetCache and PutCache, passed to the menu
            ' fetch, and written into the CacheInterval Info element the next time XML is built.
            m_cacheInterval = value
        End Set
    End Property
    Public Property CacheWhenAuthenticated() As Boolean
        Get
            Return m_CacheWhenAuthenticated
        End Get
        Set(ByVal value As Boolean)
            m_CacheWhenAuthenticated = value
        End Set
    End Property

    Public Property LanguageID() As Integer
        Get
            Return m_languageId
        End Get
        Set(value As Integer)
            If value = m_languageId Then Return
            m_languageId = value
            ' GetEcmMenu copies this to ContentLanguage before fetching, and it is part of every
            ' cache key.
            SetDirty_rawXml()
        End Set
    End Property
    Public ReadOnly Property IsDirty() As Boolean
        Get
            ' True while any stage still needs rebuilding. All four flags are checked because
            ' XmlDoc cleans the processed flag without touching the others.
            Return IsDirty_menuData() Or IsDirty_rawXml() Or IsDirty_processedXml() Or IsDirty_resultString()
        End Get
    End Property

    Public Property UseCssHardLink() As Boolean
        Get
            Return m_includeCssHardLink
        End Get
        Set(value As Boolean)
            If value = m_includeCssHardLink Then Return
            m_includeCssHardLink = value
            SetDirty_rawXml()
        End Set
    End Property
    Public Property UseJavascriptHardLink() As Boolean
        Get
            Return m_includeJavascriptHardLink
        End Get
        Set(value As Boolean)
            If value = m_includeJavascriptHardLink Then Return
            m_includeJavascriptHardLink = value
            SetDirty_rawXml()
        End Set
    End Property

    Public Property SuppressAddEdit() As Boolean
        Get
            Return m_SuppressAddEdit
        End Get
        Set(ByVal value As Boolean)
            ' Passed to the menu fetch in GetEcmMenu. Changing it dirties nothing, so it takes
            ' effect at the next fetch.
            m_SuppressAddEdit = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Property UseAliasRealId() As Boolean
        Get
            Return m_useAliasRealId
        End Get
        Set(ByVal value As Boolean)
            ' Enables the last selection pass in ProcessMenuSelection, which selects the first
            ' item whose ItemId equals the content id from the query string.
            m_useAliasRealId = value
        End Set
    End Property

    Public Property LogInfo() As Boolean
        Get
            Return m_logInfo
        End Get
        Set(ByVal value As Boolean)
            ' Copied to the trace object's Enabled flag at the start of ProcessMenuSelection.
            m_logInfo = value
        End Set
    End Property

    Public Property XmlRequired() As Boolean
        Get
            Return m_XmlRequired
        End Get
        Set(ByVal value As Boolean)
            ' Read only by GetMenuMarkup.
            m_XmlRequired = value
        End Set
    End Property

    Public Property StartMenuId() As Long
        Get
            Return m_startMenuId
        End Get
        Set(value As Long)
            m_startMenuId = value

            ' A positive id also forces StartLevel to 0 through its property. The subtree found by
            ' FindStartMenu then becomes the root without upper-level trimming, and the depth cut
            ' counts from that root.
            If value > 0 Then
                ' A start menu id replaces the start level; only one needs to be set.
                Me.StartLevel = 0
                SetDirty_rawXml()
            End If
        End Set
    End Property

#End Region

    Public Sub New()
        MyBase.New()
    End Sub

#Region "Client API"
    ''' <summary>
    ''' Normalises the depth settings, flags fragment mode for deep start levels, then returns
    ''' markup for the current URL. Any exception is logged and yields an empty string.
    ''' </summary>
    Public Function GetFlexMenu() As String
        Dim displayString As String = ""

        Try

            ' Example: with EnableAjax on and MenuDepth 0, depth becomes 1. If the query string
            ' then carries ekfxmen_noscript=1, or StartCollapsed is false, the next block sets it
            ' back to 0 and no depth cut is applied.
            If EnableAjax AndAlso MenuDepth = 0 Then
                ' if ajax enabled set the menu depth so that ajax calls work.
                ' also need to force menu levels expanded for ajax to work
                MenuDepth = 1
            End If

            ' Depth is cleared to 0, which means no cut, both for the no-script view and when
            ' branches are not meant to start collapsed.
            If MenuDepth > 0 Then
                If IsClientScriptDisabled() Then
                    MenuDepth = 0
                End If

                If Not StartCollapsed Then
                    MenuDepth = 0
                End If

            End If

            ' Set before GetMenuMarkup so that BuildMenuXml writes it into the MenuFragment Info
            ' element.
            If StartLevel > 1 Then
                m_menuFragment = True
            End If

            displayString = GetMenuMarkup(GetMarkupCacheId())

        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
        End Try

        Return displayString
    End Function

    'Retrieves the Menu fragment, per specified menuId AND submenuId.
    Public Function GetMenuFragment(ByVal menuId As Long, ByVal submenuId As Long, ByVal ctrlHashCode As String, ByVal dspXslt As String, Optional ByVal depth As Integer = 0, Optional ByVal menuSelected As Boolean = True) As String
        ' Entry point for fragment requests. It configures the instance from the caller's
        ' arguments and marks the fragment as selected, so ProcessMenuSelection uses menuId and
        ' submenuId instead of the query string. It then renders only the requested branch under a
        ' cache key built from the arguments.
        Dim displayString As String = ""

        Try

            ' Web Service Call and setup...
            SetMenuId(menuId) ' If this was a top-menu call then submenuId should be zero.
            ' SetMenuId, called just before, bypasses the MenuId property, so menu data is not
            ' dirtied. This setter and DisplayXslt dirty raw XML only when their values actually
            ' change.
            ControlHashCode = ctrlHashCode
            DisplayXslt = dspXslt
            ' JavaScript will need to specify: ControlHashCode, DisplayXslt
            m_menuFragment = True
            m_webSrvCall_menuFragSelected = True
            m_webSrvCall_menuFragId = menuId
            m_webSrvCall_submenuFragId = submenuId

            ' The key also carries language, user, start level and start menu id, prefixed by the
            ' request PathAndQuery. Requests differing in any of these are cached separately.
            Dim cacheIdentifier As String = GetMarkupFragmentCacheId(menuId, submenuId, ctrlHashCode, dspXslt, depth, menuSelected)
            displayString = GetMenuMarkup(cacheIdentifier, True, submenuId, depth)

        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
        End Try

        Return displayString
    End Function
    ''' <summary>
    ''' Returns cached markup when it exists and XmlRequired is off. Otherwise it runs BuildMenuXml
    ''' and ProcessXml, each of which skips itself when its flag is clean. It then trims to a branch
    ''' for fragments, raises PreProcessXml and transforms.
    ''' </summary>
    Protected Function GetMenuMarkup(ByVal markupCacheId As String, Optional ByVal fragment As Boolean = False, Optional ByVal submenuId As Long = 0, Optional ByVal depth As Integer = 0) As String
        Dim displayString As String = ""
        Dim menuLevel As Integer = 0
        Try
            displayString = CStr(GetCache(markupCacheId))

            ' XmlRequired forces this path even on a cache hit. The hit is still returned
            ' afterwards unless a handler changes the XML.
            If XmlRequired OrElse String.IsNullOrEmpty(displayString) Then
                BuildMenuXml()
                ProcessXml()

                If fragment Then
                    ' With a positive submenu id, only that submenu item is kept under the root. A
                    ' submenuId of 0 skips this and leaves the whole processed tree.
                    If submenuId > 0 Then
                        RemoveAllButSpecifiedBranchXml(submenuId)
                    End If

                    ' Example: a submenu whose MenuLevel is 1, requested with depth 1, gives 2.
                    ' RemoveAllDeeperLevelsXml raises that to 3 because includeRoot is false and
                    ' removes items at ItemLevel 3, so the submenu item and its direct children
                    ' remain. With submenuId 0 nothing matches and the level is just depth; a
                    ' depth of 0 removes nothing.
                    menuLevel = GetXmlMenuLevel(submenuId) + depth
                    RemoveAllDeeperLevelsXml(menuLevel, False)
                End If

                ' Handlers are attached only now, after the class's own selection and filtering.
                ' From here on, only edits made by PreProcessXml subscribers set
                ' m_XmlChangedByCustomCode.
                HookXmlDocMonitor()
                ' Give customers a chance to work with the processed XML.
                RaiseEvent PreProcessXml(Me, New EventArgs)

                ' A cached string is reused unless a handler changed the XML. Fresh markup is
                ' cached only when no handler changed it, so customised output is kept out of the
                ' shared cache.
                If String.IsNullOrEmpty(displayString) OrElse m_XmlChangedByCustomCode Then
                    displayString = GetTransformedMenu()
                    If m_XmlChangedByCustomCode = False Then
                        PutCache(markupCacheId, displayString)
                    End If
                End If
            End If

            ' Cleared on both the cache-hit and rebuild paths.
            SetClean_resultString()

        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
        End Try

        Return displayString
    End Function
    Public Function GetDisplayString() As String
        Dim displayString As String = ""
        ' DesignTime treats an application with no appSettings as design time. In that case a
        ' placeholder naming the menu id is returned instead of building anything.
        If DesignTime() Then
            displayString = "FlexMenu [ID=" + GetMenuId().ToString() + "]"
        Else
            displayString = GetFlexMenu()
        End If

        Return displayString
    End Function
    ''' <summary>
    ''' Sets ContentLanguage from LanguageID, then fetches the menu tree using the preview and
    ''' add/edit suppression flags and a cache interval of 0. On exception the error is logged and a
    ''' fresh result with Count 0 is returned. ErrorCode is filled only when the exception message
    ''' parses as an integer.
    ''' </summary>
    Public Function GetEcmMenu(ByVal MenuID As Long) As MenuDataResult
        Dim result As MenuDataResult

        Try
            result = New MenuDataResult()
            Me.ContentLanguage = Me.LanguageID
            Dim bContentHasXmlConfiguration As Boolean = False
            result.Item = Me.EkContentRef.GetNextGenMenuDSByID(MenuID, Me.CmsPreview, Me.SuppressAddEdit, 0, bContentHasXmlConfiguration)
            If result.Item Is Nothing Then
                result.Count = 0
            Else
                result.Count = 1
            End If
        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
            result = New MenuDataResult()
            result.Count = 0
            Integer.TryParse(ex.Message, result.ErrorCode)
        End Try

        Return (result)
    End Function
    ''' <summary>
    ''' Same as the one-argument overload except that CacheInterval is passed to the fetch.
    ''' BuildMenuXml uses this overload.
    ''' </summary>
    Public Function GetEcmMenu(ByVal MenuID As Long, ByVal CacheInterval As Double) As MenuDataResult
        Dim result As MenuDataResult

        Try
            result = New MenuDataResult()
            Me.ContentLanguage = Me.LanguageID
            Dim bContentHasXmlConfiguration As Boolean = False
            result.Item = Me.EkContentRef.GetNextGenMenuDSByID(MenuID, Me.CmsPreview, Me.SuppressAddEdit, CacheInterval, bContentHasXmlConfiguration)
            If result.Item Is Nothing Then
                result.Count = 0
            Else
                result.Count = 1
            End If
        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
            result = New MenuDataResult()
            result.Count = 0
            Integer.TryParse(ex.Message, result.ErrorCode)
        End Try

        Return (result)
    End Function

    ''' <summary>
    ''' Public way to force reprocessing. It dirties processed XML and the result string but keeps
    ''' raw XML and menu data, so the next render reruns selection, filtering and the transform over
    ''' the existing raw tree.
    ''' </summary>
    Public Sub SetDirty()
        SetDirty_processedXml()
        Return
    End Sub

    ''' <summary>
    ''' Turns a stylesheet or XSLT path into a site-rooted URL path. Paths starting with a slash are
    ''' kept; a tilde is replaced by the application path; anything else is taken relative to the
    ''' folder of the current request. An empty name gives an empty string.
    ''' </summary>
    Public Function FixRelativePath(ByVal fileName As String) As String
        Dim fixedPath As String = ""
        Dim RequestFilePath As String = ""
        ' Without a valid context RequestFilePath stays empty. A relative name then becomes a
        ' slash plus the name, so menu.xsl turns into /menu.xsl.
        If EkFunctions.IsContextValid Then
            RequestFilePath = HttpContext.Current.Request.FilePath
        End If

        Dim applicationPath As String = ""

        If fileName.Length > 0 Then
            If fileName.StartsWith("/") Then
                fixedPath = fileName
            ElseIf fileName.StartsWith("~") AndAlso EkFunctions.IsContextValid Then
                applicationPath = HttpContext.Current.Request.ApplicationPath
                If Not (applicationPath.EndsWith("/") OrElse fileName.StartsWith("~/")) Then
                    applicationPath = applicationPath + "/"
                End If
                fixedPath = fileName.Replace("~", applicationPath).Replace("//", "/")
            Else
                ' Example: for a request file path of /dir/page.aspx the folder /dir/ is kept, so
                ' menu.xsl becomes /dir/menu.xsl.
                If Not RequestFilePath.EndsWith("/") Then
                    If RequestFilePath.Contains("/") Then
                        RequestFilePath = RequestFilePath.Substring(0, RequestFilePath.LastIndexOf("/") + 1)
                    Else
                        RequestFilePath = RequestFilePath + "/"
                    End If
                End If
                fixedPath = RequestFilePath + fileName
            End If
        End If

        Return fixedPath
    End Function

    Private Function DesignTime() As Boolean
        ' Design time is inferred solely from the appSettings collection being empty. RunTime,
        ' GetCache, PutCache and ValidateXsltPath all depend on this.
        Dim isDesignTime As Boolean = System.Configuration.ConfigurationManager.AppSettings.Count = 0
        Return isDesignTime
    End Function
#End Region

#Region "XML Processing"
    ''' <summary>
    ''' Rebuilds the working document from the raw tree, then applies selection and filtering. It
    ''' returns early when the processed flag is clean, including after XmlDoc was assigned.
    ''' </summary>
    Private Sub ProcessXml()
        If Not IsDirty_processedXml() Then
            Return
        End If

        If Not IsNothing(m_xmlDoc) Then
            m_xmlDoc = Nothing
        End If

        m_xmlDoc = New XmlDocument
        ' Reparsing OuterXml gives a separate document, so selection and filtering never alter
        ' m_rawXmlDoc and the next pass can start over from it.
        m_xmlDoc.LoadXml(m_rawXmlDoc.OuterXml)

        ' Selection runs on the full, unfiltered tree before any levels are removed. With Ajax,
        ' the depth cut in FilterMenuXml reads the MenuSelected and ChildMenuSelected values set
        ' here.
        ProcessMenuSelection()

        If m_isSlaveControl Then
            FilterMenuXmlForSlave()
        Else
            FilterMenuXml()

        End If

        ' SetInfoXmlValue dirties the processed flag during selection, so clearing it last leaves
        ' the document marked as up to date.
        SetClean_processedXml()
    End Sub
    ''' <summary>
    ''' Each call attaches another set of handlers to the current document. Because the handler only
    ''' sets a flag, repeated registrations give the same result.
    ''' </summary>
    Private Sub HookXmlDocMonitor()
        AddHandler m_xmlDoc.NodeChanged, AddressOf XmlChangedByCustomCode
        AddHandler m_xmlDoc.NodeInserted, AddressOf XmlChangedByCustomCode
        AddHandler m_xmlDoc.NodeRemoved, AddressOf XmlChangedByCustomCode
    End Sub
    ''' <summary>
    ''' Any NodeChanged, NodeInserted or NodeRemoved event on the working document lands here.
    ''' </summary>
    Private Sub XmlChangedByCustomCode(ByVal sender As Object, ByVal e As System.Xml.XmlNodeChangedEventArgs)
        m_XmlChangedByCustomCode = True
    End Sub
    ''' <summary>
    ''' Absolute http or https URIs are returned unchanged. Otherwise, at run time, the path is made
    ''' site-rooted by FixRelativePath and then mapped by TellaraMapPath. At design time any other
    ''' path yields an empty string.
    ''' </summary>
    Private Function ValidateXsltPath(ByVal path As String) As String
        Dim validatedPath = ""
        Dim remoteUri As Uri = Nothing
        If Uri.TryCreate(path, UriKind.Absolute, remoteUri) AndAlso (remoteUri.Scheme = Uri.UriSchemeHttp OrElse remoteUri.Scheme = Uri.UriSchemeHttps) Then
            validatedPath = path
        ElseIf Not DesignTime() Then
            validatedPath = Jallavik.Cms.Common.EkFunctions.TellaraMapPath(FixRelativePath(path))
        End If

        Return validatedPath
    End Function
#End Region

#Region "Object State"
    ''' <summary>
    ''' Dirtying menu data also dirties raw XML and, through it, processed XML and the result
    ''' string.
    ''' </summary>
    Private Sub SetDirty_menuData()
        m_isDirty_menuData = True
        SetDirty_rawXml()
        Return
    End Sub
    ''' <summary>
    ''' Each SetClean method clears only its own flag and leaves later stages as they are.
    ''' </summary>
    Private Sub SetClean_menuData()
        m_isDirty_menuData = False
        Return
    End Sub
    Private Function IsDirty_menuData() As Boolean
        Return m_isDirty_menuData
    End Function

    ''' <summary>
    ''' Dirtying raw XML also dirties processed XML and the result string, but not menu data.
    ''' </summary>
    Private Sub SetDirty_rawXml()
        m_isDirty_rawXml = True
        SetDirty_processedXml()
        Return
    End Sub
    Private Sub SetClean_rawXml()
        m_isDirty_rawXml = False
        Return
    End Sub
    Private Function IsDirty_rawXml() As Boolean
        Return m_isDirty_rawXml
    End Function

    ''' <summary>
    ''' Dirtying processed XML also dirties the result string, so the transform reruns.
    ''' </summary>
    Private Sub SetDirty_processedXml()
        m_isDirty_processedXml = True
        SetDirty_resultString()
        Return

    End Sub
    Private Sub SetClean_processedXml()
        m_isDirty_processedXml = False
        Return
    End Sub
    Private Function IsDirty_processedXml() As Boolean
        Return m_isDirty_processedXml
    End Function

    ''' <summary>
    ''' The last stage, so nothing further cascades.
    ''' </summary>
    Private Sub SetDirty_resultString()
        m_isDirty_resultString = True
        Return
    End Sub
    Private Sub SetClean_resultString()
        m_isDirty_resultString = False
        Return
    End Sub
    Private Function IsDirty_resultString() As Boolean
        Return m_isDirty_resultString
    End Function
#End Region

#Region "XML Creation"
    ''' <summary>
    ''' Decodes before encoding so the text carries exactly one HTML-encoding pass. An input of a
    ''' &amp;amp; b decodes to a &amp; b and is then encoded once, instead of gaining a second
    ''' layer. Null or empty input is returned unchanged.
    ''' </summary>
    Private Function SingleEncode(ByVal rawMessage As String) As String
        Dim encodedMessage As String
        If Not String.IsNullOrEmpty(rawMessage) Then
            encodedMessage = EkFunctions.HtmlEncode(HttpUtility.HtmlDecode(rawMessage))
        Else
            encodedMessage = rawMessage
        End If
        Return encodedMessage
    End Function

    ''' <summary>
    ''' Builds the current URL for the no-script fallback. Any existing ekfxmensel pair is removed
    ''' and ekfxmen_noscript=1 is added if absent. The result ends with ekfxmensel= so an id string
    ''' can be appended after it.
    ''' </summary>
    Private Function GetButtonNoScriptLink() As String
        Dim link As String = ""
        If EkFunctions.IsContextValid Then
            link = HttpContext.Current.Request.Url.ToString
        End If

        ' Example: a URL ending /p.aspx?a=1&ekfxmensel=v loses ekfxmensel=v and the trailing
        ' ampersand, becoming /p.aspx?a=1. It then gains &ekfxmen_noscript=1&ekfxmensel=.
        If EkFunctions.IsContextValid AndAlso HttpContext.Current.Request.QueryString.Count > 0 Then
            If Not IsNothing(HttpContext.Current.Request.QueryString("ekfxmensel")) Then
                Dim tValue As String = HttpContext.Current.Request.QueryString("ekfxmensel")
                link = link.Replace("ekfxmensel=" & tValue & "&", "")
                link = link.Replace("ekfxmensel=" & tValue & "", "")
                link = link.TrimEnd(CType("&", Char()))
            End If

            If link.Contains("?") Then
                link = link & "&"
            ElseIf link.Contains("&") Then
                link = link & "&"
            Else
                link = link & "?"
            End If

            If IsNothing(HttpContext.Current.Request.QueryString("ekfxmen_noscript")) Then
                link = link & "ekfxmen_noscript=1&"
            End If

            link = link & "ekfxmensel="
        Else
            ' With no query string, or no valid context, the no-script marker and the ekfxmensel
            ' key are appended directly after a question mark.
            link = link & "?ekfxmen_noscript=1&ekfxmensel="
        End If

        Return link
    End Function

    ''' <summary>
    ''' Produces m_rawXmlDoc when raw XML is dirty. It uses the cached XML string when one exists;
    ''' otherwise it makes sure menu data is loaded and writes an Info block of settings plus the
    ''' nested Item tree. The string is cached, and in both cases it is parsed into a new raw
    ''' document.
    ''' </summary>
    Private Sub BuildMenuXml()
        'verify whether i need to rebuild the xml ...        
        If Not IsDirty_rawXml() Then
            Return
        End If

        Dim xmlResult As New System.Text.StringBuilder
        Dim cachedXml As String = ""

        ' These are reset on every build so submenu ids and selection state from an earlier build
        ' do not leak into the new id strings.
        SetSubmenuId(0)
        m_SelectedMenuItem = ""
        m_querystringFilePath = ""
        m_buttonFilePathMatchId = -1

        ' Example: a stylesheet /css/My Menu.v2.css gives the wrapping class my_menu_v2.
        m_wrappingClassName = ParseCssFileName(Me.Stylesheet)

        ' The XML cache key covers the settings that shape the built tree, plus the no-script
        ' link, which includes the current URL.
        cachedXml = CStr(GetCache(GetXmlCacheId()))
        If IsNothing(cachedXml) OrElse cachedXml.Length = 0 Then

            ' Menu data is loaded only when its flag is dirty. A MenuId change, or the first
            ' build, is what sets it.
            If IsDirty_menuData() Then 'menuData is dirty, then needs to be fetched from the database ...
                m_menuData = GetCache(GetMenuDataCacheId())
                ' A cached tree for another menu id is discarded, so changing MenuId never renders
                ' the old menu.
                If Not (m_menuData Is Nothing) AndAlso Not (m_menuData.Item Is Nothing) AndAlso (m_menuData.Item.ID <> GetMenuId()) Then
                    m_menuData = Nothing
                End If
                'retrieve menu only once.  Detects change in menuid when set ...
                If IsNothing(m_menuData) OrElse (m_menuData.Item Is Nothing) Then
                    m_menuData = GetEcmMenu(GetMenuId(), CacheInterval)
                    PutCache(GetMenuDataCacheId(), m_menuData)
                End If
                ' Cleared even if the fetch returned no item. BuildMenuXml then emits an empty
                ' Item element until menu data is dirtied again.
                SetClean_menuData()
            End If

            'build the xml string
            xmlResult.Append("<MenuDataResult>")
            ' The Info block holds the settings read by the XSLT. SelectLevel and the empty
            ' Select, Slave and Default elements are placeholders that ProcessMenuSelection fills
            ' through SetInfoXmlValue. Because SetInfoXmlValue only updates elements that already
            ' exist, the placeholders must be emitted here even when empty.
            xmlResult.Append("<Info>")

            xmlResult.Append("<ControlMenuId>")
            xmlResult.Append(GetMenuId().ToString())
            xmlResult.Append("</ControlMenuId>")

            xmlResult.Append("<CssFileName>")
            xmlResult.Append(FixRelativePath(Me.Stylesheet))
            xmlResult.Append("</CssFileName>")

            xmlResult.Append("<XslFileName>")
            xmlResult.Append(FixRelativePath(Me.DisplayXslt))
            xmlResult.Append("</XslFileName>")

            xmlResult.Append("<WrappingClassName>")
            xmlResult.Append(m_wrappingClassName)
            xmlResult.Append("</WrappingClassName>")

            xmlResult.Append("<ControlId>")
            xmlResult.Append(Me.ControlID)
            xmlResult.Append("</ControlId>")

            xmlResult.Append("<ControlIdHash>")
            xmlResult.Append(m_ServerControlIdHashCode)
            xmlResult.Append("</ControlIdHash>")

            xmlResult.Append("<MasterControlIdHash>")
            xmlResult.Append(m_masterControlIdHashCode)
            xmlResult.Append("</MasterControlIdHash>")


            xmlResult.Append("<GroupId>")
            'Do not use GroupId property
            xmlResult.Append("")
            xmlResult.Append("</GroupId>")

            xmlResult.Append("<AppPath>")
            xmlResult.Append(Me.AppPath)
            xmlResult.Append("</AppPath>")

            xmlResult.Append("<SitePath>")
            xmlResult.Append(Me.SitePath)
            xmlResult.Append("</SitePath>")

            xmlResult.Append("<ButtonNoScriptLink>")
            ' The no-script link is built from the live request URL and encoded once so the
            ' ampersands in its query string stay valid inside XML.
            xmlResult.Append(SingleEncode(GetButtonNoScriptLink()))
            xmlResult.Append("</ButtonNoScriptLink>")

            xmlResult.Append("<AjaxEnabled>")
            xmlResult.Append(GetBoolString(Me.EnableAjax))
            xmlResult.Append("</AjaxEnabled>")

            xmlResult.Append("<MenuFragment>")
            xmlResult.Append(GetBoolString(m_menuFragment))
            xmlResult.Append("</MenuFragment>")

            xmlResult.Append("<AutoCollapseBranches>")
            xmlResult.Append(GetBoolString(Me.AutoCollapseBranches))
            xmlResult.Append("</AutoCollapseBranches>")

            xmlResult.Append("<StartCollapsed>")
            xmlResult.Append(GetBoolString(Me.StartCollapsed))
            xmlResult.Append("</StartCollapsed>")

            xmlResult.Append("<EnableSmartOpen>")
            xmlResult.Append(GetBoolString(Me.EnableSmartOpen))
            xmlResult.Append("</EnableSmartOpen>")

            xmlResult.Append("<EnableMouseOverPopUp>")
            xmlResult.Append(GetBoolString(m_enableMouseOverPopUp))
            xmlResult.Append("</EnableMouseOverPopUp>")

            xmlResult.Append("<IsSlaveControl>")
            xmlResult.Append(GetBoolString(m_isSlaveControl))
            xmlResult.Append("</IsSlaveControl>")

            xmlResult.Append("<StartLevel>")
            xmlResult.Append(Me.StartLevel.ToString())
            xmlResult.Append("</StartLevel>")

            xmlResult.Append("<MenuDepth>")
            xmlResult.Append(Me.MenuDepth.ToString())
            xmlResult.Append("</MenuDepth>")

            xmlResult.Append("<SelectLevel>")
            xmlResult.Append("-1")
            xmlResult.Append("</SelectLevel>")

            xmlResult.Append("<SelectMenuIdString>")
            xmlResult.Append("")
            xmlResult.Append("</SelectMenuIdString>")

            xmlResult.Append("<SelectItemIdString>")
            xmlResult.Append("")
            xmlResult.Append("</SelectItemIdString>")

            xmlResult.Append("<SlaveStartLevelIds>")
            xmlResult.Append("")
            xmlResult.Append("</SlaveStartLevelIds>")

            xmlResult.Append("<DefaultMenuIdString>")
            xmlResult.Append("")
            xmlResult.Append("</DefaultMenuIdString>")

            xmlResult.Append("<SWRevision>")
            xmlResult.Append("8.0.0.073")
            xmlResult.Append("</SWRevision>")

            xmlResult.Append("<CacheInterval>")
            xmlResult.Append(Me.CacheInterval.ToString())
            xmlResult.Append("</CacheInterval>")

            xmlResult.Append("<UseCssHardLink>")
            xmlResult.Append(GetBoolString(Me.UseCssHardLink))
            xmlResult.Append("</UseCssHardLink>")

            xmlResult.Append("<UseJavascriptHardLink>")
            xmlResult.Append(GetBoolString(Me.UseJavascriptHardLink))
            xmlResult.Append("</UseJavascriptHardLink>")

            xmlResult.Append("</Info>")

            xmlResult.Append("<Item>")

            If Not IsNothing(m_menuData) AndAlso Not IsNothing(m_menuData.Item) Then
                ' Only the items of the start menu are written, not its own title or link.
                ' BuildMenuXmlHelper begins at level 0, and submenu elements nest below that.
                xmlResult.Append(BuildMenuXmlHelper(FindStartMenu(m_menuData.Item), 0))
            End If

            xmlResult.Append("</Item>")        ' end of Item
            xmlResult.Append("</MenuDataResult>")   ' end of MenuDataResult

            ' Cached under the same key that was looked up above, so the next build with identical
            ' settings skips the data access and the string building.
            PutCache(GetXmlCacheId(), xmlResult.ToString())
        Else
            ' A cached XML hit means the menu data is not needed, so its flag is cleared without
            ' fetching.
            SetClean_menuData()
            xmlResult.Append(cachedXml)
        End If

        If Not IsNothing(m_rawXmlDoc) Then
            m_rawXmlDoc = Nothing
        End If

        ' The raw tree is replaced rather than edited, so ProcessXml always copies from exactly
        ' the string just built or read.
        m_rawXmlDoc = New XmlDocument
        m_rawXmlDoc.LoadXml(xmlResult.ToString())

        SetClean_rawXml()
    End Sub
    ''' <summary>
    ''' Depth-first search for the Menu or Submenu item whose ItemID equals StartMenuId, returning
    ''' that item's menu. A recursive call that finds nothing returns its own input, so the ID
    ''' comparison distinguishes a hit from a miss. When no match exists anywhere, the whole tree is
    ''' returned.
    ''' </summary>
    Private Function FindStartMenu(ByVal menuItemData As Common.MenuData) As Common.MenuData
        Dim retmenu As Common.MenuData

        If StartMenuId = 0 Then
            retmenu = menuItemData
        Else
            ' Any non-zero start menu id flags the XML as a fragment, whether or not a match is
            ' found.
            m_menuFragment = True
            Dim iterMenu As Common.MenuItemData, tmpMenu As Common.MenuData
            For Each iterMenu In menuItemData.Item
                If iterMenu.ItemType = Common.EkEnumeration.CMSMenuItemType.Menu OrElse iterMenu.ItemType = Common.EkEnumeration.CMSMenuItemType.Submenu Then
                    If iterMenu.ItemID = StartMenuId Then
                        Return iterMenu.Menu
                    Else
                        tmpMenu = FindStartMenu(iterMenu.Menu)
                        If tmpMenu.ID = StartMenuId Then
                            Return tmpMenu
                        End If
                    End If
                End If
            Next
            retmenu = menuItemData
        End If

        Return retmenu
    End Function
    ''' <summary>
    ''' Writes one Item element per entry of the menu. Submenu entries also get a Menu element
    ''' holding the submenu's own fields and, recursively, its items. ItemLevel and MenuLevel carry
    ''' depth, with 0 for the start menu's items.
    ''' </summary>
    Private Function BuildMenuXmlHelper(ByVal item As Common.MenuData, ByVal depth As Integer) As System.Text.StringBuilder
        Dim xmlResult As New System.Text.StringBuilder
        Dim i As Integer
        Dim hasSubMenu As Boolean

        For i = 0 To (item.Item.Length - 1)

            hasSubMenu = (item.Item(i).ItemType = Common.EkEnumeration.CMSMenuItemType.Submenu)
            If (hasSubMenu) Then
                ' Set before the id strings are built, so a submenu item's ItemIdString and its
                ' Menu's MenuIdString both carry its own menu id. Later plain items keep whichever
                ' submenu id was set last during the traversal.
                SetSubmenuId(item.Item(i).Menu.ID)
            End If

            xmlResult.Append("<Item>")

            xmlResult.Append("<ItemId>" & item.Item(i).ItemID.ToString() & "</ItemId>")
            xmlResult.Append("<ItemType>" & GetMenuItemType(item.Item(i).ItemType) & "</ItemType>")
            xmlResult.Append("<ItemSubType>" & item.Item(i).ItemSubType.ToString() & "</ItemSubType>")
            ' Title, description and image are appended as they come from the menu data. Only the
            ' link fields below go through SingleEncode.
            xmlResult.Append("<ItemTitle>" & item.Item(i).ItemTitle & "</ItemTitle>")
            xmlResult.Append("<ItemDescription>" & item.Item(i).ItemDescription & "</ItemDescription>")
            xmlResult.Append("<ItemImage>" & item.Item(i).ItemImage & "</ItemImage>")
            xmlResult.Append("<ItemImageOverride>" & item.Item(i).ItemImageOverride.ToString.ToLowerInvariant & "</ItemImageOverride>")

            ' Every selection flag starts false; ProcessMenuSelection later sets the matching ones
            ' to true.
            xmlResult.Append("<ItemSelected>" & GetBoolString(False) & "</ItemSelected>")

            xmlResult.Append("<ItemLevel>" & depth.ToString() & "</ItemLevel>")
            ' Example: hash e00001a2b, menu 5, current submenu 12 and item 40 give
            ' e00001a2b_5_12_40. That is the form ProcessMenuSelection parses back out of
            ' ekfxmensel.
            xmlResult.Append("<ItemIdString>" & BuildMenuItemIdString(item.Item(i).ItemID) & "</ItemIdString>")

            If (hasSubMenu) Then
                ' The Menu element is opened here and closed by the recursive call at depth + 1,
                ' because only calls with a non-zero depth append </Menu>. The top-level call
                ' therefore never emits a stray closing tag.
                xmlResult.Append("<Menu>")
                xmlResult.Append("<MenuId>" & item.Item(i).Menu.ID.ToString() & "</MenuId>")
                xmlResult.Append("<Title>" & item.Item(i).Menu.Title & "</Title>")
                xmlResult.Append("<Template>" & item.Item(i).Menu.Template & "</Template>")
                xmlResult.Append("<Type>" & GetMenuItemType(item.Item(i).Menu.Type) & "</Type>")
                ' Double quotes become apostrophes before encoding, so the link can sit inside a
                ' double-quoted attribute when transformed.
                xmlResult.Append("<Link>" & SingleEncode(item.Item(i).Menu.Link.Replace(Chr(34), "'")) & "</Link>")
                xmlResult.Append("<ParentId>" & item.Item(i).Menu.ParentID.ToString() & "</ParentId>")
                xmlResult.Append("<AncestorId>" & item.Item(i).Menu.AncestorID.ToString() & "</AncestorId>")
                xmlResult.Append("<FolderId>" & item.Item(i).Menu.FolderID.ToString() & "</FolderId>")
                xmlResult.Append("<Description>" & item.Item(i).Menu.Description & "</Description>")
                xmlResult.Append("<Image>" & item.Item(i).Menu.Image & "</Image>")
                xmlResult.Append("<ImageOverride>" & item.Item(i).Menu.ImageOverride.ToString.ToLowerInvariant & "</ImageOverride>")

                xmlResult.Append("<MenuIdString>" & BuildMenuIdString() & "</MenuIdString>")
                xmlResult.Append("<MenuSelected>" & GetBoolString(False) & "</MenuSelected>")
                ' A menu gets the same level as the submenu item that holds it, and its child
                ' items get that level plus one.
                xmlResult.Append("<MenuLevel>" & depth.ToString() & "</MenuLevel>")

                xmlResult.Append("<ChildMenuSelected>" & GetBoolString(False) & "</ChildMenuSelected>")
                ' Placeholder values rewritten by the ancestor walk in ProcessMenuSelection when a
                ' deeper menu is selected.
                xmlResult.Append("<ChildMenuSelRelDepth>0</ChildMenuSelRelDepth>")

                xmlResult.Append(BuildMenuXmlHelper(item.Item(i).Menu, depth + 1))
            Else
                xmlResult.Append("<ItemLink>" & SingleEncode(item.Item(i).ItemLink.Replace(Chr(34), "'")) & "</ItemLink>")
                ' When no quick link exists, the regular link is written instead, so ItemQuickLink
                ' is always present for the selection passes.
                If Not IsNothing(item.Item(i).ItemQuickLink) Then
                    xmlResult.Append("<ItemQuickLink>" & SingleEncode(item.Item(i).ItemQuickLink.Replace(Chr(34), "'")) & "</ItemQuickLink>")
                Else
                    xmlResult.Append("<ItemQuickLink>" & SingleEncode(item.Item(i).ItemLink.Replace(Chr(34), "'")) & "</ItemQuickLink>")
                End If
                xmlResult.Append("<ItemTarget>" & item.Item(i).ItemTarget & "</ItemTarget>")
            End If
            xmlResult.Append("</Item>")
        Next

        If depth <> 0 Then
            xmlResult.Append("</Menu>")
        End If

        Return (xmlResult)
    End Function
    ''' <summary>
    ''' Plain accessors for the menu and submenu ids. GetMenuFragment uses SetMenuId to change the
    ''' id without the property's dirty marking.
    ''' </summary>
    Private Function GetMenuId() As Long
        Return m_MenuId
    End Function
    Private Sub SetMenuId(ByVal menuId As Long)
        m_MenuId = menuId
        Return
    End Sub
    Private Function GetSubmenuId() As Long
        Return m_SubmenuId
    End Function
    Private Sub SetSubmenuId(ByVal subMenuId As Long)
        m_SubmenuId = subMenuId
        Return
    End Sub
    ''' <summary>
    ''' Example: hash e00001a2b, menu 5 and submenu 12 give e00001a2b_5_12. The menu id here is
    ''' always the control's own menu id, not the submenu's parent.
    ''' </summary>
    Private Function BuildMenuIdString() As String
        Return m_ServerControlIdHashCode & "_" & GetMenuId.ToString() & "_" & Me.GetSubmenuId.ToString()
    End Function
    ''' <summary>
    ''' Appends the item id to the menu id string, giving the four-part form that ekfxmensel
    ''' carries.
    ''' </summary>
    Private Function BuildMenuItemIdString(ByVal itemId As Long) As String
        Return BuildMenuIdString() & "_" & itemId.ToString
    End Function
    ''' <summary>
    ''' Lowercase true and false match the literals compared in XPath predicates such as
    ''' MenuSelected='true'.
    ''' </summary>
    Private Function GetBoolString(ByVal flag As Boolean) As String
        Return CType(IIf(flag, "true", "false"), String)
    End Function
    Private Function GetMenuItemType(ByVal itemType As Common.EkEnumeration.CMSMenuItemType) As String
        ' These names appear in the XML and in XPath predicates; RemoveTopLevelItems and
        ' RemoveAllDeeperLevelsXml compare against Submenu in either case. Content maps to
        ' lowercase content, and any unlisted type falls back to the same value.
        Select Case itemType
            Case Common.EkEnumeration.CMSMenuItemType.Calendar
                Return "Calendar"
            Case Common.EkEnumeration.CMSMenuItemType.Collection
                Return "Collection"
            Case Common.EkEnumeration.CMSMenuItemType.Content
                Return "content"
            Case Common.EkEnumeration.CMSMenuItemType.ExternalLink
                Return "ExternalLink"
            Case Common.EkEnumeration.CMSMenuItemType.Forms
                Return "Forms"
            Case Common.EkEnumeration.CMSMenuItemType.Library
                Return "Library"
            Case Common.EkEnumeration.CMSMenuItemType.Menu
                Return "Menu"
            Case Common.EkEnumeration.CMSMenuItemType.Submenu
                Return "Submenu"
            Case Common.EkEnumeration.CMSMenuItemType.Survey
                Return "Survey"
            Case Common.EkEnumeration.CMSMenuItemType.Javascript
                Return "Javascript"
            Case Else
                Return "content"
        End Select
    End Function
#End Region

#Region "Data Binding"
    Private Sub FilterMenuXml()
        ' Example: StartLevel 2 moves the items at ItemLevel 2 to the root and lowers every level
        ' by 1. A MenuDepth of 1 then removes items at ItemLevel 2, their children, leaving only
        ' the new root items.
        If m_startLevel > 0 Then
            If m_masterControlIdHashCode.Length > 1 AndAlso m_startLevel > 1 Then
                RemoveAllUpperLevelsXml(m_startLevel - 1)
                RemoveTopLevelItems()
            Else
                ' With the default start level of 1, only the ItemLevel 1 items survive as root
                ' items and no renumbering occurs, since the reduction is level minus 1.
                RemoveAllUpperLevelsXml(m_startLevel)
            End If
        End If
        If m_menuDepth > 0 Then
            ' includeRoot is true only when the start level is 0. Then root items sit at level 0,
            ' so the cut is made at depth itself; otherwise the cut is made at depth plus one.
            RemoveAllDeeperLevelsXml(m_menuDepth, (m_startLevel = 0))
        End If
        Return
    End Sub
    Private Sub FilterMenuXmlForSlave()
    End Sub
    Private Sub RemoveInactiveBranchesXml()
        Try

            ' Remove all Submenu-Items who are:
            '  - Direct Siblings of Ancestor Menus which represent an Active Branch
            '  - Direct Siblings of the selected Menu when that menu has children and IS NOT an active Branch.
            Dim inActiveBranchNodes As XmlNodeList
            Dim inActiveBranchNode As XmlNode

            If Not IsNothing(m_xmlDoc) AndAlso m_xmlDoc.HasChildNodes Then
                inActiveBranchNodes = m_xmlDoc.SelectNodes("//Menu[child::ParentId='" & GetMenuId().ToString() & "'][child::MenuSelected='false'][child::ChildMenuSelected='false']/..")
                For Each inActiveBranchNode In inActiveBranchNodes
                    inActiveBranchNode.ParentNode.RemoveChild(inActiveBranchNode)
                Next
            End If
        Catch ex As Exception

            EkException.LogException(ex, EventLogEntryType.Error)
        End Try
        Return
    End Sub
    Private Sub HideInactiveBranchesXml()
        ' This would effectively pre-collapse, regardless of client state and client selection.
        Return
    End Sub
    Private Sub RemoveAllButSpecifiedTopBranchXml(ByVal DesiredBranchMenuId As Long)
        Try
            Dim inActiveBranchNodes As XmlNodeList
            Dim inActiveBranchNode As XmlNode

            If Not IsNothing(m_xmlDoc) AndAlso m_xmlDoc.HasChildNodes Then
                ' Get all children nodes whose Parent is the top-menu, whose ID IS NOT our desired branch id.
                inActiveBranchNodes = m_xmlDoc.SelectNodes("//Menu[child::ParentId='" & GetMenuId().ToString() & "'][child::MenuId!='" & DesiredBranchMenuId.ToString() & "']/..")
                For Each inActiveBranchNode In inActiveBranchNodes
                    inActiveBranchNode.ParentNode.RemoveChild(inActiveBranchNode)
                Next

            End If
        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
        End Try

        Return
    End Sub
    Private Sub RemoveAllButSpecifiedBranchXml(ByVal DesiredBranchMenuId As Long)
        Dim submenuItemNodes As XmlNodeList
        Dim xmlNodes As XmlNodeList
        Dim itemNode As XmlNode
        Dim branchNode As XmlNode = Nothing

        Try
            If Not (IsNothing(m_xmlDoc)) AndAlso m_xmlDoc.HasChildNodes Then
                ' Get the submenu item whose ID IS our desired branch id.
                submenuItemNodes = m_xmlDoc.SelectNodes("//Item[child::ItemType='" & GetMenuItemType(Common.EkEnumeration.CMSMenuItemType.Submenu) & "'][child::ItemId='" & DesiredBranchMenuId.ToString() & "']")

                If Not (IsNothing(submenuItemNodes)) AndAlso submenuItemNodes.Count Then
                    ' Cloned before the root is emptied, because removing the root's children
                    ' would otherwise detach the branch too. When no submenu item matches, the
                    ' root is left empty.
                    branchNode = submenuItemNodes.Item(0).Clone
                End If

                ' Remove all Items from the root
                xmlNodes = m_xmlDoc.SelectNodes("/MenuDataResult/Item/Item")
                ' Every top-level item is removed, including the branch if it was at the top
                ' level. The clone is then the only child re-added.
                For Each itemNode In xmlNodes
                    itemNode.ParentNode.RemoveChild(itemNode)
                Next

                ' Ensure the desired branch is still present.
                xmlNodes = m_xmlDoc.SelectNodes("/MenuDataResult/Item")
                ' The branch is re-added under the root Item with its ItemLevel and MenuLevel
                ' unchanged.
                If Not (IsNothing(xmlNodes)) AndAlso xmlNodes.Count AndAlso Not (IsNothing(branchNode)) Then
                    xmlNodes.Item(0).AppendChild(branchNode)
                End If
            End If
        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the MenuLevel of the submenu whose item has the given ItemId, reading the first
    ''' MenuLevel below that item, which is its own Menu's. When nothing matches, the level is 0.
    ''' </summary>
    Private Function GetXmlMenuLevel(ByVal DesiredBranchMenuId As Long) As Integer
        Dim level As Integer = 0

        Try
            If Not (IsNothing(m_xmlDoc)) AndAlso m_xmlDoc.HasChildNodes Then
                ' Find the first submenu in XML whose ID is equal to our target.
                Dim targetSubMenuNodes As XmlNodeList = m_xmlDoc.SelectNodes("//Item[child::ItemType='" & GetMenuItemType(Common.EkEnumeration.CMSMenuItemType.Submenu) & "'][child::ItemId='" & DesiredBranchMenuId.ToString() & "']//MenuLevel")

                If Not (IsNothing(targetSubMenuNodes)) AndAlso targetSubMenuNodes.Count Then
                    ' Get the SubMenu's level value. Should be only one entry.
                    level = CInt(targetSubMenuNodes.Item(0).InnerText)
                End If
            End If
        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
        End Try

        Return level
    End Function
    Private Sub HideAllButSpecifiedBranchXml(ByVal DesiredBranchMenuId As Long)
        ' This would effectively pre-collapse, regardless of client state and client selection.
        Return
    End Sub
    ' To Fragment Xml menu to only include the levels desired.
    Private Sub RemoveAllDeeperLevelsXml(ByVal MaxLevelDesired As Integer, ByVal includeRoot As Boolean)
        ' Removes every item at the cut level, which takes their whole subtrees with them. A level
        ' of 0 or less returns at once, which is how GetMenuMarkup and FilterMenuXml express no
        ' cut.
        If (MaxLevelDesired <= 0) Then
            Exit Sub
        End If

        Try
            If Not (IsNothing(m_xmlDoc)) AndAlso m_xmlDoc.HasChildNodes Then
                Dim deeperLevelNodes As XmlNodeList

                ' Without a root level of 0, items are counted from 1, so the cut moves one level
                ' down to keep MaxLevelDesired levels visible.
                If (includeRoot = False) Then
                    MaxLevelDesired = (MaxLevelDesired + 1)
                End If

                deeperLevelNodes = m_xmlDoc.SelectNodes("//Item[child::ItemLevel='" & MaxLevelDesired.ToString() & "']")

                Dim includeItem As Boolean = True
                Dim deeperLevelNode As XmlNode
                Dim submenu As XmlNode = Nothing
                Dim subMenuItems As XmlNodeList = Nothing

                For Each deeperLevelNode In deeperLevelNodes
                    includeItem = True
                    ' With Ajax, items at the cut level are kept when their parent menu is
                    ' selected or contains the selection, so the active path stays expandable.
                    If (EnableAjax AndAlso deeperLevelNode.Name.ToLowerInvariant = "item" AndAlso deeperLevelNode.ParentNode.Name.ToLower = "menu") Then
                        If ((Not (deeperLevelNode.ParentNode.SelectSingleNode("MenuSelected") Is Nothing) AndAlso (deeperLevelNode.ParentNode.SelectSingleNode("MenuSelected").InnerText.ToString = "true")) Or (Not (deeperLevelNode.ParentNode.SelectSingleNode("ChildMenuSelected") Is Nothing) AndAlso (deeperLevelNode.ParentNode.SelectSingleNode("ChildMenuSelected").InnerText.ToString = "true"))) Then
                            If (deeperLevelNode.SelectSingleNode("ItemType").InnerText.ToLower = "submenu") Then
                                '  if a menu is selected on client then preserve a level of child items for expansion
                                submenu = deeperLevelNode.SelectSingleNode("./Menu")
                                ' A kept submenu item whose own menu is not selected loses its
                                ' child items. It stays as a collapsed entry that the client can
                                ' expand through a fragment request.
                                If Not (submenu Is Nothing) AndAlso (submenu.SelectSingleNode("MenuSelected").InnerText.ToLower <> "true") Then
                                    ' If not selected then remove all child items 
                                    subMenuItems = submenu.SelectNodes("Item")
                                    If (Not (subMenuItems Is Nothing)) Then
                                        For Each subMenuItem As XmlNode In subMenuItems
                                            submenu.RemoveChild(subMenuItem)
                                        Next
                                    End If
                                End If
                            End If
                            ' Items on the active path are kept, whether or not their children
                            ' were stripped above.
                            includeItem = False
                        End If
                    End If

                    ' If not removing childitems per above processing, remove the node (item in this case)
                    If (includeItem) Then
                        deeperLevelNode.ParentNode.RemoveChild(deeperLevelNode)
                    End If
                Next
            End If
        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
        End Try
        Return
    End Sub
    ''' <summary>
    ''' Makes the items at MinLevelDesired the new root items and lowers every ItemLevel and
    ''' MenuLevel so they are counted from 1. A level of 0 means no reduction.
    ''' </summary>
    Private Sub RemoveAllUpperLevelsXml(ByVal MinLevelDesired As Integer)
        Dim integerLevel As Integer
        Dim levelReduction As Integer

        ' No reduction
        If MinLevelDesired = 0 Then
            Return
        End If

        Try
            If Not (IsNothing(m_xmlDoc)) AndAlso m_xmlDoc.HasChildNodes Then
                Dim effectedMenuNodes As XmlNodeList
                Dim effectedMenuNode As XmlNode

                ' Get all menu items whose level is @ requested min-level.
                effectedMenuNodes = m_xmlDoc.SelectNodes("//Item[child::ItemLevel='" & MinLevelDesired.ToString() & "']")

                ' Get Parent node (of loaded items) and clear its contents
                Dim rootItemNodes As XmlNodeList = m_xmlDoc.SelectNodes("//MenuDataResult/Item")
                Dim effectedMenuNodesCount As Integer
                If Not (IsNothing(rootItemNodes)) AndAlso rootItemNodes.Count Then
                    ' Reading Count here evaluates the whole selection before RemoveAll detaches
                    ' those nodes from the tree, and the detached nodes are appended back below.
                    effectedMenuNodesCount = effectedMenuNodes.Count
                    ' Clears the root Item element. If no item sits at the requested level, the
                    ' root stays empty.
                    rootItemNodes.Item(0).RemoveAll()
                End If

                ' Reload all newly selected items under the root Item Node.
                rootItemNodes = m_xmlDoc.SelectNodes("//MenuDataResult/Item")
                If Not (IsNothing(rootItemNodes)) AndAlso rootItemNodes.Count Then
                    For Each effectedMenuNode In effectedMenuNodes
                        rootItemNodes.Item(0).AppendChild(effectedMenuNode)
                    Next
                End If

                ' Example: MinLevelDesired 3 gives a reduction of 2, so the new root items go from
                ' level 3 to 1 and their children from 4 to 2.
                levelReduction = MinLevelDesired - 1

                ' Reduce the ItemLevel and MenuLevel for all Items and Menus
                'Decrease Item Level
                effectedMenuNodes = m_xmlDoc.SelectNodes("//ItemLevel")
                For Each effectedMenuNode In effectedMenuNodes
                    integerLevel = CType(effectedMenuNode.InnerText, Integer) - levelReduction
                    effectedMenuNode.InnerText = integerLevel.ToString()
                Next
                'Decrease Menu Level
                effectedMenuNodes = m_xmlDoc.SelectNodes("//MenuLevel")
                For Each effectedMenuNode In effectedMenuNodes
                    integerLevel = CType(effectedMenuNode.InnerText, Integer) - levelReduction
                    effectedMenuNode.InnerText = integerLevel.ToString()
                Next
            End If
        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
        End Try
        Return
    End Sub
    ''' <summary>
    ''' Removes top-level plain items, leaving only top-level submenus directly under the root.
    ''' </summary>
    Private Sub RemoveTopLevelItems()
        Try
            If Not (IsNothing(m_xmlDoc)) AndAlso m_xmlDoc.HasChildNodes Then
                Dim effectedMenuNodes As XmlNodeList
                Dim effectedMenuNode As XmlNode

                ' Get children items of root whose type != 'Submenu'
                effectedMenuNodes = m_xmlDoc.SelectNodes("/MenuDataResult/Item/Item[child::ItemType!='Submenu']")
                For Each effectedMenuNode In effectedMenuNodes
                    effectedMenuNode.ParentNode.RemoveChild(effectedMenuNode)
                Next
            End If
        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
        End Try
        Return
    End Sub
#End Region

#Region "XML Preselection"
    ''' <summary>
    ''' Marks the selected item and menu in the working document and records the selection in the
    ''' Info block. Hints come from ekfxmensel, from a fragment web-service call, or from the id,
    ''' pageid and ekfrm query parameters. Ordered passes try each rule, and every pass is skipped
    ''' once an earlier one has succeeded. Selected menus then mark their ancestors, and slave
    ''' controls get their default-branch values.
    ''' </summary>
    Private Sub ProcessMenuSelection()
        Dim selectedMenuId As Long = -1
        Dim selectedMenuDepth As Integer = 0
        Dim selectedMenuNodes As XmlNodeList
        Dim effectedMenuNodes As XmlNodeList
        Dim effectedMenuNode As XmlNode
        Dim effectedMenuSelectedChildren As XmlNodeList
        Dim i As Integer

        Dim ekfInputs() As String
        Dim selectedMenuIdProduct As Long = -1
        Dim selectedMenuSubProduct As Long = -1
        Dim selectedMenuItemProduct As Long = -1
        Dim ParameterContentId As Long = -1
        Dim ParameterFormId As Long = -1
        Dim ParameterPageId As Long = -1
        Dim associatedFolderPageBuilderMatch As Boolean = False
        Dim submenuPlaceHolderId As String = ""
        Dim menuPlaceholderSelectSucess As Boolean = False
        Dim menuItemSelectSucess As Boolean = False
        Dim requestPathAndQuery As String = ""
        Dim requestQueryString As String = ""
        ' Starts empty, so each lookup below returns Nothing when there is no request.
        Dim nameValues As System.Collections.Specialized.NameValueCollection = New System.Collections.Specialized.NameValueCollection

        ' Trace messages are collected throughout and written at the end. Enabled is taken from
        ' LogInfo.
        Dim trace As MenuTracing = New MenuTracing("FlexMenu (ControlID: " & Me.ControlID & ")")
        trace.Enabled = Me.LogInfo
        Try
            If EkFunctions.IsContextValid AndAlso Not IsNothing(HttpContext.Current.Request) AndAlso Not IsNothing(HttpContext.Current.Request.Url) Then
                requestPathAndQuery = HttpContext.Current.Request.Url.PathAndQuery
                requestQueryString = HttpContext.Current.Request.Url.Query.Trim("?"c)
                nameValues = HttpUtility.ParseQueryString(requestQueryString)
                trace.AddInfo("PathAndQuery: " & requestPathAndQuery)
                trace.AddInfo("Query: " & requestQueryString)
            End If

            ' Check the querystring for menu and/or item selection hints.
            If Not IsNothing(nameValues("ekfxmensel")) AndAlso nameValues("ekfxmensel").Length > 0 Then
                ' querystring contains a string defines which menu/item is selected; should be "controlId_menuid_submenuid_menuitemid"
                trace.AddInfo("using ekfxmensel: " & nameValues("ekfxmensel"))
                ' The placeholder flag only records that a hint exists here. It is reset before
                ' searching and set again only if the submenu is actually found.
                menuPlaceholderSelectSucess = True
                'should be "controlId_menuid_submenuid_menuitemid"
                ekfInputs = nameValues("ekfxmensel").Split(Me.m_EkIdSubmenuDelimiter)
                ' Example: ekfxmensel=e00001a2b_5_12_40 yields menu 5, submenu 12 and item 40. A
                ' missing or non-numeric part keeps its value of -1, which disables the passes
                ' that need it.
                If ekfInputs.Length > 1 AndAlso EkFunctions.IsNumeric(ekfInputs(1)) Then
                    selectedMenuIdProduct = Convert.ToInt64(ekfInputs(1))
                End If
                If ekfInputs.Length > 2 AndAlso EkFunctions.IsNumeric(ekfInputs(2)) Then
                    selectedMenuSubProduct = Convert.ToInt64(ekfInputs(2))
                End If
                If ekfInputs.Length > 3 AndAlso EkFunctions.IsNumeric(ekfInputs(3)) Then
                    selectedMenuItemProduct = Convert.ToInt64(ekfInputs(3))
                End If
                trace.AddInfo(" Control ID hash: " & ekfInputs(0))
                trace.AddInfo(" Menu Id: " & selectedMenuIdProduct.ToString())
                trace.AddInfo(" Submenu Id: " & selectedMenuSubProduct.ToString())
                trace.AddInfo(" Menu Item Id: " & selectedMenuItemProduct.ToString())
            ElseIf m_webSrvCall_menuFragSelected Then ' Check the web service call for menu and/or item selection hints.
                trace.AddInfo("Web Service Call - Menu Fragment Selected.")

                ' Web Service Call with a fragment to be selected. 
                menuPlaceholderSelectSucess = True

                selectedMenuIdProduct = m_webSrvCall_menuFragId
                selectedMenuSubProduct = m_webSrvCall_submenuFragId

                trace.AddInfo("Menu Id: " & selectedMenuIdProduct.ToString())
                trace.AddInfo("SubMenu Id: " & selectedMenuSubProduct.ToString())
            Else
                ' Smart selection reads ekfrm first, then id, and finally falls back to pageid as
                ' the content id. The fallback is flagged, so later passes know the id and pageid
                ' were not given separately.
                If Me.EnableSmartSelect Then   ' Membership Attributes
                    ' Check the querystring for smart-menu-selection parameters.
                    If EkFunctions.IsNumeric(nameValues("pageid")) Then
                        ' Only the first of several comma-separated pageid values is used.
                        ParameterPageId = Convert.ToInt64(nameValues("pageid").Split(",")(0))
                        trace.AddInfo("Pagebuilder Template Id (pageid): " & ParameterPageId.ToString())
                    End If
                    If EkFunctions.IsNumeric(nameValues("ekfrm")) Then
                        ParameterFormId = Convert.ToInt64(nameValues("ekfrm"))
                        trace.AddInfo("Form Id (ekfrm): " & ParameterFormId.ToString())
                    ElseIf EkFunctions.IsNumeric(nameValues("id")) Then
                        ParameterContentId = Convert.ToInt64(nameValues("id"))
                        trace.AddInfo("Content Id (id): " & ParameterContentId.ToString())
                    ElseIf ParameterPageId > 0 Then
                        ParameterContentId = ParameterPageId
                        associatedFolderPageBuilderMatch = True
                        trace.AddInfo("Pagebuilder Content Id (pageid): " & ParameterContentId.ToString() & " (using Page-ID as Content-ID)")
                    End If
                End If
            End If


            ' Every pass from here on depends on the working document having content; an empty
            ' document only adds a trace entry.
            If Not (IsNothing(m_xmlDoc)) AndAlso m_xmlDoc.HasChildNodes Then
                Dim currentMenuId As Integer

                trace.AddInfo("-------------------------------------------")
                trace.AddInfo("Searching menu for matches:")

                ' Determine active ancestor and 'ItemSelected' menu-item

                If (menuPlaceholderSelectSucess = True) Then

                    ' Menu/Submenu selected based on a querystring (ekfxmensel) which is the most common reason.
                    menuPlaceholderSelectSucess = False

                    ' A submenu id of 0 is tried too. Only the first Menu with that MenuId is
                    ' marked selected.
                    If (selectedMenuSubProduct >= 0) Then
                        effectedMenuNodes = m_xmlDoc.SelectNodes("//Menu[child::MenuId='" & selectedMenuSubProduct.ToString() & "']/MenuSelected/text()")
                        If Not (IsNothing(effectedMenuNodes)) AndAlso effectedMenuNodes.Count > 0 Then
                            effectedMenuNodes.Item(0).Value = "true"
                            menuPlaceholderSelectSucess = True
                            trace.AddInfo("Submenu Match Found: " & selectedMenuSubProduct.ToString() & " (SubMenuId designated by either Web Service Call or ekfxmensel querystring parameter)")
                        End If
                    End If
                End If

                ' First pass: the id and pageid were both given explicitly. An item is selected
                ' only if its quick link contains both as exact parameters.
                If Not menuPlaceholderSelectSucess AndAlso Not menuItemSelectSucess AndAlso Me.EnableSmartSelect AndAlso selectedMenuSubProduct < 0 AndAlso ParameterContentId >= 0 AndAlso ParameterPageId >= 0 AndAlso Not associatedFolderPageBuilderMatch Then
                    ' Highest level of smart menu selection uses both the ID and PageID, IF BOTH ARE PAGEBUILDER QUERYSTRING PARAMS and they are explicitly identified (and do not match in context of ID = PageID).
                    effectedMenuNodes = m_xmlDoc.SelectNodes("//Item[contains(child::ItemQuickLink, 'id=" & ParameterContentId.ToString() & "')]/ItemQuickLink/text()")

                    For i = 0 To (effectedMenuNodes.Count - 1)
                        ' The contains test only narrows the candidates; ValidateNodeLink requires
                        ' the exact pair. A link /p.aspx?pageid=7&id=50 contains id=5 but is
                        ' rejected for a content id of 5.
                        If ValidateNodeLink(effectedMenuNodes.Item(i).Value, "id=" & ParameterContentId.ToString()) AndAlso ValidateNodeLink(effectedMenuNodes.Item(i).Value, "pageid=" & ParameterPageId.ToString()) Then
                            ' The exact link text is used to find the item again. If several items
                            ' share that link, the first in document order is selected.
                            selectedMenuNodes = m_xmlDoc.SelectNodes("//Item[child::ItemQuickLink='" & effectedMenuNodes.Item(i).Value & "']/ItemSelected/text()")
                            If selectedMenuNodes.Count > 0 Then
                                selectedMenuNodes.Item(0).Value = "true"
                                menuItemSelectSucess = True
                                trace.AddInfo("Menu-Item Match Found: pageid=" & ParameterPageId.ToString() & " and id=" & ParameterContentId.ToString() & " (Menu Item PageId matches querystring pageid - PageBuilder Template, and Menu Item Id matches querystring id - probably Content ID)")
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' Second pass: no explicit pageid, or pageid used as the content id. An item is
                ' selected when its quick link has id equal to the content id.
                If Not menuPlaceholderSelectSucess AndAlso Not menuItemSelectSucess AndAlso Me.EnableSmartSelect AndAlso selectedMenuSubProduct < 0 AndAlso ParameterContentId >= 0 Then
                    ' If PageId is an unreferenced, Conect-ID only item match
                    If ParameterPageId < 0 OrElse associatedFolderPageBuilderMatch Then
                        effectedMenuNodes = m_xmlDoc.SelectNodes("//Item[contains(child::ItemQuickLink, 'id=" & ParameterContentId.ToString() & "')]/ItemQuickLink/text()")

                        For i = 0 To (effectedMenuNodes.Count - 1)
                            If ValidateNodeLink(effectedMenuNodes.Item(i).Value, "id=" & ParameterContentId.ToString()) Then
                                selectedMenuNodes = m_xmlDoc.SelectNodes("//Item[child::ItemQuickLink='" & effectedMenuNodes.Item(i).Value & "']/ItemSelected/text()")
                                If selectedMenuNodes.Count > 0 Then
                                    selectedMenuNodes.Item(0).Value = "true"
                                    menuItemSelectSucess = True
                                    trace.AddInfo("Menu-Item Match Found: id=" & ParameterContentId.ToString() & " (Menu Item Id matches querystring id - probably Content ID)")
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If

                ' Third pass: the content id is compared to pageid in item quick links. The
                ' noContain argument rejects links that also have an id parameter, so
                ' /p.aspx?pageid=7 matches 7 but /p.aspx?pageid=7&id=3 does not.
                If Not menuPlaceholderSelectSucess AndAlso Not menuItemSelectSucess AndAlso Me.EnableSmartSelect AndAlso selectedMenuSubProduct < 0 AndAlso ParameterContentId >= 0 Then
                    effectedMenuNodes = m_xmlDoc.SelectNodes("//Item[contains(child::ItemQuickLink, 'pageid=" & ParameterContentId.ToString() & "')]/ItemQuickLink/text()")

                    For i = 0 To (effectedMenuNodes.Count - 1)
                        If ValidateNodeLink(effectedMenuNodes.Item(i).Value, "pageid=" & ParameterContentId.ToString(), "id=") Then
                            selectedMenuNodes = m_xmlDoc.SelectNodes("//Item[child::ItemQuickLink='" & effectedMenuNodes.Item(i).Value & "']/ItemSelected/text()")
                            If selectedMenuNodes.Count > 0 Then
                                selectedMenuNodes.Item(0).Value = "true"
                                menuItemSelectSucess = True
                                trace.AddInfo("Menu-Item Match Found: pageid=" & ParameterContentId.ToString() & " (Menu Item PageId matches querystring pageid - PageBuilder)")
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' Same id test as the second pass, but against Menu Link values, so a menu rather
                ' than an item becomes selected.
                If Not menuPlaceholderSelectSucess AndAlso Not menuItemSelectSucess AndAlso Me.EnableSmartSelect AndAlso selectedMenuSubProduct < 0 AndAlso ParameterContentId >= 0 Then
                    ' If PageId is an unreferenced, Conect-ID only item match
                    If ParameterPageId < 0 OrElse associatedFolderPageBuilderMatch Then
                        effectedMenuNodes = m_xmlDoc.SelectNodes("//Item/Menu[contains(child::Link, 'id=" & ParameterContentId.ToString() & "')]/Link/text()")

                        For i = 0 To (effectedMenuNodes.Count - 1)
                            If ValidateNodeLink(effectedMenuNodes.Item(i).Value, "id=" & ParameterContentId.ToString()) Then
                                selectedMenuNodes = m_xmlDoc.SelectNodes("//Item/Menu[child::Link='" & effectedMenuNodes.Item(i).Value & "']/MenuSelected/text()")
                                If selectedMenuNodes.Count > 0 Then
                                    selectedMenuNodes.Item(0).Value = "true"
                                    menuPlaceholderSelectSucess = True
                                    trace.AddInfo("Menu-Item Match Found: id=" & ParameterContentId.ToString() & " (Menu Item Id matches querystring id - probably Content ID)")
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If

                ' Same pageid test as the third pass, applied to Menu Link values.
                If Not menuPlaceholderSelectSucess AndAlso Not menuItemSelectSucess AndAlso Me.EnableSmartSelect AndAlso selectedMenuSubProduct < 0 AndAlso ParameterContentId >= 0 Then
                    effectedMenuNodes = m_xmlDoc.SelectNodes("//Item/Menu[contains(child::Link, 'pageid=" & ParameterContentId.ToString() & "')]/Link/text()")

                    For i = 0 To (effectedMenuNodes.Count - 1)
                        If ValidateNodeLink(effectedMenuNodes.Item(i).Value, "pageid=" & ParameterContentId.ToString(), "id=") Then
                            selectedMenuNodes = m_xmlDoc.SelectNodes("//Item/Menu[child::Link='" & effectedMenuNodes.Item(i).Value & "']/MenuSelected/text()")
                            If selectedMenuNodes.Count > 0 Then
                                selectedMenuNodes.Item(0).Value = "true"
                                menuPlaceholderSelectSucess = True
                                trace.AddInfo("Menu-Item Match Found: pageid=" & ParameterContentId.ToString() & " (Menu Item PageId matches querystring pageid - PageBuilder)")
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' Form pass: an item is selected when its quick link carries ekfrm equal to the
                ' form id.
                If Not menuPlaceholderSelectSucess AndAlso Not menuItemSelectSucess AndAlso Me.EnableSmartSelect AndAlso selectedMenuSubProduct < 0 AndAlso ParameterFormId >= 0 Then
                    ' Forms have no times to match on other than the ekfrm querystring param value as the item id.
                    effectedMenuNodes = m_xmlDoc.SelectNodes("//Item[contains(child::ItemQuickLink, 'ekfrm=" & ParameterFormId.ToString() & "')]/ItemQuickLink/text()")

                    For i = 0 To (effectedMenuNodes.Count - 1)
                        If ValidateNodeLink(effectedMenuNodes.Item(i).Value, "ekfrm=" & ParameterFormId.ToString()) Then
                            selectedMenuNodes = m_xmlDoc.SelectNodes("//Item[child::ItemQuickLink='" & effectedMenuNodes.Item(i).Value & "']/ItemSelected/text()")
                            If selectedMenuNodes.Count > 0 Then
                                selectedMenuNodes.Item(0).Value = "true"
                                menuItemSelectSucess = True
                                trace.AddInfo("Menu-Item Match Found: ekfrm=" & ParameterFormId.ToString() & " (Menu Item Id matches querystring id - Form ID)")
                                Exit For
                            End If
                        End If
                    Next
                End If

                If Not menuPlaceholderSelectSucess AndAlso Not menuItemSelectSucess AndAlso Me.EnableSmartSelect AndAlso selectedMenuSubProduct < 0 AndAlso ParameterFormId >= 0 Then
                    ' Forms have no times to match on other than the ekfrm querystring param value as the item id.
                    effectedMenuNodes = m_xmlDoc.SelectNodes("//Item[contains(child::ItemQuickLink, 'ekfrm=" & ParameterFormId.ToString() & "')]/ItemQuickLink/text()")

                    For i = 0 To (effectedMenuNodes.Count - 1)
                        If ValidateNodeLink(effectedMenuNodes.Item(i).Value, "ekfrm=" & ParameterFormId.ToString()) Then
                            selectedMenuNodes = m_xmlDoc.SelectNodes("//Item[child::ItemQuickLink='" & effectedMenuNodes.Item(i).Value & "']/ItemSelected/text()")
                            If selectedMenuNodes.Count > 0 Then
                                selectedMenuNodes.Item(0).Value = "true"
                                menuItemSelectSucess = True
                                trace.AddInfo("Menu-Item Match Found: ekfrm=" & ParameterFormId.ToString() & " (Menu Item Id matches querystring id - Form ID)")
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' After a submenu was selected from ekfxmensel or a fragment call, the item id
                ' from the hint picks the item. A missing item id of -1 matches nothing.
                If menuPlaceholderSelectSucess AndAlso Not menuItemSelectSucess AndAlso selectedMenuSubProduct >= 0 Then
                    'placeholder did match and at least one menuItem WAS selected. Place holder takes precedent
                    effectedMenuNodes = m_xmlDoc.SelectNodes("//Item[child::ItemId='" & selectedMenuItemProduct.ToString() & "']/ItemSelected/text()")
                    If Not IsNothing(effectedMenuNodes) AndAlso effectedMenuNodes.Count > 0 Then
                        effectedMenuNodes.Item(0).Value = "true"
                        menuItemSelectSucess = True
                        trace.AddInfo("Menu-Item Match Found: ItemId=" & selectedMenuItemProduct.ToString() & " (ekfxmensel querystring ItemId identifies menu-item)")
                    End If
                End If

                ' Case-insensitive exact comparison of RawUrl with each ItemLink. InnerText
                ' returns the decoded text, so an encoded ampersand compares as a plain one.
                If Not menuItemSelectSucess AndAlso Not menuPlaceholderSelectSucess AndAlso Me.EnableItemLinkPathMatching AndAlso EkFunctions.IsContextValid AndAlso HttpContext.Current.Request.RawUrl.Length > 0 Then
                    ' Ensure the Url.RawURL matches a menu-item ItemLink before selecting that menu-item.
                    effectedMenuNodes = m_xmlDoc.SelectNodes("//Item/ItemLink")
                    If Not IsNothing(effectedMenuNodes) AndAlso effectedMenuNodes.Count > 0 Then
                        For Each effectedMenuNode In effectedMenuNodes
                            If effectedMenuNode.InnerText.ToLower = HttpContext.Current.Request.RawUrl.ToLower Then
                                Dim selectedImteXmlNodeText As XmlNode = effectedMenuNode.ParentNode.SelectSingleNode("ItemSelected/text()")
                                If selectedImteXmlNodeText IsNot Nothing Then
                                    selectedImteXmlNodeText.Value = "true"
                                    menuItemSelectSucess = True
                                    trace.AddInfo("Menu-Item Match Found: ItemLink=" & HttpContext.Current.Request.RawUrl() & " (RawUrl matches menu-item ItemLink)")
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
                ' Same comparison, but with the request PathAndQuery against ItemQuickLink values.
                If Not menuItemSelectSucess AndAlso Not menuPlaceholderSelectSucess AndAlso Me.EnableSubmenuLinkPathMatching AndAlso requestPathAndQuery.Length > 0 Then
                    ' If can't find a Placeholder Id, try using the current request path to find a menu-item under a menu that should be selected.
                    effectedMenuNodes = m_xmlDoc.SelectNodes("//Item/ItemQuickLink")
                    If Not IsNothing(effectedMenuNodes) AndAlso effectedMenuNodes.Count > 0 Then
                        For Each effectedMenuNode In effectedMenuNodes
                            If effectedMenuNode.InnerText.ToLower = requestPathAndQuery.ToLower Then
                                Dim selectedImteXmlNodeText As XmlNode = effectedMenuNode.ParentNode.SelectSingleNode("ItemSelected/text()")
                                If selectedImteXmlNodeText IsNot Nothing Then
                                    selectedImteXmlNodeText.Value = "true"
                                    menuItemSelectSucess = True
                                    trace.AddInfo("Menu-Item Match Found: ItemQuickLink=" & requestPathAndQuery & " (Url.PathAndQuery matches menu ItemQuickLink)")
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
                If Not menuPlaceholderSelectSucess Then
                    If menuItemSelectSucess Then
                        ' An item selected by a link pass makes its parent Menu selected too. An
                        ' item directly under the root has no MenuSelected sibling, so no menu is
                        ' marked for it.
                        selectedMenuNodes = m_xmlDoc.SelectNodes("//Item[child::ItemSelected='true']/../MenuSelected/text()")
                        If Not IsNothing(selectedMenuNodes) AndAlso selectedMenuNodes.Count > 0 Then
                            selectedMenuNodes.Item(0).Value = "true"
                            menuPlaceholderSelectSucess = True
                            selectedMenuNodes = m_xmlDoc.SelectNodes("//Item[child::ItemSelected='true']/../MenuId/text()")
                            If Not IsNothing(selectedMenuNodes) AndAlso selectedMenuNodes.Count > 0 Then
                                trace.AddInfo("Selected Items' Parent Menu Id: " & selectedMenuNodes.Item(0).Value)
                            End If
                        End If
                    End If
                End If

                ' Submenu fallback, used only when no menu has been selected yet. Several rules
                ' each try to produce a selectedMenuId, and the first to reach 0 or more wins.
                ' submenuPlaceHolderId collects a description for the trace.
                If Me.EnableSmartSelect AndAlso Not menuPlaceholderSelectSucess Then
                    submenuPlaceHolderId = ""
                    If (ParameterContentId >= 0) Then
                        ' Folder association lookup, cached per menu and content id. A failure
                        ' returns -1.
                        selectedMenuId = GetActiveSubmenuId(GetMenuId(), ParameterContentId)
                        If selectedMenuId >= 0 Then
                            submenuPlaceHolderId = "folder association found for contentId: " & ParameterContentId.ToString()
                        End If
                    End If
                    If selectedMenuId < 0 AndAlso ParameterFormId >= 0 Then
                        selectedMenuId = GetActiveSubmenuId(GetMenuId(), ParameterFormId)
                        If selectedMenuId >= 0 Then
                            submenuPlaceHolderId = "folder association found for formId: " & ParameterFormId.ToString()
                        End If
                    End If

                    ' A menu whose Link equals the request PathAndQuery, ignoring case, is chosen.
                    ' The first match ends the search even if its MenuId is not numeric.
                    If selectedMenuId < 0 AndAlso Me.EnableSubmenuLinkPathMatching AndAlso requestPathAndQuery.Length > 0 Then
                        ' If MenuId not already understood by a PageBuilder and/or Forms-ContentId, Then find a Menu with a match on it's Link.
                        effectedMenuNodes = m_xmlDoc.SelectNodes("//Menu/Link")
                        If Not IsNothing(effectedMenuNodes) AndAlso effectedMenuNodes.Count > 0 Then
                            For Each effectedMenuNode In effectedMenuNodes
                                If (effectedMenuNode.InnerText.ToLower = requestPathAndQuery.ToLower) Then
                                    Dim selectedImteXmlNodeText As XmlNode = effectedMenuNode.ParentNode.SelectSingleNode("MenuId/text()")
                                    If Not (selectedImteXmlNodeText Is Nothing) Then
                                        submenuPlaceHolderId = selectedImteXmlNodeText.Value
                                        If EkFunctions.IsNumeric(submenuPlaceHolderId) Then
                                            selectedMenuId = Convert.ToInt64(submenuPlaceHolderId)
                                            If selectedMenuId >= 0 Then
                                                submenuPlaceHolderId = "Url.PathAndQuery matches a Menu-Buttons Link: " + requestPathAndQuery
                                            End If
                                        End If
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' Same rule, using RawUrl instead of PathAndQuery.
                    If selectedMenuId < 0 AndAlso Me.EnableSubmenuLinkPathMatching AndAlso EkFunctions.IsContextValid _
                        AndAlso HttpContext.Current.Request.RawUrl.Length > 0 Then
                        ' If MenuId not already understood by a PageBuilder and/or Forms-ContentId, Then find a Menu with a match on it's Link.
                        effectedMenuNodes = m_xmlDoc.SelectNodes("//Menu/Link")
                        If Not (IsNothing(effectedMenuNodes)) AndAlso effectedMenuNodes.Count > 0 Then
                            For Each effectedMenuNode In effectedMenuNodes
                                If (effectedMenuNode.InnerText.ToLower = HttpContext.Current.Request.RawUrl.ToLower) Then
                                    Dim selectedImteXmlNodeText As XmlNode = effectedMenuNode.ParentNode.SelectSingleNode("MenuId/text()")
                                    If Not (selectedImteXmlNodeText Is Nothing) Then
                                        submenuPlaceHolderId = selectedImteXmlNodeText.Value
                                        If EkFunctions.IsNumeric(submenuPlaceHolderId) Then
                                            selectedMenuId = Convert.ToInt64(submenuPlaceHolderId)
                                            If (selectedMenuId >= 0) Then
                                                submenuPlaceHolderId = "URL matches a Menu-Buttons Link (RawUrl): " + HttpContext.Current.Request.RawUrl
                                            End If
                                        End If
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If


                    ' Template rule: each menu's associated templates, separated by semicolons,
                    ' are checked against the request.
                    If selectedMenuId < 0 AndAlso Me.EnableSubmenuTemplateMatching Then
                        ' If can't find a Placeholder Id or couldn't identify an appropriate submenu-level menu using Link, Then find a Menu with a match on it's Template.
                        effectedMenuNodes = m_xmlDoc.SelectNodes("//Menu/MenuId/text()")

                        For i = 0 To (effectedMenuNodes.Count - 1)
                            If Not (IsNothing(effectedMenuNodes)) AndAlso effectedMenuNodes.Count > 0 AndAlso Not IsNothing(effectedMenuNodes.Item(i)) AndAlso EkFunctions.IsNumeric(effectedMenuNodes.Item(i).Value) Then
                                submenuPlaceHolderId = GetMenuAssociatedTemplates(Convert.ToInt64(effectedMenuNodes.Item(i).Value)).ToLower
                                submenuPlaceHolderId = submenuPlaceHolderId.Trim(";")
                                If (submenuPlaceHolderId.Length > 0) Then
                                    Dim menuTemplates As String() = submenuPlaceHolderId.Split(";")
                                    For Each submenuPlaceHolderId In menuTemplates
                                        ' FYI, 'requestPathAndQuery.Contains(submenuPlaceHolderId)' handles cases both with and without/before/after querystring params.
                                        If submenuPlaceHolderId.Length > 0 AndAlso requestPathAndQuery.ToLower.Contains(submenuPlaceHolderId) AndAlso (GetFilename(requestPathAndQuery.ToLower) = GetFilename(submenuPlaceHolderId)) Then
                                            ' A template matches when it appears in the lowercased
                                            ' PathAndQuery and both have the same file name.
                                            ' Template products.aspx matches
                                            ' /shop/products.aspx?id=3 because both yield
                                            ' products.aspx.
                                            selectedMenuId = Convert.ToInt64(effectedMenuNodes.Item(i).Value)
                                            Exit For
                                        End If
                                    Next
                                    ' The inner loop reuses submenuPlaceHolderId as its variable,
                                    ' so after a match it still holds the matching template for
                                    ' the trace text.
                                    If selectedMenuId >= 0 Then
                                        submenuPlaceHolderId = "Url.PathAndQuery matches Template Association: " & submenuPlaceHolderId
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If

                    ' Link-item rule: a form id takes precedence over the content id. The chosen
                    ' id must match the itemid parameter of a menu link that names linkit.aspx.
                    If selectedMenuId < 0 AndAlso Me.EnableSubmenuLinkPathMatching Then
                        Dim explicitId As Long = -1
                        Dim isSmartSubmenuIdentifier As Boolean = False
                        Dim nodeText As String = ""
                        Dim nodeQueryString As System.Collections.Specialized.NameValueCollection
                        Dim linkItemId As Long = 0

                        ' Update the explicit ID to be smart-select based only if Explicit ID is invalid.
                        If (ParameterFormId >= 0) Then
                            explicitId = ParameterFormId
                            isSmartSubmenuIdentifier = True
                        ElseIf ParameterContentId >= 0 Then
                            explicitId = ParameterContentId
                        End If

                        ' If we have an explicit ID and the request RawUrl is valid.
                        If explicitId >= 0 AndAlso requestPathAndQuery.Length > 0 Then

                            ' Get Menu Links which explicitly contain the same ID value as candidates.
                            effectedMenuNodes = m_xmlDoc.SelectNodes("//Menu/Link[contains(., 'ItemID=" & explicitId.ToString() & "')]/..")
                            ' The mixed-case ItemID text is searched first, then the lowercase
                            ' form if nothing was found.
                            If IsNothing(effectedMenuNodes) Or effectedMenuNodes.Count = 0 Then
                                effectedMenuNodes = m_xmlDoc.SelectNodes("//Menu/Link[contains(., 'itemid=" & explicitId.ToString() & "')]/..")
                            End If

                            ' Candidates qualify only if the value of ITEMID is the same as our desired ID
                            If Not (IsNothing(effectedMenuNodes)) AndAlso effectedMenuNodes.Count Then
                                For i = 0 To (effectedMenuNodes.Count - 1)
                                    ' The link text is read from a clone of the candidate Menu
                                    ' element.
                                    selectedMenuNodes = effectedMenuNodes.Item(i).Clone.SelectNodes("//Link/text()")
                                    If Not (IsNothing(selectedMenuNodes)) AndAlso selectedMenuNodes.Count Then
                                        nodeText = selectedMenuNodes.Item(0).Value
                                        If (nodeText.ToLowerInvariant.Contains("linkit.aspx")) Then
                                            nodeQueryString = HttpUtility.ParseQueryString(nodeText.ToLowerInvariant)
                                            ' The whole lowercased link is parsed as a query
                                            ' string. The candidate qualifies only if its itemid
                                            ' value parses and equals the chosen id.
                                            If Not (IsNothing(nodeQueryString)) AndAlso Long.TryParse(nodeQueryString("itemid"), linkItemId) AndAlso (explicitId = linkItemId) Then
                                                If (isSmartSubmenuIdentifier) Then
                                                    ' A form id also requires linkidentifier=ekfrm in
                                                    ' the link before the candidate's MenuId is taken.
                                                    If (nodeText.ToLowerInvariant.Contains("linkidentifier=ekfrm")) Then
                                                        ' LinkIT smart ID # = form id (ekfrm) look for a menuid in MenuLink
                                                        selectedMenuNodes = effectedMenuNodes.Item(i).Clone.SelectNodes("./MenuId/text()")
                                                        If Not (IsNothing(selectedMenuNodes)) AndAlso selectedMenuNodes.Count Then
                                                            nodeText = selectedMenuNodes.Item(0).Value
                                                            If nodeText.Length > 0 AndAlso EkFunctions.IsNumeric(nodeText) Then
                                                                selectedMenuId = Convert.ToInt64(nodeText)
                                                                submenuPlaceHolderId = "URL file-name matches menu-buttons link, using LinkIt.aspx and ekfrm (Form ID) - Menu ID: " + selectedMenuId.ToString
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                    Continue For ' in case the above IF failed, only the single dimensional Menu ID optioin remains.
                                                Else
                                                    ' A content id also requires linkidentifier=id in
                                                    ' the link.
                                                    If (nodeText.ToLowerInvariant.Contains("linkidentifier=id")) Then
                                                        ' LinkIT smart ID # = Content id (id) look for a menuid in MenuLink
                                                        selectedMenuNodes = effectedMenuNodes.Item(i).Clone.SelectNodes("./MenuId/text()")
                                                        If Not (IsNothing(selectedMenuNodes)) AndAlso selectedMenuNodes.Count Then
                                                            nodeText = selectedMenuNodes.Item(0).Value
                                                            If nodeText.Length > 0 AndAlso EkFunctions.IsNumeric(nodeText) Then
                                                                selectedMenuId = Convert.ToInt64(nodeText)
                                                                submenuPlaceHolderId = "URL file-name matches menu-buttons link, using LinkIt.aspx and id (Content ID) - Menu ID: " + selectedMenuId.ToString
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If

                    ' Whichever rule produced an id, the first Menu with that MenuId is marked
                    ' selected.
                    If (selectedMenuId >= 0) Then
                        effectedMenuNodes = m_xmlDoc.SelectNodes("//Menu[child::MenuId='" & selectedMenuId.ToString() & "']/MenuSelected/text()")
                        If Not (IsNothing(effectedMenuNodes)) AndAlso effectedMenuNodes.Count > 0 Then
                            effectedMenuNodes.Item(0).Value = "true"
                            menuPlaceholderSelectSucess = True
                            trace.AddInfo("Submenu Match Found, Menu ID: " & selectedMenuId.ToString() &
                                        IIf(submenuPlaceHolderId.Length > 0, ", Details: " & submenuPlaceHolderId, ""))
                        End If
                    End If
                End If

                ' Pass 4 - if above did not provide a match to selected item, check for a match with ID of seleted item
                If (Me.UseAliasRealId) Then
                    ' The first item whose ItemId equals the content id is selected, and its
                    ' parent menu is reselected as in the earlier promotion step.
                    If Not (menuPlaceholderSelectSucess) AndAlso Not (menuItemSelectSucess) AndAlso Me.EnableSmartSelect AndAlso ParameterContentId >= 0 Then
                        effectedMenuNodes = m_xmlDoc.SelectNodes("//Item[child::ItemId='" & ParameterContentId.ToString() & "']/ItemSelected/text()")

                        If effectedMenuNodes.Count > 0 Then
                            effectedMenuNodes.Item(0).Value = "true"
                            menuItemSelectSucess = True
                            trace.AddInfo("Menu-Item Match Found: ItemId=" & ParameterContentId.ToString() & " (UseAliasRealId Enabled, forced first match found to selected)")

                            ' Reselect the items' parent menus and continue processing
                            effectedMenuNodes = m_xmlDoc.SelectNodes("//Item[child::ItemSelected='true']/../MenuSelected/text()")
                            If Not IsNothing(effectedMenuNodes) AndAlso effectedMenuNodes.Count > 0 Then
                                effectedMenuNodes.Item(0).Value = "true"
                                menuPlaceholderSelectSucess = True
                                trace.AddInfo("Selecting itendified items' parent menu(s).")
                            End If
                        End If
                    End If
                End If

                ' Once a menu is selected, the first selected Menu in document order defines the
                ' selection depth. Its level and MenuIdString are written into the Info block for
                ' the transform.
                If (menuPlaceholderSelectSucess) Then
                    effectedMenuNodes = m_xmlDoc.SelectNodes("//Menu[child::MenuSelected='true']")
                    If Not (IsNothing(effectedMenuNodes)) AndAlso effectedMenuNodes.Count > 0 Then
                        effectedMenuNode = effectedMenuNodes.Item(0)

                        If Not (IsNothing(effectedMenuNode)) AndAlso effectedMenuNode.HasChildNodes Then
                            selectedMenuDepth = Convert.ToInt32(effectedMenuNode.SelectNodes("./MenuLevel/text()").Item(0).Value)
                            SetInfoXmlValue("SelectLevel", selectedMenuDepth.ToString())
                            SetInfoXmlValue("SelectMenuIdString", effectedMenuNode.SelectNodes("./MenuIdString/text()").Item(0).Value)
                        End If
                        ' Walks up from the selected menu to the document node. Each Menu above it
                        ' gets ChildMenuSelected set to true and its distance to the selected
                        ' level recorded.
                        Do Until (IsNothing(effectedMenuNode))
                            If (effectedMenuNode.Name = "Menu") Then
                                ' Retrieve the depth where unselected children begin. Some Menu Tags are not Item Tags (Btn-Txt) and have a diffrent depth.
                                currentMenuId = Convert.ToInt32(effectedMenuNode.SelectNodes("./MenuLevel/text()").Item(0).Value)
                                ' currentMenuId holds the ancestor's MenuLevel here. Example: with
                                ' the selected menu at level 3, a parent Menu at level 2 gets a
                                ' relative depth of 1 and a grandparent at level 1 gets 2; the
                                ' selected menu itself is skipped because 3 is not below 3.
                                If (currentMenuId < selectedMenuDepth) Then
                                    ' Set the ChildMenuSelected as TRUE
                                    effectedMenuNode.SelectNodes("./ChildMenuSelected/text()").Item(0).Value = "true"
                                    effectedMenuNode.SelectNodes("./ChildMenuSelRelDepth/text()").Item(0).Value = (selectedMenuDepth - currentMenuId).ToString()
                                End If
                            End If

                            ' Move up to the parent.
                            effectedMenuNode = effectedMenuNode.ParentNode
                        Loop
                    End If

                    ' The first selected item's id string goes into SelectItemIdString.
                    effectedMenuNodes = m_xmlDoc.SelectNodes("//Item[child::ItemSelected='true']/ItemIdString/text()")
                    If Not IsNothing(effectedMenuNodes) AndAlso effectedMenuNodes.Count > 0 Then
                        SetInfoXmlValue("SelectItemIdString", effectedMenuNodes.Item(0).Value)
                    End If
                End If
                If menuPlaceholderSelectSucess = False Then
                    trace.AddInfo("No matches were found to any submenus.")
                End If
                If menuItemSelectSucess = False Then
                    trace.AddInfo("No matches were found to any menu-items.")
                End If

                trace.AddInfo("-------------------------------------------")

            Else
                trace.AddInfo("The XmlDocument is Empty!")
            End If

            trace.AddInfo("Menu Info: ")
            trace.AddInfo("  Start Level: " & Me.StartLevel.ToString)
            trace.AddInfo("  Menu Depth: " & Me.MenuDepth.ToString)
            trace.AddInfo("  ControlID: " & Me.ControlID)

            ' Slave controls record default-branch information, reading levels as built.
            If m_isSlaveControl = True Then
                trace.AddInfo("  Menu is a slave control.")
                trace.AddInfo("  Slave-MasterControlId: " & Me.MasterControlId)

                ' Should the slave menu have an "active" default branch, capture child menuId here.
                selectedMenuNodes = m_xmlDoc.SelectNodes("//Item[child::ItemLevel='" & Me.StartLevel.ToString() & "']")
                ' Uses the first item at StartLevel. In both branches below, the MenuIdString of
                ' its nearest enclosing Menu becomes DefaultMenuIdString.
                If Not IsNothing(selectedMenuNodes) AndAlso selectedMenuNodes.Count > 0 Then
                    effectedMenuSelectedChildren = selectedMenuNodes.Item(0).SelectNodes("./ItemType/text()")
                    If Not IsNothing(effectedMenuSelectedChildren) AndAlso effectedMenuSelectedChildren.Count > 0 Then
                        If String.Equals("Submenu", effectedMenuSelectedChildren.Item(0).Value) Then
                            effectedMenuNode = GetParentMenuXmlNode(selectedMenuNodes.Item(0))
                            If Not IsNothing(effectedMenuNode) AndAlso effectedMenuNode.HasChildNodes Then
                                effectedMenuSelectedChildren = effectedMenuNode.SelectNodes("./MenuIdString/text()")
                                If Not IsNothing(effectedMenuSelectedChildren) AndAlso effectedMenuSelectedChildren.Count > 0 Then
                                    SetInfoXmlValue("DefaultMenuIdString", effectedMenuSelectedChildren.Item(0).Value)
                                    trace.AddInfo("  Slave-DefaultMenuId: " & effectedMenuSelectedChildren.Item(0).Value)
                                End If
                            End If
                        Else
                            ' The start item is not a submenu, so use it's parent menu as the default-branch id.
                            effectedMenuNode = GetParentMenuXmlNode(selectedMenuNodes.Item(0))
                            If Not IsNothing(effectedMenuNode) AndAlso effectedMenuNode.HasChildNodes Then
                                effectedMenuSelectedChildren = effectedMenuNode.SelectNodes("./MenuIdString/text()")
                                If Not IsNothing(effectedMenuSelectedChildren) AndAlso effectedMenuSelectedChildren.Count > 0 Then
                                    SetInfoXmlValue("DefaultMenuIdString", effectedMenuSelectedChildren.Item(0).Value)
                                    trace.AddInfo("  Slave-DefaultMenuId: " & effectedMenuSelectedChildren.Item(0).Value)
                                End If
                            End If
                        End If
                    End If
                End If
                ' Example: with StartLevel 2, the MenuIdString values of every Menu at MenuLevel 1
                ' are joined with commas, such as a,b, into SlaveStartLevelIds.
                effectedMenuNodes = m_xmlDoc.SelectNodes("//Menu[child::MenuLevel='" & (Me.StartLevel - 1).ToString() & "']/MenuIdString/text()")
                If Not (IsNothing(effectedMenuNodes)) AndAlso effectedMenuNodes.Count > 0 Then
                    Dim slaveStartLevelIds As String = ""
                    For i = 0 To (effectedMenuNodes.Count - 1)
                        If slaveStartLevelIds.Length > 0 Then
                            slaveStartLevelIds = slaveStartLevelIds & "," & effectedMenuNodes.Item(i).Value
                        Else
                            slaveStartLevelIds = effectedMenuNodes.Item(i).Value
                        End If
                    Next
                    SetInfoXmlValue("SlaveStartLevelIds", slaveStartLevelIds)
                End If
            End If


            trace.AddInfo("ProcessMenuSelection Complete.")
            trace.WriteToEventLog()

        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Asks the content layer which submenu of the menu is associated with the content and caches
    ''' the answer per menu and content pair. Any exception is logged and -1 is returned, which
    ''' callers read as no match.
    ''' </summary>
    Private Function GetActiveSubmenuId(ByVal menuId As Long, ByVal contentId As Long) As Long
        Try
            Dim cacheIdentifier As String = m_applicationCachePrefix & "_ActiveSubmenuId_" & menuId.ToString() & "_" & contentId.ToString()
            Dim submenuId As Long = 0
            Dim cacheItem As Object = GetCache(cacheIdentifier)

            If Not (cacheItem Is Nothing) Then
                ' The cache holds the id as a boxed Long, so a cached 0 is still a hit and skips
                ' the lookup.
                submenuId = CType(cacheItem, Long)
            Else
                submenuId = EkContentRef.GetActiveSubmenuId(menuId, contentId)
                PutCache(cacheIdentifier, submenuId)
            End If

            Return (submenuId)
        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Returns the menu's associated templates, lowercased and cached per menu id. On failure the
    ''' error is logged and an empty string is returned, which the template rule skips.
    ''' </summary>
    Private Function GetMenuAssociatedTemplates(ByVal menuId As Long) As String
        Try
            Dim cacheIdentifier As String = m_applicationCachePrefix & "_AssociatedTemplates_" & menuId.ToString()
            Dim templates As String = CStr(GetCache(cacheIdentifier))

            If (templates Is Nothing) Then
                templates = EkContentRef.GetMenuAssociatedTemplates(menuId).ToLowerInvariant
                PutCache(cacheIdentifier, templates)
            End If

            Return (templates)
        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Keeps the part after the last slash and drops any query. /a/b.aspx?x=1 gives b.aspx; a path
    ''' ending in a slash, such as /a/, is returned whole because nothing follows the slash.
    ''' </summary>
    Private Function GetFilename(ByVal rawName As String) As String
        Dim filename As String = String.Empty
        If Not (String.IsNullOrEmpty(rawName)) Then
            filename = rawName
            Dim pathIndex As Integer = filename.LastIndexOf("/")
            If (pathIndex >= 0) AndAlso ((pathIndex + 1) < filename.Length) Then
                filename = filename.Substring(pathIndex + 1)
            End If
            pathIndex = filename.IndexOf("?")
            If (pathIndex >= 0) AndAlso (pathIndex < filename.Length) Then
                filename = filename.Substring(0, pathIndex)
            End If
        End If
        Return (filename)
    End Function
    ''' <summary>
    ''' Walks up from the node to the nearest Menu ancestor. Items directly under the root have
    ''' none, so Nothing is returned for them.
    ''' </summary>
    Private Function GetParentMenuXmlNode(ByVal srcNode As XmlNode) As XmlNode
        Dim currentMenuNode As XmlNode = Nothing

        If Not (IsNothing(srcNode)) Then
            currentMenuNode = srcNode.ParentNode
            Do Until (IsNothing(currentMenuNode))
                If (currentMenuNode.Name = "Menu") Then
                    Exit Do
                End If
                currentMenuNode = currentMenuNode.ParentNode
            Loop
        End If

        Return (currentMenuNode)
    End Function
    Private Function GetXmlNodeText(ByVal srcNode As XmlNode) As String
        Dim retString As String = ""
        If Not (IsNothing(srcNode)) Then
            Dim textNodes As XmlNodeList = srcNode.SelectNodes("./text()")
            If Not (IsNothing(textNodes)) AndAlso textNodes.Count > 0 Then
                retString = textNodes.Item(0).Value
            End If
        End If
        Return (retString)
    End Function
    ''' <summary>
    ''' Reads the text of an Info element from the working document, or an empty string when the
    ''' element or its text is missing.
    ''' </summary>
    Public Function GetInfoXmlValue(ByVal nodeName As String) As String
        Dim infoNodes As XmlNodeList
        Dim infoNodeText As XmlNode
        Dim infoNodeValue As String = ""
        infoNodes = m_xmlDoc.SelectNodes("/MenuDataResult/Info/" & nodeName & "/text()")
        If Not (IsNothing(infoNodes)) AndAlso (infoNodes.Count > 0) Then
            infoNodeText = infoNodes.Item(0)
            If Not IsNothing(infoNodeText) Then
                infoNodeValue = infoNodeText.Value
            End If
        End If
        Return infoNodeValue
    End Function
    ''' <summary>
    ''' Writes an existing Info element's text, adding a text node when the element is empty.
    ''' Unknown names are ignored. A write dirties processed XML and the result string; inside
    ''' ProcessXml the processed flag is cleared again at the end, leaving only the result string
    ''' dirty so the transform reruns.
    ''' </summary>
    Public Sub SetInfoXmlValue(ByVal nodeName As String, ByVal nodeValue As String)
        Dim infoNodes As XmlNodeList
        Dim infoNode As XmlNode = Nothing
        Dim infoNodeText As XmlNode
        infoNodes = m_xmlDoc.SelectNodes("/MenuDataResult/Info/" & nodeName)
        If Not (IsNothing(infoNodes)) AndAlso (infoNodes.Count > 0) Then
            infoNode = infoNodes.Item(0)
            If Not (IsNothing(infoNode)) Then
                infoNodes = infoNode.SelectNodes("./text()")
                If Not (IsNothing(infoNodes)) AndAlso infoNodes.Count Then
                    infoNodes.Item(0).Value = nodeValue
                    SetDirty_processedXml()
                Else
                    infoNodeText = m_xmlDoc.CreateTextNode(nodeValue)

                    If Not (IsNothing(infoNodeText)) Then
                        infoNode.AppendChild(infoNodeText)
                        SetDirty_processedXml()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' True when the link has a query after a question mark at position 1 or later and one of its
    ''' ampersand-separated parts equals cmp exactly, case included. Example: /p.aspx?id=5&amp;x=1
    ''' matches id=5, but /p.aspx?id=50 does not.
    ''' </summary>
    Private Function ValidateNodeLink(ByVal link As String, ByVal cmp As String) As Boolean
        Dim valid As Boolean = False
        Dim enumValue As String = link
        Dim searchIndex As Integer = 0
        Dim requestArray() As String

        If enumValue.Length Then
            searchIndex = enumValue.IndexOf("?")
            If searchIndex > 0 Then
                enumValue = enumValue.Substring(searchIndex + 1)
                requestArray = enumValue.Split("&")
                For searchIndex = 0 To (requestArray.Length - 1)
                    If requestArray(searchIndex) = cmp Then 'Found a match, index will indicate occurance count.
                        valid = True
                        Exit For
                    End If
                Next
            End If
        End If

        Return valid
    End Function
    ''' <summary>
    ''' Like the two-argument form, but fails when noContain appears as a parameter name directly
    ''' after the question mark or an ampersand. It also returns false for a null or empty link.
    ''' </summary>
    Private Function ValidateNodeLink(ByVal link As String, ByVal cmp As String, ByVal noContain As String) As Boolean
        Dim valid As Boolean

        If Not (IsNothing(link)) AndAlso (link.Length > 0) Then
            valid = (Not (link.Contains("?" & noContain)) AndAlso Not (link.Contains("&" & noContain)) AndAlso ValidateNodeLink(link, cmp))
        Else
            valid = False
        End If

        Return (valid)
    End Function
    ''' <summary>
    ''' Derives a class name from the stylesheet path: lowercase, text after the last slash or
    ''' backslash, extension dropped, spaces and dots turned into underscores. /css/My Menu.v2.css
    ''' gives my_menu_v2, and an empty path gives an empty string.
    ''' </summary>
    Private Function ParseCssFileName(ByVal styleSheetPath As String) As String
        Dim cssFileName As String = styleSheetPath.ToLowerInvariant()
        Dim currentIndex As Integer = -1

        If cssFileName.Length > 0 Then
            'MySiteUrl/MyCssPath/custom.css 
            currentIndex = cssFileName.LastIndexOf("/")
            If (currentIndex >= 0) AndAlso (currentIndex < cssFileName.Length) Then
                cssFileName = cssFileName.Substring(currentIndex + 1)
            End If
            'custom.css 
            currentIndex = cssFileName.LastIndexOf("\")
            If (currentIndex >= 0) AndAlso (currentIndex < cssFileName.Length) Then
                cssFileName = cssFileName.Substring(currentIndex + 1)
            End If
            'custom.css 
            currentIndex = cssFileName.LastIndexOf(".")
            If (currentIndex >= 0) Then
                cssFileName = cssFileName.Substring(0, currentIndex)
            End If
            'custom
            cssFileName = cssFileName.Replace(" ", "_")
            cssFileName = cssFileName.Replace(".", "_")
            'custom
        End If
        Return (cssFileName)
    End Function
#End Region

#Region "XSL Transform"
    Private Function GetTransformedMenu() As String
        Dim transformedMenu As String = ""

        Try
            ' Transforms only when the result string is dirty; otherwise the last output in m_text
            ' is reused. With no loaded stylesheet, the processed XML text is returned as the
            ' output.
            If IsDirty_resultString() Then
                If Not (IsNothing(m_xsltDoc)) AndAlso Not (String.IsNullOrEmpty(m_xsltDoc.InnerXml)) Then
                    m_text = EkXml.XSLTransform(m_xmlDoc.InnerXml.ToString(), m_xsltDoc.InnerXml.ToString(), False, False, Nothing, False, Nothing)
                Else
                    m_text = Me.m_xmlDoc.InnerXml.ToString()
                End If
            End If

            transformedMenu = m_text
        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
        End Try

        Return transformedMenu
    End Function
#End Region

#Region "CacheControl"
    Private Function GetCache(ByVal identifier As String) As Object
        'Returns values from the HttpApplication cache. 
        'Returns nothing if cache is invalid, or when the site is being previewed or viewed by an authenticated member without caching enabled.
        Dim cachedObject As Object = Nothing
        ' Reads and writes both go through HttpContext.Current.Cache, which is shared by every
        ' instance and request in the application. Only the keys separate controls, menus, users
        ' and URLs.
        Dim retrieveCache As Boolean = (RunTime() AndAlso Me.CacheInterval > 0 AndAlso Not CmsPreview AndAlso (Not LoggedIn() Or Me.CacheWhenAuthenticated)) AndAlso EkFunctions.IsContextValid
        If Not (retrieveCache) Then
            Return cachedObject
        End If
        cachedObject = HttpContext.Current.Cache.Get(identifier)
        Return cachedObject
    End Function
    Private Function PutCache(ByVal identifier As String, ByRef obj As Object) As Boolean
        'Inserts values into the HttpApplication cache.
        'Returns false if cache is invalid, or when the site is being previewed.
        Dim cacheStored As Boolean = False
        ' Writes also require the ek_CacheControls app setting to equal 1 and accept an interval
        ' of 0 or more. Reads require the interval to be above 0.
        Dim storeCache As Boolean = (RunTime() AndAlso System.Configuration.ConfigurationManager.AppSettings.Count > 0 AndAlso (System.Configuration.ConfigurationManager.AppSettings.Item("ek_CacheControls") = "1") AndAlso Me.CacheInterval >= 0 AndAlso Not CmsPreview AndAlso (Not LoggedIn() Or Me.CacheWhenAuthenticated)) AndAlso EkFunctions.IsContextValid
        If Not (storeCache) Then
            Return cacheStored
        End If
        ' Absolute expiry with no sliding renewal. An interval of 600 drops the entry ten minutes
        ' after insertion, however often it is read.
        HttpContext.Current.Cache.Insert(identifier, obj, Nothing, DateTime.UtcNow.AddSeconds(Me.CacheInterval), System.Web.Caching.Cache.NoSlidingExpiration)
        cacheStored = True
        Return cacheStored
    End Function
    Private Function RunTime() As Boolean
        'Returns "True" if viewing control in a browser/cms window. 
        'Returns "False" when the application is executing at designtime in VS.Net studio.
        Dim isRunTime As Boolean = Not DesignTime()
        Return isRunTime
    End Function
    ''' <summary>
    ''' A positive user id counts as logged in.
    ''' </summary>
    Private Function LoggedIn() As Boolean
        'Returns "True" if an authenticated community member is visiting the site.
        'Returns "False" for anonymous clients.
        Return (Me.RequestInformationRef.UserId > 0)
    End Function
    ''' <summary>
    ''' Logged-in users get keys of their own, while every anonymous visitor shares the key 0.
    ''' </summary>
    Private Function UserCacheKey() As String
        If (LoggedIn()) Then
            Return (Me.RequestInformationRef.UserId.ToString()) 'Community member, return their user id
        Else
            Return ("0") 'Anonymous user.
        End If
    End Function
    ''' <summary>
    ''' The full-menu markup key prefixes the XML key with the request PathAndQuery, because
    ''' selection depends on the URL. Without a request the prefix nullrequest_ is used.
    ''' </summary>
    Private Function GetMarkupCacheId() As String
        If EkFunctions.IsContextValid AndAlso Not IsNothing(HttpContext.Current.Request) AndAlso Not IsNothing(HttpContext.Current.Request.Url) Then
            'transformed menu identified by URL and a specific Xml layout (presumably seen by Url)
            Return HttpContext.Current.Request.Url.PathAndQuery & "_" & GetXmlCacheId()
        Else
            Return "nullrequest_" & GetXmlCacheId()
        End If
    End Function
    ''' <summary>
    ''' Joins every fragment argument with language, user, start level and start menu id, then
    ''' prefixes the request PathAndQuery or nullrequest.
    ''' </summary>
    Private Function GetMarkupFragmentCacheId(ByVal menuId As Long, ByVal submenuId As Long, ByVal ctrlHashCode As String, ByVal dspXslt As String, ByVal depth As Integer, ByVal menuSelected As Boolean) As String
        Dim fragment As String = "_" & menuId.ToString() & "_" & submenuId.ToString() & "_" & ctrlHashCode & "_" & dspXslt & "_" & depth.ToString() & "_" & menuSelected.ToString() & "_" & LanguageID & "_" & UserCacheKey() & "_" & Me.StartLevel.ToString() & "_" & Me.StartMenuId.ToString()
        If EkFunctions.IsContextValid AndAlso Not IsNothing(HttpContext.Current.Request) AndAlso Not IsNothing(HttpContext.Current.Request.Url) Then
            'transformed menu identified by URL and a specific Xml layout (presumably seen by Url)
            Return (HttpContext.Current.Request.Url.PathAndQuery & fragment)
        Else
            Return "nullrequest_" & fragment
        End If
    End Function
    ''' <summary>
    ''' Besides the settings that shape the tree, the key includes StartMenuId and the no-script
    ''' link, which embeds the full request URL.
    ''' </summary>
    Private Function GetXmlCacheId() As String
        'unique, raw Xml identified by everything that might affect the pre-processed state of a FlexNav Instance.
        Return "FlexMenu_Xml_" & m_ServerControlIdHashCode & "_" & GetMenuId().ToString() & "_" & LanguageID & "_" & UserCacheKey() & "_" & FixRelativePath(Me.Stylesheet) & "_" & FixRelativePath(Me.DisplayXslt) & "_" & GetBoolString(Me.EnableAjax) & "_" & GetBoolString(Me.AutoCollapseBranches) & "_" & GetBoolString(Me.StartCollapsed) & "_" & GetBoolString(Me.EnableSmartOpen) & "_" & GetBoolString(m_enableMouseOverPopUp) & "_" & GetBoolString(m_isSlaveControl) & "_" & Me.StartLevel.ToString() & "_" & Me.MenuDepth.ToString() & "_" & Me.StartMenuId.ToString() & "_" & GetButtonNoScriptLink()
    End Function
    ''' <summary>
    ''' Same parts as the XML key but without StartMenuId and the no-script link, so menu data is
    ''' shared across URLs.
    ''' </summary>
    Private Function GetMenuDataCacheId() As String
        'unique menu data identified by everything that might affect the pre-processed state of a FlexNav Instance.
        Return "FlexMenu_MenuData_" & m_ServerControlIdHashCode & "_" & GetMenuId().ToString() & "_" & LanguageID & "_" & UserCacheKey() & "_" & FixRelativePath(Me.Stylesheet) & "_" & FixRelativePath(Me.DisplayXslt) & "_" & GetBoolString(Me.EnableAjax) & "_" & GetBoolString(Me.AutoCollapseBranches) & "_" & GetBoolString(Me.StartCollapsed) & "_" & GetBoolString(Me.EnableSmartOpen) & "_" & GetBoolString(m_enableMouseOverPopUp) & "_" & GetBoolString(m_isSlaveControl) & "_" & Me.StartLevel.ToString() & "_" & Me.MenuDepth.ToString()
    End Function
    ''' <summary>
    ''' True only when the query string has ekfxmen_noscript with a value of exactly 1.
    ''' </summary>
    Private Function IsClientScriptDisabled() As Boolean
        Dim disabled As Boolean = False
        If EkFunctions.IsContextValid AndAlso Not IsNothing(HttpContext.Current.Request.QueryString("ekfxmen_noscript")) Then
            disabled = ("1" = HttpContext.Current.Request.QueryString("ekfxmen_noscript"))
        Else
            disabled = False
        End If
        Return (disabled)
    End Function
#End Region

End Class
