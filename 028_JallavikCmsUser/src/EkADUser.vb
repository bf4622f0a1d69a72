Imports System.DirectoryServices

''' <summary>
''' The directory side of EkUser: sign-in binds and the user, group and domain lookups, against
''' Active Directory (a domain is reached by its DNS name, e.g. "corp.example.com" or
''' "DC=corp,DC=example,DC=com" gives LDAP://corp.example.com/DC=corp,DC=example,DC=com) and
''' against an LDAP server (LDAP://server:port/base). Searches bind with the site's directory
''' account (the request's ADUsername and ADPassword) when one is set. The AD mapping tables
''' (AdMappingData: CMS name to directory attribute) name the attributes read; without a mapping
''' the usual ones are read (sAMAccountName, givenName, sn, mail, displayName).
''' </summary>
Public Class EkADUser

    Private m_RequestInfo As EkRequestInformation

    Public Sub New(ByVal RI As EkRequestInformation)
        m_RequestInfo = RI
        EkRequestInformation.ValidateRI(m_RequestInfo)
    End Sub

#Region "Sign-in"

    ''' <summary>
    ''' Binds to the domain as the user. True when the directory accepts the password, Nothing
    ''' when it doesn't (or can't be reached): the result reads as True/False in a Boolean test and
    ''' as text/"" where the caller takes it as text. Domain is an ADsPath or a domain (DNS or DC
    ''' form); Protocol ("LDAP", "GC", ...) is used when Domain has none.
    ''' </summary>
    Public Function Authenticate(ByVal UserName As String, ByVal Password As String, ByVal Domain As String, ByVal Protocol As String) As Object
        If String.IsNullOrEmpty(UserName) OrElse String.IsNullOrEmpty(Password) Then
            Return Nothing
        End If
        Dim path As String = Domain
        If path.IndexOf("://", StringComparison.Ordinal) < 0 Then
            path = DomainPath(Domain, If(String.IsNullOrEmpty(Protocol), "LDAP", Protocol.Replace("://", "")))
        End If
        Try
            Using entry As New DirectoryEntry(path, BindName(UserName, DnsName(EkConstants.RemoveProtocol(Domain))), Password, AuthenticationTypes.Secure)
                entry.RefreshCache()
            End Using
            Return True
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Binds to an LDAP server as attribute=UserName under Node and the base (Base, else
    ''' o=Organization, else RootDse). With a Base that isn't the organization's, Organization
    ''' names the login attribute (OpenLDAP); otherwise the attribute is "uid". 0 when the
    ''' server accepts the password, 1 when it doesn't or can't be reached.
    ''' </summary>
    Public Function LDAPAuthenticate(ByVal Flags As Integer, ByVal UserName As String, ByVal Password As String, ByVal Server As String, ByVal Node As String, ByVal Organization As String,
                                     ByVal Port As String, ByVal Base As String, ByVal RootDse As String, ByVal UseSSL As Boolean) As Integer
        If String.IsNullOrEmpty(UserName) OrElse String.IsNullOrEmpty(Password) Then
            Return 1
        End If
        Dim attribute As String = "uid"
        Dim suffix As String = Base
        If String.IsNullOrEmpty(Base) Then
            suffix = If(String.IsNullOrEmpty(Organization), RootDse, "o=" & Organization)
        ElseIf Not String.IsNullOrEmpty(Organization) AndAlso Base.IndexOf("o=" & Organization, StringComparison.OrdinalIgnoreCase) < 0 Then
            attribute = Organization
        End If
        Dim dn As String = JoinDN(attribute & "=" & UserName, Node, suffix)
        Try
            Using entry As New DirectoryEntry(LdapPath(Server, Port, suffix), dn, Password, LdapAuthentication(UseSSL))
                entry.RefreshCache()
            End Using
            Return 0
        Catch ex As Exception
            Return 1
        End Try
    End Function

    ''' <summary>The server's default naming context (else its first one), from its root DSE.</summary>
    Public Function GetLDAPRootDSE(ByVal Server As String, ByVal Port As String) As String
        Using entry As DirectoryEntry = SearchEntry(LdapPath(Server, Port, "RootDSE"), AuthenticationTypes.None)
            Dim context As String = First(entry.Properties("defaultNamingContext"))
            If context = "" Then
                context = First(entry.Properties("namingContexts"))
            End If
            Return context
        End Using
    End Function

#End Region

#Region "Users"

    ''' <summary>
    ''' The directory's account, found by its GUID (AuthGuid) or else by name: UserName,
    ''' FirstName, LastName, EmailAddr1, DisplayName, Domain (DNS), UserPath, AuthGuid and each
    ''' mapped CMS name. Empty when there is no such account; when the domain can't be reached,
    ''' only DomainExists (False) and the AuthGuid given.
    ''' </summary>
    Public Function GetUserInformation(ByVal AuthGuid As String, ByVal UserName As String, ByVal Domain As String, ByVal Mapping As AdMappingData()) As Collection
        Dim result As New Collection
        Dim found As SearchResult
        Try
            Using root As DirectoryEntry = SearchEntry(DomainPath(Domain, "LDAP"))
                found = Nothing
                If Not String.IsNullOrEmpty(AuthGuid) Then
                    found = FindOne(root, "(&(objectClass=user)(objectGUID=" & GuidFilter(AuthGuid) & "))", Mapping)
                End If
                If found Is Nothing Then
                    found = FindOne(root, "(&(objectCategory=person)(objectClass=user)(sAMAccountName=" & Escape(UserName) & "))", Mapping)
                End If
            End Using
        Catch ex As Exception
            result.Add(False, "DomainExists")
            result.Add(If(AuthGuid, ""), "AuthGuid")
            Return result
        End Try
        If found Is Nothing Then
            Return result
        End If
        Dim user As UserData = ToUserData(found, Mapping, "sAMAccountName", DnsName(Domain))
        result.Add(user.Username, "UserName")
        result.Add(user.FirstName, "FirstName")
        result.Add(user.LastName, "LastName")
        result.Add(user.Email, "EmailAddr1")
        result.Add(user.DisplayName, "DisplayName")
        result.Add(user.Domain, "Domain")
        result.Add(user.Path, "UserPath")
        result.Add(user.AuthGuid, "AuthGuid")
        If Mapping IsNot Nothing Then
            For Each map As AdMappingData In Mapping
                If Not String.IsNullOrEmpty(map.CmsName) AndAlso Not String.IsNullOrEmpty(map.AdName) AndAlso Not result.Contains(map.CmsName) Then
                    result.Add(First(found.Properties(map.AdName)), map.CmsName)
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' The LDAP account whose login attribute is UserName, under Domain (a DN, else the
    ''' settings' base). Its Domain is the DN it stands under. A UserData with an empty Username
    ''' when there is none.
    ''' </summary>
    Public Function GetLDAPUserInformation(ByVal UserName As String, ByVal Domain As String, ByVal Settings As LDAPSettingsData, ByVal Mapping As AdMappingData()) As UserData
        Dim base As String = If(String.IsNullOrEmpty(Domain), Settings.Base, Domain)
        Using root As DirectoryEntry = SearchEntry(LdapPath(Settings.Server, CStr(Settings.Port), base), LdapAuthentication(Settings.EncryptionType = EkEnumeration.LDAPEncryptionType.enablessl))
            Dim found As SearchResult = FindOne(root, "(" & Settings.Attribute & "=" & Escape(UserName) & ")", Mapping, Settings.Attribute)
            If found Is Nothing Then
                Return New UserData() With {.Username = ""}
            End If
            Return ToUserData(found, Mapping, Settings.Attribute, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' The domain's user accounts that match the filters. Filters and Attributes are keyed by
    ''' CMS names (those of Mapping, and UserName, FirstName, LastName, EmailAddr1); a filter
    ''' value matches as a prefix when WildCard is 1. Sorted by OrderBy (a CMS name).
    ''' </summary>
    Public Function GetAllUsers(ByVal Attributes As Collection, ByVal Filters As Collection, ByVal OrderBy As String, ByVal Domain As String, ByVal Mapping As AdMappingData(), ByVal WildCard As Integer) As UserData()
        Dim filter As String = "(&(objectCategory=person)(objectClass=user)" & FilterFor(Filters, Mapping, "sAMAccountName", WildCard) & ")"
        Using root As DirectoryEntry = SearchEntry(DomainPath(Domain, "LDAP"))
            Return FindAll(root, filter, Mapping, "sAMAccountName", DnsName(Domain), OrderBy, SearchScope.Subtree)
        End Using
    End Function

    ''' <summary>
    ''' The LDAP server's accounts under Path (else the settings' base) that match the filters,
    ''' as GetAllUsers, binding as UserName; the whole subtree when Recurse is 1, else one level.
    ''' ExtraFilter, when set, is an LDAP filter that must match too.
    ''' </summary>
    Public Function GetAllLDAPUsers(ByVal UserName As String, ByVal Password As String, ByVal Path As String, ByVal Attributes As Collection, ByVal Filters As Collection, ByVal OrderBy As String,
                                    ByVal Mapping As AdMappingData(), ByVal WildCard As Integer, ByVal Recurse As Integer, ByVal ExtraFilter As String, ByVal Settings As LDAPSettingsData) As UserData()
        Dim base As String = If(String.IsNullOrEmpty(Path), Settings.Base, Path)
        Dim filter As String = "(&(" & Settings.Attribute & "=*)" & FilterFor(Filters, Mapping, Settings.Attribute, WildCard) & If(ExtraFilter, "") & ")"
        Using root As New DirectoryEntry(LdapPath(Settings.Server, CStr(Settings.Port), base), If(String.IsNullOrEmpty(UserName), Nothing, UserName), If(String.IsNullOrEmpty(UserName), Nothing, Password),
                                         LdapAuthentication(Settings.EncryptionType = EkEnumeration.LDAPEncryptionType.enablessl))
            Return FindAll(root, filter, Mapping, Settings.Attribute, Nothing, OrderBy, If(Recurse = 1, SearchScope.Subtree, SearchScope.OneLevel))
        End Using
    End Function

#End Region

#Region "Groups and domains"

    ''' <summary>
    ''' The domain's groups whose name is Filter (or starts with it when WildCard is 1; every
    ''' group for an empty Filter then): GroupName, GroupPath (the DN), GroupDomain (DNS).
    ''' </summary>
    Public Function GetAllGroups(ByVal Filter As String, ByVal Domain As String, ByVal WildCard As Integer) As Collection
        Dim groups As New Collection
        Dim name As String = Escape(Filter) & If(WildCard = 1, "*", "")
        Using root As DirectoryEntry = SearchEntry(DomainPath(Domain, "LDAP"))
            Using searcher As New DirectorySearcher(root, "(&(objectCategory=group)(cn=" & name & "))", {"cn", "distinguishedName"}, SearchScope.Subtree)
                For Each found As SearchResult In searcher.FindAll()
                    groups.Add(GroupEntry(First(found.Properties("distinguishedName"))))
                Next
            End Using
        End Using
        Return groups
    End Function

    ''' <summary>
    ''' The groups the account is a direct member of (memberOf), as GetAllGroups lists them; when
    ''' the domain can't be reached, a Collection with only DomainExists (False).
    ''' </summary>
    Public Function GetUsrGrpMembership(ByVal UserName As String, ByVal Domain As String) As Collection
        Dim groups As New Collection
        Dim found As SearchResult
        Try
            Using root As DirectoryEntry = SearchEntry(DomainPath(Domain, "LDAP"))
                Using searcher As New DirectorySearcher(root, "(&(objectCategory=person)(objectClass=user)(sAMAccountName=" & Escape(UserName) & "))", {"memberOf"}, SearchScope.Subtree)
                    found = searcher.FindOne()
                End Using
            End Using
        Catch ex As Exception
            groups.Add(False, "DomainExists")
            Return groups
        End Try
        If found IsNot Nothing Then
            For Each groupDN As Object In found.Properties("memberOf")
                groups.Add(GroupEntry(CStr(groupDN)))
            Next
        End If
        Return groups
    End Function

    ''' <summary>
    ''' The forest's domains, from the partitions of the configuration naming context:
    ''' DomainShortName (NetBIOS), DomainPath (DN), Domain (DNS), NetBios.
    ''' </summary>
    Public Function GetAllDomains() As Collection
        Dim domains As New Collection
        Dim configuration As String
        Using rootDse As DirectoryEntry = SearchEntry("LDAP://RootDSE")
            configuration = First(rootDse.Properties("configurationNamingContext"))
        End Using
        Using partitions As DirectoryEntry = SearchEntry("LDAP://CN=Partitions," & configuration)
            Using searcher As New DirectorySearcher(partitions, "(&(objectClass=crossRef)(nETBIOSName=*))", {"nETBIOSName", "nCName", "dnsRoot"}, SearchScope.OneLevel)
                For Each found As SearchResult In searcher.FindAll()
                    Dim domain As New Collection
                    domain.Add(First(found.Properties("nETBIOSName")), "DomainShortName")
                    domain.Add(First(found.Properties("nCName")), "DomainPath")
                    domain.Add(First(found.Properties("dnsRoot")), "Domain")
                    domain.Add(First(found.Properties("nETBIOSName")), "NetBios")
                    domains.Add(domain)
                Next
            End Using
        End Using
        Return domains
    End Function

#End Region

#Region "Helpers"

    ''' <summary>"corp.example.com" for "corp.example.com", "DC=corp,DC=example,DC=com" or an ADsPath of it.</summary>
    Friend Shared Function DnsName(ByVal Domain As String) As String
        If String.IsNullOrEmpty(Domain) Then Return ""
        If Domain.IndexOf("=", StringComparison.Ordinal) < 0 Then Return Domain
        Dim parts As New List(Of String)
        For Each rdn As String In EkConstants.RemoveProtocol(Domain).Split(","c)
            If rdn.Trim().StartsWith("DC=", StringComparison.OrdinalIgnoreCase) Then parts.Add(rdn.Trim().Substring(3))
        Next
        Return String.Join(".", parts)
    End Function

    ''' <summary>The domain's root, e.g. LDAP://corp.example.com/DC=corp,DC=example,DC=com; the default domain's for "".</summary>
    Friend Shared Function DomainPath(ByVal Domain As String, ByVal Protocol As String) As String
        Dim dns As String = DnsName(Domain)
        If dns = "" Then Return Protocol & "://RootDSE"
        Return Protocol & "://" & dns & "/" & EkConstants.CreateADsPathFromDomain(dns)
    End Function

    Friend Shared Function LdapPath(ByVal Server As String, ByVal Port As String, ByVal DN As String) As String
        Return "LDAP://" & Server & If(String.IsNullOrEmpty(Port), "", ":" & Port) & If(String.IsNullOrEmpty(DN), "", "/" & DN)
    End Function

    ''' <summary>RFC 4515 escaping of a filter value: \ * ( ) and NUL.</summary>
    Friend Shared Function Escape(ByVal Value As String) As String
        If Value Is Nothing Then Return ""
        Return Value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
    End Function

    ''' <summary>The user's sign-in name: as given when it names its domain, else user@domain.</summary>
    Friend Shared Function BindName(ByVal UserName As String, ByVal Dns As String) As String
        If UserName.Contains("@") OrElse UserName.Contains("\") OrElse String.IsNullOrEmpty(Dns) Then Return UserName
        Return UserName & "@" & Dns
    End Function

    ''' <summary>GroupName (its CN), GroupPath (the DN) and GroupDomain (DNS) of a group's DN.</summary>
    Friend Shared Function GroupEntry(ByVal DN As String) As Collection
        Dim group As New Collection
        Dim cn As String = DN.Split(","c)(0)
        group.Add(cn.Substring(cn.IndexOf("="c) + 1), "GroupName")
        group.Add(DN, "GroupPath")
        group.Add(DnsName(DN), "GroupDomain")
        Return group
    End Function

    ''' <summary>The filter terms of the filter values, through the mapping (CMS name to attribute).</summary>
    Friend Shared Function FilterFor(ByVal Filters As Collection, ByVal Mapping As AdMappingData(), ByVal NameAttribute As String, ByVal WildCard As Integer) As String
        Dim terms As New System.Text.StringBuilder
        If Filters Is Nothing Then Return ""
        For Each name As String In {"UserName", "FirstName", "LastName", "EmailAddr1", "DisplayName"}.Concat(If(Mapping, {}).Select(Function(m) m.CmsName)).Distinct(StringComparer.OrdinalIgnoreCase)
            If Not String.IsNullOrEmpty(name) AndAlso Filters.Contains(name) AndAlso CStr(Filters(name)) <> "" Then
                terms.Append("(" & AttributeFor(name, Mapping, NameAttribute) & "=" & Escape(CStr(Filters(name))) & If(WildCard = 1, "*", "") & ")")
            End If
        Next
        Return terms.ToString()
    End Function

    Private Shared Function AttributeFor(ByVal CmsName As String, ByVal Mapping As AdMappingData(), ByVal NameAttribute As String) As String
        If Mapping IsNot Nothing Then
            For Each map As AdMappingData In Mapping
                If String.Equals(map.CmsName, CmsName, StringComparison.OrdinalIgnoreCase) AndAlso Not String.IsNullOrEmpty(map.AdName) Then Return map.AdName
            Next
        End If
        Select Case CmsName.ToLowerInvariant()
            Case "username" : Return NameAttribute
            Case "firstname" : Return "givenName"
            Case "lastname" : Return "sn"
            Case "emailaddr1", "email" : Return "mail"
            Case Else : Return "displayName"
        End Select
    End Function

    Private Function SearchEntry(ByVal Path As String, Optional ByVal Authentication As AuthenticationTypes = AuthenticationTypes.Secure) As DirectoryEntry
        If String.IsNullOrEmpty(m_RequestInfo.ADUsername) Then
            Return New DirectoryEntry(Path, Nothing, Nothing, Authentication)
        End If
        Return New DirectoryEntry(Path, m_RequestInfo.ADUsername, m_RequestInfo.ADPassword, Authentication)
    End Function

    Private Shared Function LdapAuthentication(ByVal UseSSL As Boolean) As AuthenticationTypes
        Return If(UseSSL, AuthenticationTypes.SecureSocketsLayer, AuthenticationTypes.None)
    End Function

    Private Shared Function JoinDN(ByVal ParamArray Parts As String()) As String
        Return String.Join(",", Parts.Where(Function(p) Not String.IsNullOrEmpty(p)))
    End Function

    Private Shared Function PropertiesFor(ByVal Mapping As AdMappingData(), ByVal NameAttribute As String) As String()
        Dim names As New List(Of String) From {NameAttribute, "givenName", "sn", "mail", "displayName", "objectGUID", "distinguishedName"}
        If Mapping IsNot Nothing Then names.AddRange(Mapping.Where(Function(m) Not String.IsNullOrEmpty(m.AdName)).Select(Function(m) m.AdName))
        Return names.Distinct(StringComparer.OrdinalIgnoreCase).ToArray()
    End Function

    Private Shared Function FindOne(ByVal Root As DirectoryEntry, ByVal Filter As String, ByVal Mapping As AdMappingData(), Optional ByVal NameAttribute As String = "sAMAccountName") As SearchResult
        Using searcher As New DirectorySearcher(Root, Filter, PropertiesFor(Mapping, NameAttribute), SearchScope.Subtree)
            Return searcher.FindOne()
        End Using
    End Function

    Private Shared Function FindAll(ByVal Root As DirectoryEntry, ByVal Filter As String, ByVal Mapping As AdMappingData(), ByVal NameAttribute As String, ByVal Dns As String, ByVal OrderBy As String, ByVal Scope As SearchScope) As UserData()
        Dim users As New List(Of UserData)
        Using searcher As New DirectorySearcher(Root, Filter, PropertiesFor(Mapping, NameAttribute), Scope)
            For Each found As SearchResult In searcher.FindAll()
                users.Add(ToUserData(found, Mapping, NameAttribute, Dns))
            Next
        End Using
        Return SortUsers(users, OrderBy)
    End Function

    ''' <summary>Sorted by the CMS name OrderBy (FirstName, LastName, EmailAddr1, DisplayName; else UserName).</summary>
    Friend Shared Function SortUsers(ByVal Users As IEnumerable(Of UserData), ByVal OrderBy As String) As UserData()
        Dim key As Func(Of UserData, String)
        Select Case If(OrderBy, "").Trim().ToLowerInvariant()
            Case "firstname" : key = Function(u) u.FirstName
            Case "lastname" : key = Function(u) u.LastName
            Case "emailaddr1", "email" : key = Function(u) u.Email
            Case "displayname" : key = Function(u) u.DisplayName
            Case Else : key = Function(u) u.Username
        End Select
        Return Users.OrderBy(key, StringComparer.OrdinalIgnoreCase).ToArray()
    End Function

    ''' <summary>
    ''' The account as UserData. Its Domain is the DNS domain given, or (LDAP) the DN the account
    ''' stands under; Path is its OU path.
    ''' </summary>
    Private Shared Function ToUserData(ByVal Found As SearchResult, ByVal Mapping As AdMappingData(), ByVal NameAttribute As String, ByVal Dns As String) As UserData
        Dim dn As String = First(Found.Properties("distinguishedName"))
        If dn = "" Then dn = EkConstants.RemoveProtocol(Found.Path).Substring(EkConstants.RemoveProtocol(Found.Path).IndexOf("/"c) + 1)
        Dim user As New UserData
        user.Username = First(Found.Properties(AttributeFor("UserName", Mapping, NameAttribute)))
        user.FirstName = First(Found.Properties(AttributeFor("FirstName", Mapping, NameAttribute)))
        user.LastName = First(Found.Properties(AttributeFor("LastName", Mapping, NameAttribute)))
        user.Email = First(Found.Properties(AttributeFor("EmailAddr1", Mapping, NameAttribute)))
        user.DisplayName = First(Found.Properties(AttributeFor("DisplayName", Mapping, NameAttribute)))
        user.Domain = If(Dns, dn.Substring(dn.IndexOf(","c) + 1))
        user.Path = EkConstants.GetOUPathfromDistinguishedName(dn)
        Dim guid As Object = If(Found.Properties("objectGUID").Count > 0, Found.Properties("objectGUID")(0), Nothing)
        user.AuthGuid = If(TypeOf guid Is Byte(), New Guid(CType(guid, Byte())).ToString(), "")
        Return user
    End Function

    ''' <summary>The filter value of a GUID: its bytes, each as \xx.</summary>
    Friend Shared Function GuidFilter(ByVal AuthGuid As String) As String
        Return String.Concat(New Guid(AuthGuid).ToByteArray().Select(Function(b) "\" & b.ToString("x2")))
    End Function

    Private Shared Function First(ByVal Values As Object) As String
        Dim list As IEnumerable = TryCast(Values, IEnumerable)
        If list Is Nothing Then Return ""
        For Each value As Object In list
            Return If(value Is Nothing, "", value.ToString())
        Next
        Return ""
    End Function

#End Region

End Class
