' Builds folder trees for a content request. p_GetFolderTreeForUserID checks that the caller is
' logged in and loads every content folder. It then walks them from a start folder through
' GetFolderTreeRecursion into a flat collection of folders the caller may traverse or view, each
' tagged with its permission values. OutputFolders turns a folder collection into a string of
' JavaScript statements through depth-first recursion in OutputFoldersRecursion. Both walks find
' children through the GetChildFoldersForTree variants, which can read an array of parent IDs kept
' index-aligned with the 1-based folder collection instead of each folder's ParentID.
Imports System.Text
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Settings
Imports Jallavik.Cms.Common.Behaviors.Content

<Serializable()> Partial Public Class EkContent
    Implements DataIO.IPermission
#Region "Members"

    Private m_RequestInfo As Jallavik.Cms.Common.EkRequestInformation = Nothing
    Private m_iCallerId As Int64 = 0
    Private m_strSite As String = ""
    Private m_strXmlPath As String = ""
    Private m_intUserOperationMode As Integer = 0
    Private m_refMsg As Jallavik.Cms.Common.EkMessageHelper = Nothing
    Private m_MultiProcessed As Boolean = False
    Private lkMenu As Object = New Object()
    Private m_aliasSettingsManager As Settings.UrlAliasing.IAliasSettingsManager
    Private m_aliasSettings As Settings.UrlAliasing.DataObjects.AliasSettings
    Private m_aliasManager As Settings.UrlAliasing.IAliasManager

    ''' <summary>
    ''' These initializers give a parameterless instance behaviors built without request
    ''' information; the request-information constructor replaces all seven.
    ''' </summary>
    Private checkinBehavior As ICheckInBehavior = New Behaviors.CheckInContentBehavior()
    Private deleteBehavior As IDeleteBehavior = New Behaviors.DeleteContentBehavior()
    Private moveBehavior As IMoveBehavior = New Behaviors.MoveContentBehavior()
    Private submitBehavior As ISubmitBehavior = New Behaviors.SubmitContentBehavior()
    Private takeOwnershipBehavior As ITakeOwnershipBehavior = New Behaviors.TakeOwnershipContentBehavior()

    Private threadeddiscussionCheckinBehavior As ICheckInBehavior = New Behaviors.CheckInThreadedDiscussionBehavior()
    Private threadeddiscussionSubmitBehavior As ISubmitBehavior = New Behaviors.SubmitThreadedDiscussionBehavior()

    Private _contentRw As DataIO.EkContentRW
    Private _userStrategyList As List(Of Extensibility.UserStrategy)
    Private _blogStrategyList As List(Of Extensibility.Content.BlogStrategy)
    Private _forumStrategyList As List(Of Extensibility.ForumStrategy)
    Private _taxonomyStrategyList As List(Of Extensibility.TaxonomyStrategy)
    Private _localeStrategyList As List(Of Extensibility.LocaleStrategy)
    Private _menuStrategyList As List(Of Extensibility.MenuStrategy)
    Private _rolesStrategyList As List(Of Extensibility.RoleStrategy)

    ''' <summary>
    ''' Created on first access with whatever m_RequestInfo holds at that moment; assigning
    ''' RequestInformation later does not rebuild the cached instance.
    ''' </summary>
    Private ReadOnly Property ContentRW() As DataIO.EkContentRW
        Get
            If (IsNothing(_contentRw)) Then
                _contentRw = New DataIO.EkContentRW(m_RequestInfo)
            End If
            Return _contentRw
        End Get
    End Property

#End Region

#Region "Constructors"
    Public Sub New()
    End Sub
    Public Sub New(ByVal RI As Jallavik.Cms.Common.EkRequestInformation)
        m_RequestInfo = RI
        ' Validation runs before CallerId, SitePath and XmlPath are read, so a bad request object
        ' fails here rather than leaving half-set fields.
        EkRequestInformation.ValidateRI(m_RequestInfo)
        m_iCallerId = m_RequestInfo.CallerId
        m_strSite = m_RequestInfo.SitePath
        ' Guarantees a trailing slash, so "xml" becomes "xml/" while "xml/" is kept as is; the
        ' test trims the path but the stored value keeps its original spacing.
        m_strXmlPath = m_RequestInfo.XmlPath + IIf(Right(Trim(m_RequestInfo.XmlPath), 1) = "/", "", "/")

        checkinBehavior = New Behaviors.CheckInContentBehavior(m_RequestInfo)
        deleteBehavior = New Behaviors.DeleteContentBehavior(m_RequestInfo)
        moveBehavior = New Behaviors.MoveContentBehavior(m_RequestInfo)
        submitBehavior = New Behaviors.SubmitContentBehavior(m_RequestInfo)
        takeOwnershipBehavior = New Behaviors.TakeOwnershipContentBehavior(m_RequestInfo)

        threadeddiscussionCheckinBehavior = New Behaviors.CheckInThreadedDiscussionBehavior(m_RequestInfo)
        threadeddiscussionSubmitBehavior = New Behaviors.SubmitThreadedDiscussionBehavior(m_RequestInfo)
    End Sub
#End Region

#Region "Properties"
    Public Property RequestInformation() As Jallavik.Cms.Common.EkRequestInformation
        Get
            Return m_RequestInfo
        End Get
        Set(ByVal value As Jallavik.Cms.Common.EkRequestInformation)
            m_RequestInfo = value
        End Set
    End Property

#End Region

#Region "Folder Methods"

#Region "TREE"
    ''' <summary>
    ''' Emits one JavaScript statement group per child of Parent and then recurses into that child,
    ''' so each folder's text comes right before its whole subtree. The variable named by
    ''' StrNextCallback is assigned here, and deeper levels read it back as their StrCallBack, so
    ''' the output only works in this depth-first order. Position is passed ByRef and counts every
    ''' folder visited across the whole recursion.
    ''' </summary>
    Private Sub OutputFoldersRecursion(ByVal StartLevel As Long, ByVal level As Long, ByVal Parent As Long, ByRef RetString As StringBuilder, ByRef DestType() As String, ByRef Link() As String, ByRef DestName() As String, ByRef ExtLinkParams() As String, ByRef cAllFolders As Collection, ByRef Parents() As Long, ByRef Position As Integer, ByRef TreeType As EkEnumeration.FolderTreeType)
        Dim cTemp As Collection = GetChildFoldersForTree_v45(Parent, cAllFolders, Parents)
        Dim f As Collection
        Dim StrCallBack As String
        Dim StrNextCallback As String
        Dim lCTR As Long
        Dim tStr As String
        Dim sName As String

        For Each f In cTemp
            tStr = ""
            sName = ""
            ' Level 0 links "TopTreeLevel" to "level1"; level 2 links "level2" to "level3".
            If (level = 0) Then
                StrCallBack = "TopTreeLevel"
                StrNextCallback = "level1"
            Else
                StrCallBack = "level" & level
                StrNextCallback = "level" & (level + 1)
            End If

            ' Only at the starting level is the full triple list built: type, link, name for each
            ' destination, with a trailing comma that is stripped before use.
            If (StartLevel = level) Then
                tStr = ""
                For lCTR = LBound(DestType) To UBound(DestType)
                    If (Len(Link(lCTR)) > 0) Then
                        ' A link ending in "=" takes the folder ID, so "page.aspx?id=" for folder
                        ' 42 becomes "page.aspx?id=42"; other links get nothing appended.
                        If (Right(Link(lCTR), 1) = "=") Then
                            sName = CStr(f("ID"))
                        Else
                            sName = ""
                        End If
                    End If
                    tStr = tStr & """" & (DestType(lCTR)) & """,""" & (Link(lCTR) & sName) & (ExtLinkParams(lCTR)) & """,""" & (DestName(lCTR)) & ""","
                Next
            End If
            ' TreeType 0 or 2 tests the content right and TreeType 1 tests the library right; a
            ' folder passing the test gets CFI2 with the link array, and any other folder gets CFI
            ' with an empty link.
            If (f("ContentViewable") <> 0 And (TreeType = 0 Or TreeType = 2)) Or (f("LibraryViewable") <> 0 And TreeType = 1) Then
                If (StartLevel = level) Then
                    ' Quotes inside the folder name are escaped as \" so the name stays inside its
                    ' JavaScript string literal.
                    RetString.Append("var uIA = new Array(" & Left(tStr, Len(tStr) - 1) & ");" & StrNextCallback & " = eIF(" & StrCallBack & ", CFI2(""" & Replace(CStr(f("Name")), """", "\""") & """, uIA," & f("FolderType").ToString & "));")
                Else
                    ' Deeper levels reuse the uIA array declared at the starting level and only
                    ' overwrite its link slots. Since each destination takes three slots (type,
                    ' link, name), x steps 1, 4, 7 to reach each link.
                    Dim x As Long = 1
                    tStr = ""
                    For lCTR = LBound(DestType) To UBound(DestType)
                        If (Len(Link(lCTR)) > 0) Then
                            If (Right(Link(lCTR), 1) = "=") Then
                                sName = CStr(f("ID"))
                            Else
                                sName = ""
                            End If
                        End If
                        tStr = tStr & "uIA[" & x & "] = """ & (Link(lCTR) & sName) & (ExtLinkParams(lCTR)) & """;"
                        x = x + 3
                    Next
                    RetString.Append(tStr & StrNextCallback & " = eIF(" & StrCallBack & ", CFI2(""" & Replace(CStr(f("Name")), """", "\""") & """, uIA," & f("FolderType").ToString & "));")

                End If
            Else
                ' On the non-viewable path tStr holds text only at the starting level, so only
                ' there is the trailing comma removed.
                If (Len(tStr) > 0) Then
                    tStr = Left(tStr, Len(tStr) - 1)
                End If
                If (StartLevel = level) Then
                    tStr = "var uIA = new Array(" & tStr & ");"
                    RetString.Append(tStr & StrNextCallback & " = eIF(" & StrCallBack & ", CFI(""" & Replace(CStr(f("Name")), """", "\""") & """, """",""" & f("FolderType").ToString & """));")
                Else
                    RetString.Append(tStr & StrNextCallback & " = eIF(" & StrCallBack & ", CFI(""" & Replace(CStr(f("Name")), """", "\""") & """, """",""" & f("FolderType").ToString & """));")
                End If
            End If
            Position = Position + 1
            OutputFoldersRecursion(StartLevel, level + 1, f("ID"), RetString, DestType, Link, DestName, ExtLinkParams, cAllFolders, Parents, Position, TreeType)
        Next
        cTemp = Nothing
        f = Nothing
    End Sub


    ''' <summary>
    ''' Falls back to the system time zone when the user has none, then formats the converted time
    ''' and appends the zone's text in parentheses.
    ''' </summary>
    Private Function GetTimezonedDateTimeByUser(ByVal UserId As Long, ByVal UtcDate As DateTime) As String
        Dim userTimeZone = New DataIO.EkUserRW(m_RequestInfo).GetUserTimeZone(UserId)
        If userTimeZone Is Nothing Then
            userTimeZone = Jallavik.Cms.Common.TimeZoneInfo.GetSystemTimeZone()
        End If
        Return Format(userTimeZone.ConvertUtcToTimeZone(UtcDate), "dd-MMM-yyyy HH:mm:ss tt") & " (" & userTimeZone.ToString() & ")"
    End Function
    ''' <summary>
    ''' The message helper is created once and shared with GetMessageForLanguage.
    ''' </summary>
    Private Function GetMessage(ByRef strText As String) As String
        If (IsNothing(m_refMsg)) Then
            m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo)
        End If
        Return (m_refMsg.GetMessage(strText))
    End Function

    Private Function GetMessageForLanguage(ByRef strText As String, ByVal langId As Integer) As String
        If (IsNothing(m_refMsg)) Then
            m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo)
        End If
        Return m_refMsg.GetMessageForLanguage(strText, langId)
    End Function

    Public Property MultiProcessed() As Boolean
        Get
            Return m_MultiProcessed
        End Get
        Set(ByVal value As Boolean)
            m_MultiProcessed = value
        End Set
    End Property

    Public Function GetFolderTreeForUserID(ByVal lFolder As Long) As Collection
        Return (p_GetFolderTreeForUserID(lFolder, False))
    End Function

    ''' <summary>
    ''' Returns Nothing if the login check or any later step throws, since failures go through
    ''' EkException.ThrowException.
    ''' </summary>
    Public Function p_GetFolderTreeForUserID(ByVal lFolder As Long, ByVal ReturnXmlData As Boolean) As Collection
        Dim aTree As New Collection
        Dim cPersistance As New Collection
        Dim SiteObj As Jallavik.Cms.Site.EkSite
        Dim DataObj As DataIO.EkContentRW
        Dim aLng() As Long
        Dim lCtr As Int32
        Dim temp As Collection
        Dim ParentCollection As New Collection
        Dim PermissionHash As Hashtable

        p_GetFolderTreeForUserID = Nothing
        Try
            If (False = IsAllowed(lFolder, 0, "users", "IsLoggedIn", 0)) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            Else
                SiteObj = New Jallavik.Cms.Site.EkSite(m_RequestInfo)
                DataObj = New DataIO.EkContentRW(m_RequestInfo)
                ' cPersistance goes to every GetPermissions call in the recursion as well, so all
                ' lookups in one tree build share the same collection.
                PermissionHash = SiteObj.GetPermissions(lFolder, 0, "folder", cPersistance)
                If (ReturnXmlData) Then
                    ParentCollection = DataObj.GetAllContentFoldersWithXMLInfo("name")
                Else
                    ParentCollection = DataObj.GetAllContentFolders("name")
                End If
                ' The array gets Count+1 slots and is filled from index 1, matching the 1-based
                ' collection, so aLng(i) is the parent of folder i and slot 0 stays unused.
                ReDim aLng(ParentCollection.Count)
                lCtr = 1
                For Each temp In ParentCollection
                    aLng(lCtr) = CLng(temp("ParentID"))
                    lCtr = lCtr + 1
                Next
                ' The start folder's rights seed the recursion and act as the inherited rights for
                ' its children.
                GetFolderTreeRecursion(m_iCallerId, PermissionHash.Item("ReadOnly"), PermissionHash.Item("ReadOnlyLib"), PermissionHash("AddToImageLib"), PermissionHash("AddToFileLib"), PermissionHash.Item("TransverseFolder"), aTree, ParentCollection, lFolder, m_strSite, cPersistance, ReturnXmlData, SiteObj, aLng)
                Return aTree
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            DataObj = Nothing
            SiteObj = Nothing
            PermissionHash = Nothing
            ' Clearing aTree here does not change the result, because the Return value is captured
            ' before Finally runs.
            aTree = Nothing
            ParentCollection = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appends qualifying descendants of folderID to FolderCollection in depth-first order and
    ''' always returns False, so the result lives only in FolderCollection. Boolean rights go back
    ''' into the Int64 parameters as -1 for True, which the "&lt;&gt; 0" tests in
    ''' OutputFoldersRecursion still read as viewable.
    ''' </summary>
    Private Function GetFolderTreeRecursion(ByRef CallerID As Long, ByVal ContentRight As Int64, ByVal LibraryRight As Int64, ByVal AddImageRight As Int64, ByVal _
         AddFileRight As Int64, ByVal TransverseRight As Boolean, ByRef FolderCollection As Collection, ByRef cAllFolders As Collection, ByVal folderID As Long, ByRef Site As String, ByRef cPersistance As Collection, ByRef ReturnXmlData As Boolean, ByRef SiteObj As Jallavik.Cms.Site.EkSite, ByRef aLng() As Long) As Boolean
        Dim TopofTreeCollection As New Collection
        Dim temp As New Collection
        Dim singleFolder As New Collection
        Dim myHash As Hashtable
        Dim c_ContentViewable As Boolean
        Dim c_LibraryViewable As Boolean
        Dim c_ImageViewable As Boolean
        Dim c_FileViewable As Boolean
        Dim c_TransverseRight As Boolean

        Try
            TopofTreeCollection = GetChildFoldersForTree(folderID, cAllFolders, aLng)
            ' Children are expanded only when the caller may traverse folderID, except that folder
            ' 0 is always expanded.
            If (TopofTreeCollection.Count > 0 And TransverseRight = True) Or (TopofTreeCollection.Count > 0 And folderID = 0) Then
                For Each temp In TopofTreeCollection

                    singleFolder.Add(temp("Name"), "Name")
                    singleFolder.Add(temp("ID"), "ID")
                    singleFolder.Add(folderID, "ParentID")
                    If EkFunctions.DoesKeyExist(temp, "FolderType") Then
                        singleFolder.Add(temp("FolderType"), "FolderType")
                    Else
                        ' A folder record without a FolderType entry is treated as type 0.
                        singleFolder.Add(0, "FolderType")
                    End If
                    ' An inheriting folder copies its parent's rights, including traverse, with no
                    ' lookup; other folders ask SiteObj for their own permissions.
                    If CBool(temp("Inherited")) Then
                        singleFolder.Add(ContentRight, "ContentViewable")
                        singleFolder.Add(LibraryRight, "LibraryViewable")
                        singleFolder.Add(AddFileRight, "AddToFileLib")
                        singleFolder.Add(AddImageRight, "AddToImageLib")

                        c_ContentViewable = ContentRight
                        c_LibraryViewable = LibraryRight
                        c_FileViewable = AddFileRight
                        c_ImageViewable = AddImageRight
                        c_TransverseRight = TransverseRight

                    Else

                        myHash = SiteObj.GetPermissions(temp("ID"), 0, "folder", cPersistance)

                        singleFolder.Add(myHash.Item("ReadOnly"), "ContentViewable")
                        singleFolder.Add(myHash("ReadOnlyLib"), "LibraryViewable")
                        singleFolder.Add(myHash("AddToFileLib"), "AddToFileLib")
                        singleFolder.Add(myHash("AddToImageLib"), "AddToImageLib")

                        c_ContentViewable = myHash.Item("ReadOnly")
                        c_LibraryViewable = myHash("ReadOnlyLib")
                        c_FileViewable = myHash("AddToFileLib")
                        c_ImageViewable = myHash("AddToImageLib")
                        c_TransverseRight = myHash("TransverseFolder")
                    End If
                    If (ReturnXmlData) Then
                        singleFolder.Add(temp("XMLInherited"), "XMLInherited")
                        singleFolder.Add(temp("XMLConfiguration"), "XMLConfiguration")
                    End If

                    ' A folder is listed when it can be traversed or its content viewed. The
                    ' recursion below runs either way, but the child's own children are expanded
                    ' only when the child has traverse rights.
                    If (c_TransverseRight Or c_ContentViewable) Then
                        FolderCollection.Add(singleFolder)
                    End If
                    singleFolder = Nothing
                    ' A fresh Collection is required because Add stores the reference; reusing the
                    ' old one would alter the entry just added.
                    singleFolder = New Collection
                    GetFolderTreeRecursion(CallerID, c_ContentViewable, c_LibraryViewable, c_ImageViewable, c_FileViewable, c_TransverseRight, FolderCollection, cAllFolders, temp("ID"), Site, cPersistance, ReturnXmlData, SiteObj, aLng)
                Next
            End If
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)

        Finally
            TopofTreeCollection = Nothing
            singleFolder = Nothing
            myHash = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Level is passed as both the starting and the current level, so the top call writes the full
    ''' array declarations and deeper calls only update links.
    ''' </summary>
    Public Function OutputFolders(ByVal Level As Integer, ByVal Parent As Long, ByRef DestinationType() As EkEnumeration.FolderDestinationType, ByRef Link() As String, ByRef DestName() As String, ByRef ExtLinkParams() As String, ByRef cAllFolders As Collection, ByVal TreeType As EkEnumeration.FolderTreeType) As String
        Dim af As Collection
        Dim RetString As StringBuilder
        Dim DestType() As String
        Dim lCtr As Integer
        Dim Parents() As Long
        Dim Position As Integer

        Parents = Nothing

        ReDim DestType(DestinationType.Length - 1)
        ' A destination value other than Frame, Event or Window leaves its string slot as Nothing.
        For lCtr = LBound(DestinationType) To UBound(DestinationType)
            Select Case DestinationType(lCtr)
                Case EkEnumeration.FolderDestinationType.Frame
                    DestType(lCtr) = "frame"
                Case EkEnumeration.FolderDestinationType.Event
                    DestType(lCtr) = "event"
                Case EkEnumeration.FolderDestinationType.Window
                    DestType(lCtr) = "window"
            End Select
        Next

        ' Builds the same 1-based parent-ID array as p_GetFolderTreeForUserID. When cAllFolders is
        ' Nothing, Parents stays Nothing and the child lookup returns an empty collection, giving
        ' an empty string.
        If Not cAllFolders Is Nothing Then
            ReDim Parents(cAllFolders.Count)
            lCtr = 1
            For Each af In cAllFolders
                Parents(lCtr) = af("ParentID")
                lCtr = lCtr + 1
            Next
        End If

        Position = 1

        RetString = New StringBuilder
        OutputFoldersRecursion(Level, Level, Parent, RetString, DestType, Link, DestName, ExtLinkParams, cAllFolders, Parents, Position, TreeType)
        OutputFolders = RetString.ToString

        af = Nothing
        RetString = Nothing
    End Function
    Public Function GetChildFoldersForTree(ByVal ParentID As Long, ByRef cAllFolders As Collection) As Collection
        Return GetChildFoldersForTree_v45(ParentID, cAllFolders, Nothing)
    End Function
    ''' <summary>
    ''' Returns the direct children of ParentID in collection order. For folders A (parent 0), B
    ''' (parent 5) and C (parent 0) with Parents {_,0,5,0}, ParentID 0 yields A then C.
    ''' </summary>
    Public Function GetChildFoldersForTree_v45(ByVal ParentID As Long, ByRef cAllFolders As Collection, ByRef Parents() As Long) As Collection
        Dim retFolders As Collection
        Dim tempFolder As Collection
        Dim i As Int64
        Dim MaxID As Int64

        retFolders = New Collection

        If Not cAllFolders Is Nothing Then
            ' The fast path walks indices 1..Count and relies on Parents(i) describing
            ' cAllFolders(i); otherwise each folder's ParentID field is read.
            If Not EkFunctions.IsLongArrayEmpty(Parents) Then
                MaxID = cAllFolders.Count
                For i = 1 To MaxID
                    If Parents(i) = ParentID Then
                        retFolders.Add(cAllFolders(i))
                    End If
                Next
            Else
                For Each tempFolder In cAllFolders
                    If tempFolder("ParentID") = ParentID Then
                        retFolders.Add(tempFolder)
                    End If
                Next
            End If
        End If
        GetChildFoldersForTree_v45 = retFolders

        retFolders = Nothing
        tempFolder = Nothing
    End Function
    ''' <summary>
    ''' Same filtering as GetChildFoldersForTree_v45, except that any exception during the scan,
    ''' such as ParentIds being shorter than the collection, yields an empty collection instead of
    ''' propagating.
    ''' </summary>
    Public Function GetChildFoldersForTree(ByVal ParentID As Long, ByRef cAllFolders As Collection, ByRef ParentIds As Long()) As Collection
        Dim retFolders As New Collection
        Dim tempFolder As Collection

        Try
            If Not cAllFolders Is Nothing Then

                If Not IsNothing(ParentIds) Then
                    ' a bit faster
                    Dim MaxID As Int64 = cAllFolders.Count
                    For i As Int64 = 1 To MaxID
                        If ParentIds(i) = ParentID Then
                            retFolders.Add(cAllFolders(i))
                        End If
                    Next
                Else
                    For Each tempFolder In cAllFolders
                        If tempFolder("ParentID") = ParentID Then
                            retFolders.Add(tempFolder)
                        End If
                    Next
                End If

            End If
            Return retFolders
        Catch ex As Exception
            Return New Collection
        Finally
            tempFolder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Both shorter overloads default the omitted taxonomy and flag options to False.
    ''' </summary>
    Public Function GetFolderById(ByVal folderID As Long) As FolderData
        Return GetFolderById(folderID, False, False)
    End Function

    Public Function GetFolderById(ByVal folderID As Long, ByVal GetTaxonomy As Boolean) As FolderData
        Return GetFolderById(folderID, GetTaxonomy, False)
    End Function
    Public Function GetFolderById(ByVal Id As Long, ByVal GetTaxonomy As Boolean, ByVal GetFlag As Boolean) As FolderData
        Return Me.GetFolderById(Of FolderData)(Id, GetTaxonomy, GetFlag)
    End Function

#End Region

#End Region

End Class
