Imports Jallavik.Cms.Common.EkEnumeration


Namespace Common
    ''' <summary>
    ''' Holds a content link and the path and host settings used to build its partial URL. All
    ''' string fields start empty.
    ''' </summary>
    <Serializable()> _
    Public Class QuickLinkData


#Region "Member Variables"

        Private _Link As String = String.Empty
        Private _OriginalLink As String = String.Empty
        Private _AliasLink As String = String.Empty
        Private _UrlAlias As String = String.Empty
        Private _IsAliased As Boolean
        Private _ProductionHostName As String = String.Empty
        Private _StagingHostName As String = String.Empty
        Private _ContentId As Long
        Private _ContentLanguage As Long
        Private _ContentType As CMSContentType
        Private _PartialUrl As String = String.Empty
        Private _ApplicationPath As String = String.Empty
        Private _SitePath As String = String.Empty
        Private _IsPrivate As Boolean
        Private _Host As String = String.Empty

#End Region

#Region "Public Properties"

        Public Property Link() As String
            Get
                Return _Link
            End Get
            Set(ByVal Value As String)
                _Link = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets and Sets the Link as it exists in the QLink or Library tag (wrapper text).  It may be the same as "Link" depending on asset type.
        ''' </summary>
        Public Property OriginalLink() As String
            Get
                Return _OriginalLink
            End Get
            Set(ByVal Value As String)
                _OriginalLink = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets and Sets the Link as it exists if Link Alias option has been selected.
        ''' </summary>
        Public Property AliasLink() As String
            Get
                Return _AliasLink
            End Get
            Set(ByVal Value As String)
                _AliasLink = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets and Sets the Link Alias, or url path, that the user has assigned to the link.
        ''' </summary>
        Public Property UrlAlias() As String
            Get
                Return _UrlAlias
            End Get
            Set(ByVal Value As String)
                _UrlAlias = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets if the link has a UrlAlias.
        ''' </summary>
        Public ReadOnly Property IsAliased() As Boolean
            Get
                ' IsAliased is derived from UrlAlias on every read. Set UrlAlias to change it.
                ' Both Nothing and an empty string count as not aliased.
                If String.IsNullOrEmpty(_UrlAlias) Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        Public Property ProductionHostName() As String
            Get
                Return _ProductionHostName
            End Get
            Set(ByVal Value As String)
                _ProductionHostName = Value
            End Set
        End Property

        Public Property StagingHostName() As String
            Get
                Return _StagingHostName
            End Get
            Set(ByVal Value As String)
                _StagingHostName = Value
            End Set
        End Property

        ''' <summary>
        ''' Rebuilt from the current Link, paths and host names on every read, with no caching.
        ''' Change those values and the result changes.
        ''' </summary>
        Public ReadOnly Property PartialUrl() As String
            Get
                Return GetPartialUrl()
            End Get
        End Property

        Public Property ContentId() As Long
            Get
                Return _ContentId
            End Get
            Set(ByVal Value As Long)
                _ContentId = Value
            End Set
        End Property

        Public Property ContentLanguage() As Int32
            Get
                Return _ContentLanguage
            End Get
            Set(ByVal Value As Int32)
                _ContentLanguage = Value
            End Set
        End Property

        Public Property ApplicationPath() As String
            Get
                Return _ApplicationPath
            End Get
            Set(ByVal Value As String)
                _ApplicationPath = Value
            End Set
        End Property

        Public Property SitePath() As String
            Get
                Return _SitePath
            End Get
            Set(ByVal Value As String)
                _SitePath = Value
            End Set
        End Property

        Public Property IsPrivate() As Boolean
            Get
                Return _IsPrivate
            End Get
            Set(ByVal Value As Boolean)
                _IsPrivate = Value
            End Set
        End Property

        Public Property ContentType() As CMSContentType
            Get
                Return _ContentType
            End Get
            Set(ByVal Value As CMSContentType)
                _ContentType = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets and Sets the host name.
        ''' </summary>
        Public Property Host() As String
            Get
                Return _Host
            End Get
            Set(ByVal Value As String)
                _Host = Value
            End Set
        End Property

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' This builds the url from the application path, site path or configured host name and the link.
        ''' </summary>
        Private Function GetPartialUrl() As String

            ' Link must not be Nothing, or IndexOf throws NullReferenceException. Link starts as
            ' an empty string.
            Dim partialUrl As String = String.Empty
            ' Download links always use the application path and ignore the host names. The match
            ' is case-sensitive. For example, ApplicationPath "/app" and Link
            ' "downloadasset.aspx?id=5" give "/app/downloadasset.aspx?id=5".
            If (Me.Link.IndexOf("downloadasset.aspx") > -1) Then
                partialUrl = BuildURL(Me._ApplicationPath, Me.Link)
                Return partialUrl
            End If

            'Check if RevProxy/IIS is configured
            If (String.IsNullOrEmpty(_ProductionHostName) And String.IsNullOrEmpty(_StagingHostName)) Then
                ' For example, SitePath "/site" and Link "page.aspx" give "/site/page.aspx".
                partialUrl = BuildURL(Me._SitePath, Me.Link)
            ElseIf (String.IsNullOrEmpty(_ProductionHostName) = False) Then
                ' Using IIS's Hostname for Production
                partialUrl = BuildURL(Me._ProductionHostName, Me.Link)
            ElseIf (String.IsNullOrEmpty(_StagingHostName) = False) Then
                ' Using IIS's Hostname for Staging
                partialUrl = BuildURL(Me._StagingHostName, Me.Link)
            Else
                Return partialUrl
            End If

            Return partialUrl

        End Function

        ''' <summary>
        ''' This builds the url from forward parts
        ''' </summary>
        ''' <param name="host"></param>
        ''' <param name="link"></param>
        Private Shared Function BuildURL(ByVal host As String, ByVal link As String) As String
            ' Make sure link starts with a "/"
            If (Not link.StartsWith("/")) Then
                ' Only a leading slash is added to the link. The end of the host is left as is, so
                ' host "/site/" with link "page.aspx" gives "/site//page.aspx".
                link = "/" & link
            End If

            Return (host & link)

        End Function

#End Region

    End Class

End Namespace
