' Reads CMS user records from the database and returns them either as typed user objects or as
' late-bound Collections keyed by field name. Every method depends on the EkRequestInformation
' given to the constructor, which supplies the connection string, caller id, content language and
' user time zone. GetUserByID passes straight to GetUserByIDv2_6, which calls a stored procedure
' and copies one row into a Collection. GetNonVerifyUser builds a Collection with almost the same
' keys from an inline parameterized query. Date columns are formatted for display with the
' language picked by GetValidContentLanguage and the request's time zone.
Imports System.Text
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Runtime.InteropServices
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.DataFactory
Imports Jallavik.Cms.Events
Imports Jallavik.Cms.Security
Imports Jallavik.Cms.Interfaces
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Localization
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Framework.Search
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Framework.Settings.DeviceTimeout
Imports System.Linq
Imports Jallavik.Cms.Framework.Eventing
Imports Jallavik.Cms.EmailMessage.Helper
Imports EmailContracts = Jallavik.Cms.EmailMessage.Contracts
Imports Jallavik.Cms.Common.UserProfile
Imports Jallavik.Cms.Framework.Personalization
Imports Jallavik.Cms.Framework.Organization.User
Imports GenericEnumeration = Jallavik.Cms.Framework.Organization.GenericEnumeration
Imports Jallavik.Cms.Extensibility.Caching
Imports Jallavik.Cms.Framework.Content

Partial Public Class EkUserRW
       Inherits Jallavik.Cms.DataIO.EkDataAccess
       ''' <summary>
       ''' Request context set once by the constructor; every query reads its connection string, and
       ''' the date formatting reads its language and time zone.
       ''' </summary>
       Private m_RequestInfo As Jallavik.Cms.Common.EkRequestInformation = Nothing
       ''' <summary>
       ''' Caller id copied from the request at construction, so it keeps that value even if the
       ''' request object later changes.
       ''' </summary>
       Private m_icallerid As Long = 0
       Private m_strSite As String = ""
       Private _CustomPropNameToMatch As String
       Private _strategyList As List(Of Extensibility.UserStrategy)
       Private _communityGroupStrategyList As List(Of Extensibility.CommunityGroupStrategy)

       ''' <summary>
       ''' Picks the language used to format display dates. A ContentLanguage of -1 means no
       ''' language was chosen for the request, so the default content language is used. For
       ''' example, ContentLanguage -1 with default 2 gives 2, while ContentLanguage 5 gives 5
       ''' whatever the default is.
       ''' </summary>
       Friend Function GetValidContentLanguage() As Integer
           Dim LanguageId As Integer = m_RequestInfo.DefaultContentLanguage
           If m_RequestInfo.ContentLanguage <> -1 Then
               LanguageId = m_RequestInfo.ContentLanguage
           End If
           Return LanguageId
       End Function
#Region "Construction/Destruction"

       ''' <summary>
       ''' The base class is built first from the same request object, and only then is the request
       ''' validated and its caller id and site path cached. Callers must pass a request that
       ''' ValidateRI accepts, or construction fails.
       ''' </summary>
       Public Sub New(ByVal Requestinfo As Jallavik.Cms.Common.EkRequestInformation)
           MyBase.New(Requestinfo)
           m_RequestInfo = Requestinfo
           Jallavik.Cms.Common.EkRequestInformation.ValidateRI(m_RequestInfo)
           m_icallerid = m_RequestInfo.CallerId
           m_strSite = m_RequestInfo.SitePath
       End Sub

       ''' <summary>
       ''' Returns a new connection from the provider with the request's connection string, not yet
       ''' opened; the caller opens it and is responsible for closing it.
       ''' </summary>
       Protected Function GetDBConnection() As System.Data.Common.DbConnection
           GetDBConnection = Provider.CreateConnection()
           GetDBConnection.ConnectionString = m_RequestInfo.ConnectionString
       End Function

       ''' <summary>
       ''' Builds a stored-procedure command on the given connection and also stores it in the
       ''' instance-level Command member. Each call therefore replaces the command a previous call
       ''' stored there. The returned object is that same stored command, with any old parameters
       ''' cleared.
       ''' </summary>
       Protected Function GetDBCommand(ByVal connection As System.Data.Common.DbConnection, ByVal proc As String) As System.Data.Common.DbCommand
           Command = Provider.CreateCommand
           Command.CommandType = CommandType.StoredProcedure
           Command.CommandText = proc
           Command.Connection = connection
           Command.Parameters.Clear()
           Return Command
       End Function

#End Region

#Region "Select"

       ''' <summary>
       ''' Entry point that delegates to GetUserByIDv2_6 with the same arguments, so both return the
       ''' same keyed Collection. Any exception is passed to EkException.ThrowException instead of
       ''' being returned to the caller.
       ''' </summary>
       Public Function GetUserByID(ByVal Id As Long, Optional ByVal ReturnDeleted As Boolean = False, Optional ByVal GetPreference As Boolean = False) As Collection
           Dim UsersDict As Collection = Nothing

           Try
               UsersDict = GetUserByIDv2_6(Id, ReturnDeleted, GetPreference)
           Catch ex As Exception
               Jallavik.Cms.EkException.ThrowException(ex)
           End Try

           Return UsersDict
       End Function

       ''' <summary>
       ''' Loads one community user through the cms_GetCommunityUser stored procedure. When no row
       ''' matches, the new CommunityUserData is returned with no fields loaded from the database.
       ''' </summary>
       Public Function GetCommunityUserByID(userId As Long) As CommunityUserData
           Dim userData As New CommunityUserData

           userData = New CommunityUserData
           Try
               ' Uses the instance-level Connection and Command members rather than locals, so the
               ' Finally block below can dispose and close them.
               Connection = Provider.CreateConnection()
               Connection.ConnectionString = m_RequestInfo.ConnectionString
               Command = Provider.CreateCommand
               Command.Connection = Connection
               Command.CommandType = CommandType.StoredProcedure
               Command.Parameters.Clear()
               Command.CommandText = "cms_GetCommunityUser"
               Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("userId", userId, DbType.Int64, 8, ParameterDirection.Input))

               Connection.Open()

               ' CloseConnection makes disposing the reader also close the connection. The
               ' Connection.Close in Finally covers the paths where no reader was created.
               Using reader As System.Data.Common.DbDataReader = Command.ExecuteReader(CommandBehavior.CloseConnection)
                   If reader.Read Then
                       ' Fills the shared UserData fields first. Tags is read separately because
                       ' only the community procedure returns that column.
                       LoadUserDataFromReader(Of CommunityUserData)(reader, userData)
                       userData.Tags = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("Tags"))
                   End If
               End Using
           Catch ex As Exception
               Jallavik.Cms.EkException.LogException(ex)
               Throw
           Finally
               Command.Dispose()
               Connection.Close()
           End Try

           Return userData
       End Function


       ''' <summary>
       ''' Copies the common user columns from the reader's current row into userData. The caller
       ''' must already have called Read and got True. Every column named here must exist in the
       ''' result set, or the indexer fails.
       ''' </summary>
       Public Sub LoadUserDataFromReader(Of T As {Jallavik.Cms.UserData, New})(ByVal reader As System.Data.Common.DbDataReader, ByRef userData As T)
           userData.Username = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("user_name"))
           userData.FirstName = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("first_name"))
           userData.LastName = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("Last_name"))
           userData.Password = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("user_pwd"))
           ' Whole-number columns go through EkFunctions helpers rather than direct casts, so the
           ' helpers decide what value a database null becomes.
           userData.Id = Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(reader("user_id"), 0)
           userData.EditorOption = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("editor_options"))
           userData.Email = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("email_address1"))
           userData.IsDisableMessage = Jallavik.Cms.Common.EkFunctions.ReadDbBool(reader("disable_messaging"))
           userData.LanguageId = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(reader("language"))
           userData.LanguageName = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("language_name"))
           userData.LoginIdentification = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(reader("login_identification"))
           userData.Domain = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("user_domain"))
           userData.IsMemberShip = Jallavik.Cms.Common.EkFunctions.ReadDbBool(reader("membership_user"))
           userData.LoginAttempts = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(reader("login_attempts"))
           userData.DisplayName = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("display_name"))
           userData.LastPasswordChangeDate = Jallavik.Cms.Common.EkFunctions.ReadDbDate(reader("last_password_change"))
           ' Both dates are stored as display text formatted for the request's content language
           ' and time zone, not as raw dates. Each call re-evaluates GetValidContentLanguage.
           userData.DateCreated = EkFunctions.FormatDisplayDate(reader("date_created"), GetValidContentLanguage, m_RequestInfo.UserTimeZone)
           userData.LastLoginDate = EkFunctions.FormatDisplayDate(reader("last_login_date"), GetValidContentLanguage, m_RequestInfo.UserTimeZone)
           userData.AcceptedTerms = Jallavik.Cms.Common.EkFunctions.ReadDbBool(reader("accepted_terms"))
           userData.Avatar = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("avatar"))
       End Sub

       ''' <summary>
       ''' Maps a preference Collection, like the one GetUserByIDv2_6 stores under "Preferences",
       ''' onto a UserPreferenceData. Every key read here must exist, because Collection.Item throws
       ''' when a string key is missing. Key matching in a VB Collection ignores case.
       ''' </summary>
       Public Function GetUserPreferencesFromCollection(ByVal prefCollection As Collection) As UserPreferenceData
           Dim PrefData As New UserPreferenceData
           PrefData.Template = prefCollection.Item("template")
           PrefData.FolderId = prefCollection.Item("folderid")
           PrefData.Width = prefCollection.Item("width")
           PrefData.Height = prefCollection.Item("height")
           PrefData.FolderPath = prefCollection.Item("folderpath")
           PrefData.DisplayBorders = prefCollection.Item("dispborders")
           PrefData.DisplayTitleText = prefCollection.Item("disptitletext")
           PrefData.ForceSetting = prefCollection.Item("forcesetting")
           PrefData.PageSize = prefCollection.Item("pagesize")

           Return PrefData
       End Function

       ''' <summary>
       ''' Runs cms_GetUserById and copies the first row into a Collection keyed by field name. When
       ''' no row matches, the returned Collection is empty rather than Nothing, so callers should
       ''' check Count before reading keys.
       ''' </summary>
       Public Function GetUserByIDv2_6(ByVal Id As Long, ByVal ReturnDeleted As Boolean, Optional ByVal GetPreferences As Boolean = False) As Collection
           Dim UsersDict As New Collection
           Dim PrefsDict As New Collection
           Dim statement As String = "cms_GetUserById"
           Try
               ' An internal-admin caller reading its own record always gets it, because deleted
               ' rows are then included whatever ReturnDeleted said.
               If (m_RequestInfo.CallerId = EkConstants.InternalAdmin AndAlso Id = EkConstants.InternalAdmin) Then ReturnDeleted = True
               Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                   Using cmd = New SqlCommand(statement, connection)
                       cmd.CommandType = CommandType.StoredProcedure
                       cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = Id
                       ' The Boolean is sent to the bit parameter as 1 or 0.
                       cmd.Parameters.Add("@user_deleted", SqlDbType.Bit).Value = IIf(ReturnDeleted, 1, 0)
                       connection.Open()
                       ' The timeout is set before ExecuteReader runs, and that is the only point
                       ' at which it takes effect.
                       cmd.CommandTimeout = Jallavik.Cms.Common.EkConstants.SqlCommandTimeout
                       Using r As SqlDataReader = cmd.ExecuteReader()
                           If (r.Read()) Then
                               ' Collection.Add takes the value first and the key second. Adding a
                               ' key that is already present throws, so each key may appear only
                               ' once in this block.
                               UsersDict.Add(EkFunctions.ReadDbString(r("user_name")), "UserName")
                               UsersDict.Add(EkFunctions.ReadDbString(r("first_name")), "FirstName")
                               UsersDict.Add(EkFunctions.ReadDbString(r("Last_name")), "LastName")
                               UsersDict.Add(EkFunctions.ReadDbString(r("user_pwd")), "Password")
                               UsersDict.Add(System.Convert.ToInt64(r("user_id")), "UserID")
                               UsersDict.Add(EkFunctions.ReadDbString(r("editor_options")), "EditorOptions")
                               UsersDict.Add(EkFunctions.ReadDbString(r("email_address1")), "EmailAddr1")
                               ' Null columns become 0 so that DisableMsg and LoginNumber always
                               ' hold integers.
                               If (IsDBNull(r("disable_messaging"))) Then
                                   UsersDict.Add(0, "DisableMsg")
                               Else
                                   UsersDict.Add(CInt(r("disable_messaging")), "DisableMsg")
                               End If
                               ' language and membership_user are cast directly with CInt, so a
                               ' null in either column fails the conversion.
                               UsersDict.Add(CInt(r("language")), "Language")
                               UsersDict.Add(EkFunctions.ReadDbString(r("language_name")), "LanguageName")
                               If (IsDBNull(r("login_identification"))) Then
                                   UsersDict.Add(0, "LoginNumber")
                               Else
                                   UsersDict.Add(CInt(r("login_identification")), "LoginNumber")
                               End If
                               UsersDict.Add(EkFunctions.ReadDbString(r("user_domain")), "Domain")
                               UsersDict.Add(EkFunctions.ReadDbString(r("user_path")), "UserPath")
                               UsersDict.Add(CInt(r("membership_user")), "MemberShipUser")
                               UsersDict.Add(EkFunctions.ReadDbWholeNumber(r("login_attempts")), "LoginAttempts")
                               UsersDict.Add(EkFunctions.ReadDbString(r("display_name")), "DisplayName")
                               UsersDict.Add(EkFunctions.ReadDbString(r("signature")), "Signature")
                               ' When a date is present, the raw date and its display text are
                               ' both stored. The display value is formatted from the entry just
                               ' added, read back by key. When the date is null, both keys hold
                               ' empty strings. Consumers can therefore find either a Date or a
                               ' String under the same key.
                               If (Not IsDBNull(r("date_created"))) Then
                                   UsersDict.Add(EkFunctions.ReadDbDate(r("date_created")), "DateCreated")
                                   UsersDict.Add(EkFunctions.FormatDisplayDate(UsersDict("DateCreated"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayDateCreated")
                               Else
                                   UsersDict.Add("", "DateCreated")
                                   UsersDict.Add("", "DisplayDateCreated")
                               End If
                               If (Not IsDBNull(r("last_login_date"))) Then
                                   UsersDict.Add(EkFunctions.ReadDbDate(r("last_login_date")), "LastLoginDate")
                                   UsersDict.Add(EkFunctions.FormatDisplayDate(UsersDict("LastLoginDate"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayLastLoginDate")
                               Else
                                   UsersDict.Add("", "LastLoginDate")
                                   UsersDict.Add("", "DisplayLastLoginDate")
                               End If

                               If (Not IsDBNull(r("last_edit_date"))) Then
                                   UsersDict.Add(EkFunctions.ReadDbDate(r("last_edit_date")), "LastEditDate")
                                   UsersDict.Add(EkFunctions.FormatDisplayDate(UsersDict("LastEditDate"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
                               Else
                                   UsersDict.Add("", "LastEditDate")
                                   UsersDict.Add("", "DisplayLastEditDate")
                               End If

                               ' This date is read without a null check, so the value stored under
                               ' this key is whatever ReadDbDate returns for a null.
                               UsersDict.Add(EkFunctions.ReadDbDate(r("last_password_change")), "LastPasswordChangeDate")
                               If (Not IsDBNull(r("accepted_terms"))) Then
                                   UsersDict.Add(CBool(r("accepted_terms")), "AcceptedTerms")
                               Else
                                   UsersDict.Add(False, "AcceptedTerms")
                               End If
                               UsersDict.Add(EkFunctions.ReadDbString(r("avatar")), "Avatar")
                               UsersDict.Add(EkFunctions.ReadDbString(r("address")), "Address")
                               ' Latitude and longitude are stored as the raw reader values, which
                               ' can be DBNull.
                               UsersDict.Add(r("latitude"), "Latitude")
                               UsersDict.Add(r("longitude"), "Longitude")
                               ' The Preferences key is always present: it holds the user's
                               ' preferences only when requested, and otherwise an empty
                               ' Collection. This lets callers read it without checking first.
                               If (GetPreferences) Then
                                   PrefsDict = GetUsersPreferences(Id)
                               Else
                                   PrefsDict = New Microsoft.VisualBasic.Collection
                               End If
                               UsersDict.Add(PrefsDict, "Preferences")
                               ' These last keys (IsDeleted, AuthGuid and the authentication ids)
                               ' appear only in this method's result, not in GetNonVerifyUser's.
                               UsersDict.Add(EkFunctions.ReadDbBool(r("user_deleted")), "IsDeleted")
                               UsersDict.Add(EkFunctions.ConvertToGuidString(r("auth_guid")), "AuthGuid")
                               UsersDict.Add(EkFunctions.ReadDbLong(r("authentication_type_id")), "AuthenticationTypeId")
                               UsersDict.Add(EkFunctions.ReadDbLong(r("authentication_user_id")), "AuthenticationUserId")
                           End If
                       End Using
                   End Using
               End Using
           Catch ex As Exception
               ' Connection, command and reader are closed by their Using blocks before the
               ' exception reaches this handler.
               Jallavik.Cms.EkException.ThrowException(ex)
           End Try

           Return UsersDict
       End Function

       ''' <summary>
       ''' Looks up a user by user name rather than id, with an inline SQL statement instead of a
       ''' stored procedure. It returns the same keys as GetUserByIDv2_6 up to and including
       ''' Preferences, without LastPasswordChangeDate or the keys added after Preferences there.
       ''' </summary>
       Public Function GetNonVerifyUser(ByVal username As String, Optional ByVal GetPreferences As Boolean = False) As Collection
           Dim UsersDict As New Collection
           Dim statement As String
           Dim PrefsDict As New Collection
           Try
               ' The WHERE clause limits rows to those with user_deleted = 1 plus a condition on
               ' verifyGUID. The INNER JOIN drops any user whose language has no language_type
               ' row. The LEFT JOIN keeps users without an authentication-state row, and for them
               ' login_identification is null.
               statement = _
                   "SELECT users.user_name, users.first_name, users.last_name, users.user_pwd, users.user_id," _
               & "users.editor_options, users.email_address1, users.disable_messaging, users.language," _
               & " language_type.language_name, ua.login_identification, user_domain, user_path, membership_user, users.login_attempts, users.display_name, users.signature, users.accepted_terms, users.avatar,users.address,users.latitude,users.longitude, " _
               & " date_created, last_login_date, last_edit_date " _
               & " FROM users " _
               & " INNER JOIN language_type ON language_type.language_id = users.language " _
               & " LEFT JOIN user_authentication_state_tbl ua on users.user_id = ua.user_id " _
               & " WHERE users.user_name=@user_name AND users.user_deleted = 1 AND ( users.verifyGUID <> NULL Or users.verifyGUID <> '')"

               Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                   Using cmd = New SqlCommand(statement, connection)
                       cmd.CommandType = CommandType.Text
                       ' The user name is sent as a parameter rather than joined into the SQL
                       ' text, so quotes in the name cannot change the statement.
                       cmd.Parameters.Add("@user_name", SqlDbType.NVarChar).Value = username
                       ' No CommandTimeout is set on this command, so the SqlCommand default
                       ' applies, unlike GetUserByIDv2_6.
                       connection.Open()
                       Using r As SqlDataReader = cmd.ExecuteReader()
                           ' Only the first matching row is read. If several rows share the user
                           ' name, the others are ignored.
                           If (r.Read()) Then
                               UsersDict.Add(EkFunctions.ReadDbString(r("user_name")), "UserName")
                               UsersDict.Add(EkFunctions.ReadDbString(r("first_name")), "FirstName")
                               UsersDict.Add(EkFunctions.ReadDbString(r("Last_name")), "LastName")
                               UsersDict.Add(EkFunctions.ReadDbString(r("user_pwd")), "Password")
                               UsersDict.Add(System.Convert.ToInt64(r("user_id")), "UserID")
                               UsersDict.Add(EkFunctions.ReadDbString(r("editor_options")), "EditorOptions")
                               UsersDict.Add(EkFunctions.ReadDbString(r("email_address1")), "EmailAddr1")
                               If (IsDBNull(r("disable_messaging"))) Then
                                   UsersDict.Add(0, "DisableMsg")
                               Else
                                   UsersDict.Add(CInt(r("disable_messaging")), "DisableMsg")
                               End If
                               UsersDict.Add(CInt(r("language")), "Language")
                               UsersDict.Add(EkFunctions.ReadDbString(r("language_name")), "LanguageName")
                               ' A null here usually comes from the LEFT JOIN finding no
                               ' authentication-state row, and it is stored as 0.
                               If (IsDBNull(r("login_identification"))) Then
                                   UsersDict.Add(0, "LoginNumber")
                               Else
                                   UsersDict.Add(CInt(r("login_identification")), "LoginNumber")
                               End If
                               UsersDict.Add(EkFunctions.ReadDbString(r("user_domain")), "Domain")
                               UsersDict.Add(EkFunctions.ReadDbString(r("user_path")), "UserPath")
                               UsersDict.Add(CInt(r("membership_user")), "MemberShipUser")
                               UsersDict.Add(EkFunctions.ReadDbWholeNumber(r("login_attempts")), "LoginAttempts")
                               UsersDict.Add(EkFunctions.ReadDbString(r("display_name")), "DisplayName")
                               UsersDict.Add(EkFunctions.ReadDbString(r("signature")), "Signature")
                               If (Not IsDBNull(r("date_created"))) Then
                                   UsersDict.Add(EkFunctions.ReadDbDate(r("date_created")), "DateCreated")
                                   UsersDict.Add(EkFunctions.FormatDisplayDate(UsersDict("DateCreated"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayDateCreated")
                               Else
                                   UsersDict.Add("", "DateCreated")
                                   UsersDict.Add("", "DisplayDateCreated")
                               End If
                               If (Not IsDBNull(r("last_login_date"))) Then
                                   UsersDict.Add(EkFunctions.ReadDbDate(r("last_login_date")), "LastLoginDate")
                                   UsersDict.Add(EkFunctions.FormatDisplayDate(UsersDict("LastLoginDate"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayLastLoginDate")
                               Else
                                   UsersDict.Add("", "LastLoginDate")
                                   UsersDict.Add("", "DisplayLastLoginDate")
                               End If
                               ' Same date handling as in GetUserByIDv2_6: a Date and its display
                               ' text when the column has a value, two empty strings when it is
                               ' null.
                               If (Not IsDBNull(r("last_edit_date"))) Then
                                   UsersDict.Add(EkFunctions.ReadDbDate(r("last_edit_date")), "LastEditDate")
                                   UsersDict.Add(EkFunctions.FormatDisplayDate(UsersDict("LastEditDate"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
                               Else
                                   UsersDict.Add("", "LastEditDate")
                                   UsersDict.Add("", "DisplayLastEditDate")
                               End If
                               If (Not IsDBNull(r("accepted_terms"))) Then
                                   UsersDict.Add(CBool(r("accepted_terms")), "AcceptedTerms")
                               Else
                                   UsersDict.Add(False, "AcceptedTerms")
                               End If
                               UsersDict.Add(EkFunctions.ReadDbString(r("avatar")), "Avatar")
                               UsersDict.Add(EkFunctions.ReadDbString(r("address")), "Address")
                               UsersDict.Add(r("latitude"), "Latitude")
                               UsersDict.Add(r("longitude"), "Longitude")
                               ' Only the user name was passed in, so the preferences lookup uses
                               ' the user_id read from the row.
                               If (GetPreferences) Then
                                   PrefsDict = GetUsersPreferences(System.Convert.ToInt64(r("user_id")))
                               Else
                                   PrefsDict = New Microsoft.VisualBasic.Collection
                               End If
                               UsersDict.Add(PrefsDict, "Preferences")
                           End If
                       End Using
                   End Using
               End Using
           Catch ex As Exception
               ' Errors go through EkException.ThrowException, like GetUserByIDv2_6, rather than
               ' being logged and rethrown as in GetCommunityUserByID.
               Jallavik.Cms.EkException.ThrowException(ex)
           End Try

           Return UsersDict
       End Function


#End Region

End Class
