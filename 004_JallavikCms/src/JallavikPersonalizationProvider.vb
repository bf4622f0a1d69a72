' Stores and manages ASP.NET Web Parts personalization data in SQL Server by calling the
' aspnet_Personalization stored procedures. The overrides called by the framework first check
' their arguments with the Check helpers. The administration workers they call each open and close
' their own connection. The blob load, save and reset overrides instead open one connection and
' pass it to helpers that leave it open. The key under which a page blob is stored comes from
' GetPath, which can add chosen query-string values to the path, following a personalization
' manager control found on the page and cached in session. Every connection takes its connection
' string, and every stored procedure call takes its application name, from the m_refComAPI
' instance.
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Configuration.Provider
Imports System.Collections.Specialized
Imports System.Globalization
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls.WebParts
Imports Jallavik.Cms.Common

Partial Public Class JallavikPersonalizationProvider
    Inherits PersonalizationProvider

#Region "Member Variables"
    Private _SchemaVersionCheck As Integer

    ''' <summary>
    ''' Timeout in seconds applied by SetCommandTypeAndTimeout. The value -1 is the fallback given
    ''' in Initialize and leaves each SqlCommand at its own default timeout.
    ''' </summary>
    Private _commandTimeout As Integer
    ''' <summary>
    ''' Holds the applicationName config value for the length check in Initialize. The
    ''' ApplicationName property does not read this field; it goes through m_refComAPI instead.
    ''' </summary>
    Private _applicationName As String
    ''' <summary>
    ''' Source of the connection string and application name for every database call in this class,
    ''' created once per provider instance.
    ''' </summary>
    Private m_refComAPI As New CommonApi
    ''' <summary>
    ''' Sentinel meaning no inactivity filter. When a query date equals Date.MaxValue, the
    ''' InactiveSinceDate parameter is left without a value or left out, so no date is sent.
    ''' </summary>
    Private Shared DefaultInactiveSinceDate As Date = Date.MaxValue
#End Region

#Region "Properties"

    ''' <summary>
    ''' Reads and writes the application name held by m_refComAPI.RequestInformationRef. Every
    ''' stored procedure here receives it as ApplicationName to limit its rows to this application.
    ''' </summary>
    Public Overrides Property ApplicationName() As String
        Get
            Return m_refComAPI.RequestInformationRef.AppName
        End Get
        Set(ByVal Value As String)
            m_refComAPI.RequestInformationRef.AppName = Value
        End Set
    End Property

#End Region

#Region "Methods"
#Region "Private"
    ''' <summary>
    ''' Builds a typed input parameter for the blob helpers, whose parameter names carry the @
    ''' prefix, unlike the administration methods.
    ''' </summary>
    Private Function CreateParameter(ByVal name As String, ByVal dbType As SqlDbType, ByVal value As Object) As SqlParameter

        Dim p As SqlParameter = New SqlParameter(name, dbType)
        p.Value = value

        Return p
    End Function
    ''' <summary>
    ''' Pages through shared (all-users) state rows that match an optional path and returns one
    ''' SharedPersonalizationStateInfo per row. totalRecords gets the procedure's return value and
    ''' stays 0 if that value is not an Integer.
    ''' </summary>
    Private Function FindSharedState(ByVal path As String, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As PersonalizationStateInfoCollection

        Dim connection As SqlConnection = Nothing
        Dim reader As SqlDataReader = Nothing
        totalRecords = 0
        Try

            connection = New SqlConnection(m_refComAPI.RequestInformationRef.ConnectionString)
            connection.Open()

            Dim command As SqlCommand = New SqlCommand("dbo.aspnet_PersonalizationAdministration_FindState", connection)
            SetCommandTypeAndTimeout(command)
            Dim p As SqlParameter
            Dim paramReturnValue As SqlParameter
            With command.Parameters
                ' AllUsersScope = True selects shared rows in the same FindState procedure that
                ' FindUserState calls with False.
                p = .Add(New SqlParameter("AllUsersScope", SqlDbType.Bit))
                p.Value = True

                .AddWithValue("ApplicationName", ApplicationName)

                .AddWithValue("PageIndex", pageIndex)

                .AddWithValue("PageSize", pageSize)

                ' The procedure's RETURN value is copied into totalRecords once the reader has
                ' been closed, separately from the rows of the requested page.
                paramReturnValue = New SqlParameter("@ReturnValue", SqlDbType.Int)
                paramReturnValue.Direction = ParameterDirection.ReturnValue
                .Add(paramReturnValue)

                ' Path, UserName and InactiveSinceDate are added even when they get no value.
                ' SqlClient treats a parameter whose Value stays Nothing as not supplied.
                p = .Add("Path", SqlDbType.NVarChar)

                If (path IsNot Nothing) Then
                    p.Value = path
                End If

                p = .Add("UserName", SqlDbType.NVarChar)


                p = .Add("InactiveSinceDate", SqlDbType.DateTime)

            End With

            ' SequentialAccess requires columns to be read in ascending ordinal order, so the
            ' reads below must stay in column order 0 to 4.
            reader = command.ExecuteReader(CommandBehavior.SequentialAccess)
            Dim personalizeInfo As PersonalizationStateInfoCollection = New PersonalizationStateInfoCollection()

            If (reader IsNot Nothing) Then

                If (reader.HasRows) Then
                    While (reader.Read())
                        Dim _path As String = reader.GetString(0)
                        ' SpecifyKind only marks the stored time as UTC; it does not shift the
                        ' value.
                        Dim _lastUpdatedDate As Date = IIf(reader.IsDBNull(1), DateTime.MinValue, DateTime.SpecifyKind(reader.GetDateTime(1), DateTimeKind.Utc))
                        Dim _pageSettingSize As Integer = IIf(reader.IsDBNull(2), 0, (reader.GetInt32(2)))
                        Dim _count As Integer = IIf(reader.IsDBNull(3), 0, (reader.GetInt32(3)))
                        Dim _infoSize As Integer = IIf(reader.IsDBNull(4), 0, (reader.GetInt32(4)))
                        Dim userInfo As PersonalizationStateInfo = New SharedPersonalizationStateInfo(_path, _lastUpdatedDate, _pageSettingSize, _count, _infoSize)
                        personalizeInfo.Add(userInfo)
                    End While
                End If

                ' Output and return-value parameters are filled only once the reader is closed, so
                ' this Close must come before paramReturnValue is read below.
                reader.Close()
                reader = Nothing

            End If

            If (paramReturnValue.Value IsNot Nothing AndAlso TypeOf (paramReturnValue.Value) Is Integer) Then
                totalRecords = CInt(paramReturnValue.Value)
            End If
            Return personalizeInfo
        Catch
            Throw
        Finally

            ' The reader is still set here only when an exception left it open, because the normal
            ' path closes it and clears the variable.
            If (reader IsNot Nothing) Then
                reader.Close()
            End If
            If (connection IsNot Nothing) Then
                connection.Close()
                connection = Nothing
            End If

        End Try


    End Function
    ''' <summary>
    ''' Pages through per-user state filtered by optional path, username and inactivity date,
    ''' building one UserPersonalizationStateInfo per row. totalRecords comes from the return value,
    ''' as in FindSharedState.
    ''' </summary>
    Private Function FindUserState(ByVal path As String, ByVal inactiveSinceDate As Date, ByVal username As String, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As PersonalizationStateInfoCollection

        Dim connection As SqlConnection = Nothing
        Dim reader As SqlDataReader = Nothing
        totalRecords = 0
        Try

            connection = New SqlConnection(m_refComAPI.RequestInformationRef.ConnectionString)
            connection.Open()

            Dim command As SqlCommand = New SqlCommand("dbo.aspnet_PersonalizationAdministration_FindState", connection)
            SetCommandTypeAndTimeout(command)
            Dim p As SqlParameter
            Dim paramReturnValue As SqlParameter
            With command.Parameters
                p = .Add(New SqlParameter("AllUsersScope", SqlDbType.Bit))
                p.Value = False

                .AddWithValue("ApplicationName", ApplicationName)

                .AddWithValue("PageIndex", pageIndex)

                .AddWithValue("PageSize", pageSize)

                paramReturnValue = New SqlParameter("@ReturnValue", SqlDbType.Int)
                paramReturnValue.Direction = ParameterDirection.ReturnValue
                .Add(paramReturnValue)

                p = .Add("Path", SqlDbType.NVarChar)

                If (path IsNot Nothing) Then
                    p.Value = path
                End If

                p = .Add("UserName", SqlDbType.NVarChar)

                If (username IsNot Nothing) Then
                    p.Value = username
                End If

                p = .Add("InactiveSinceDate", SqlDbType.DateTime)

                ' The sentinel date means no inactivity filter, so the parameter is left without a
                ' value rather than sent as Date.MaxValue.
                If (inactiveSinceDate <> DefaultInactiveSinceDate) Then
                    p.Value = inactiveSinceDate
                End If

            End With

            reader = command.ExecuteReader(CommandBehavior.SequentialAccess)
            Dim personalizeInfo As PersonalizationStateInfoCollection = New PersonalizationStateInfoCollection()

            If (reader IsNot Nothing) Then

                If (reader.HasRows) Then
                    While (reader.Read())
                        ' Column order is path, last updated, size, user name, last activity.
                        ' Because of SequentialAccess these reads cannot be reordered.
                        Dim _path As String = reader.GetString(0)
                        Dim _lastUpdatedDate As Date = DateTime.SpecifyKind(reader.GetDateTime(1), DateTimeKind.Utc)
                        Dim _size As Integer = reader.GetInt32(2)
                        Dim _userName As String = reader.GetString(3)
                        Dim _lastActivityDate As Date = DateTime.SpecifyKind(reader.GetDateTime(4), DateTimeKind.Utc)
                        Dim userInfo As PersonalizationStateInfo = New UserPersonalizationStateInfo(_path, _lastUpdatedDate, _size, _userName, _lastActivityDate)
                        personalizeInfo.Add(userInfo)
                    End While
                End If

                reader.Close()
                reader = Nothing

            End If

            If (paramReturnValue.Value IsNot Nothing AndAlso TypeOf (paramReturnValue.Value) Is Integer) Then
                totalRecords = CInt(paramReturnValue.Value)
            End If
            Return personalizeInfo
        Catch
            Throw
        Finally

            If (reader IsNot Nothing) Then
                reader.Close()
            End If
            If (connection IsNot Nothing) Then
                connection.Close()
                connection = Nothing
            End If

        End Try

    End Function
    ''' <summary>
    ''' Counts shared state rows for an optional path through the Count output parameter. Returns 0
    ''' when the output is not an Integer.
    ''' </summary>
    Private Function GetCountOfSharedState(ByVal path As String) As Integer

        Dim connection As SqlConnection = Nothing
        Dim returnValue As Integer = 0

        Try
            connection = New SqlConnection(m_refComAPI.RequestInformationRef.ConnectionString)
            connection.Open()

            Dim command As SqlCommand = New SqlCommand("dbo.aspnet_PersonalizationAdministration_GetCountOfState", connection)
            SetCommandTypeAndTimeout(command)

            Dim p As SqlParameter
            With command.Parameters
                ' Count is added first so that Parameters(0) below refers to it. Adding another
                ' parameter ahead of it would make the count read the wrong value.
                p = .Add(New SqlParameter("Count", SqlDbType.Int))
                p.Direction = ParameterDirection.Output

                p = .Add(New SqlParameter("AllUsersScope", SqlDbType.Bit))
                p.Value = True

                .AddWithValue("ApplicationName", ApplicationName)

                p = .Add("Path", SqlDbType.NVarChar)

                If (path IsNot Nothing) Then
                    p.Value = path
                End If

                p = .Add("UserName", SqlDbType.NVarChar)

                p = .Add("InactiveSinceDate", SqlDbType.DateTime)
            End With

            command.ExecuteNonQuery()

            p = command.Parameters(0)

            If (p IsNot Nothing AndAlso p.Value IsNot Nothing AndAlso TypeOf (p.Value) Is Integer) Then
                returnValue = CInt(p.Value)
            End If
        Catch
            Throw
        Finally
            If (connection IsNot Nothing) Then
                connection.Close()
                connection = Nothing
            End If
        End Try

        Return returnValue

    End Function
    ''' <summary>
    ''' Counts per-user state rows with the same optional path, username and inactivity filters as
    ''' FindUserState, reading the Count output at index 0.
    ''' </summary>
    Private Function GetCountOfUserState(ByVal path As String, ByVal inactiveSinceDate As Date, ByVal username As String) As Integer

        Dim connection As SqlConnection = Nothing
        Dim returnValue As Integer = 0

        Try
            connection = New SqlConnection(m_refComAPI.RequestInformationRef.ConnectionString)
            connection.Open()

            Dim command As SqlCommand = New SqlCommand("dbo.aspnet_PersonalizationAdministration_GetCountOfState", connection)
            SetCommandTypeAndTimeout(command)

            Dim p As SqlParameter
            With command.Parameters
                p = .Add(New SqlParameter("Count", SqlDbType.Int))
                p.Direction = ParameterDirection.Output

                p = .Add(New SqlParameter("AllUsersScope", SqlDbType.Bit))
                p.Value = False

                .AddWithValue("ApplicationName", ApplicationName)

                p = .Add("Path", SqlDbType.NVarChar)

                If (path IsNot Nothing) Then
                    p.Value = path
                End If

                p = .Add("UserName", SqlDbType.NVarChar)

                If (username IsNot Nothing) Then
                    p.Value = username
                End If

                p = .Add("InactiveSinceDate", SqlDbType.DateTime)

                If (inactiveSinceDate <> DefaultInactiveSinceDate) Then
                    p.Value = inactiveSinceDate
                End If
            End With

            command.ExecuteNonQuery()

            p = command.Parameters(0)

            If (p IsNot Nothing AndAlso p.Value IsNot Nothing AndAlso TypeOf (p.Value) Is Integer) Then
                returnValue = CInt(p.Value)
            End If
        Catch
            Throw
        Finally
            If (connection IsNot Nothing) Then
                connection.Close()
                connection = Nothing
            End If
        End Try

        Return returnValue

    End Function
    ''' <summary>
    ''' Reads one page-settings blob on a connection the caller opened and still owns. A Nothing
    ''' userName selects the all-users procedure; any other value selects the per-user one, which
    ''' also receives the current UTC time. Returns Nothing when no row comes back.
    ''' </summary>
    Private Function LoadPersonalizationBlob(ByVal connection As SqlConnection, ByVal path As String, ByVal userName As String) As Byte()

        Dim command As SqlCommand
        If (userName IsNot Nothing) Then
            command = New SqlCommand("dbo.aspnet_PersonalizationPerUser_GetPageSettings", connection)
        Else
            command = New SqlCommand("dbo.aspnet_PersonalizationAllUsers_GetPageSettings", connection)
        End If

        SetCommandTypeAndTimeout(command)

        command.Parameters.Add(CreateParameter("@ApplicationName", SqlDbType.NVarChar, ApplicationName))
        command.Parameters.Add(CreateParameter("@Path", SqlDbType.NVarChar, path))

        If (userName IsNot Nothing) Then
            command.Parameters.Add(CreateParameter("@UserName", SqlDbType.NVarChar, userName))
            command.Parameters.Add(CreateParameter("@CurrentTimeUtc", SqlDbType.DateTime, Date.UtcNow))
        End If

        Dim reader As SqlDataReader = Nothing
        Try
            reader = command.ExecuteReader(CommandBehavior.SingleRow)

            If (reader.Read()) Then
                ' GetBytes with a Nothing buffer returns the field's total length. For a 300-byte
                ' blob, dataSize is 300, the array spans indices 0 to 299, and the second call
                ' copies all 300 bytes.
                Dim dataSize As Integer = CInt(reader.GetBytes(0, 0, Nothing, 0, 0))
                Dim data As Byte() = New Byte(dataSize - 1) {}
                reader.GetBytes(0, 0, data, 0, dataSize)
                Return data
            End If
        Finally
            ' Only the reader is closed here. The connection stays open for the caller's next
            ' call, such as the user blob load that follows the shared one.
            If reader IsNot Nothing Then reader.Close()
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Deletes the stored blob for one path: for the given user, or the shared copy when userName
    ''' is Nothing. The caller owns and closes the connection.
    ''' </summary>
    Private Sub ResetPersonalizationState(ByVal connection As SqlConnection, ByVal path As String, ByVal userName As String)

        Dim command As SqlCommand
        If (userName IsNot Nothing) Then
            command = New SqlCommand("dbo.aspnet_PersonalizationPerUser_ResetPageSettings", connection)
        Else
            command = New SqlCommand("dbo.aspnet_PersonalizationAllUsers_ResetPageSettings", connection)
        End If

        SetCommandTypeAndTimeout(command)

        command.Parameters.Add(CreateParameter("@ApplicationName", SqlDbType.NVarChar, ApplicationName))
        command.Parameters.Add(CreateParameter("@Path", SqlDbType.NVarChar, path))

        If (userName IsNot Nothing) Then
            command.Parameters.Add(CreateParameter("@UserName", SqlDbType.NVarChar, userName))
            command.Parameters.Add(CreateParameter("@CurrentTimeUtc", SqlDbType.DateTime, Date.UtcNow))
        End If

        command.ExecuteNonQuery()

    End Sub

    ''' <summary>
    ''' Deletes all state of one scope for the application and returns the Count output.
    ''' AllUsersScope is True for Shared and False for User.
    ''' </summary>
    Private Function ResetAllState(ByVal scope As PersonalizationScope) As Integer

        Dim connection As SqlConnection = Nothing
        Dim returnValue As Integer = 0

        Try
            connection = New SqlConnection(m_refComAPI.RequestInformationRef.ConnectionString)
            connection.Open()

            Dim command As SqlCommand = New SqlCommand("dbo.aspnet_PersonalizationAdministration_DeleteAllState", connection)
            SetCommandTypeAndTimeout(command)

            Dim p As SqlParameter
            With command.Parameters
                p = .Add(New SqlParameter("AllUsersScope", SqlDbType.Bit))
                p.Value = (scope = PersonalizationScope.Shared)

                .AddWithValue("ApplicationName", ApplicationName)
                p = .Add(New SqlParameter("Count", SqlDbType.Int))
                p.Direction = ParameterDirection.Output
            End With

            command.ExecuteNonQuery()

            ' Count is the third parameter added, after AllUsersScope and ApplicationName, hence
            ' index 2. The order of the Add calls above must not change.
            p = command.Parameters(2)

            If (p IsNot Nothing AndAlso p.Value IsNot Nothing AndAlso TypeOf (p.Value) Is Integer) Then
                returnValue = CInt(p.Value)
            End If
        Catch
            Throw
        Finally
            If (connection IsNot Nothing) Then
                connection.Close()
                connection = Nothing
            End If
        End Try

        Return returnValue

    End Function
    ''' <summary>
    ''' Writes a page-settings blob for the path, per user or shared according to userName, stamped
    ''' with the current UTC time. state must not be Nothing, because its Length sets the size of
    ''' the VarBinary parameter.
    ''' </summary>
    Private Sub SavePersonalizationState(ByVal connection As SqlConnection, ByVal path As String, ByVal userName As String, ByVal state As Byte())

        Dim command As SqlCommand
        If (userName IsNot Nothing) Then
            command = New SqlCommand("dbo.aspnet_PersonalizationPerUser_SetPageSettings", connection)
        Else
            command = New SqlCommand("dbo.aspnet_PersonalizationAllUsers_SetPageSettings", connection)
        End If

        SetCommandTypeAndTimeout(command)

        command.Parameters.Add(CreateParameter("@ApplicationName", SqlDbType.NVarChar, ApplicationName))
        command.Parameters.Add(CreateParameter("@Path", SqlDbType.NVarChar, path))
        command.Parameters.Add(CreateParameter("@CurrentTimeUtc", SqlDbType.DateTime, Date.UtcNow))

        Dim p As SqlParameter
        p = New SqlParameter("@PageSettings", SqlDbType.VarBinary, state.Length)
        p.Value = state
        command.Parameters.Add(p)

        If (userName IsNot Nothing) Then
            command.Parameters.Add(CreateParameter("@UserName", SqlDbType.NVarChar, userName))
        End If


        command.ExecuteNonQuery()

    End Sub
    ''' <summary>
    ''' Every stored procedure call in this class goes through here. The timeout is overridden only
    ''' when Initialize stored a value other than -1.
    ''' </summary>
    Private Sub SetCommandTypeAndTimeout(ByVal command As SqlCommand)
        command.CommandType = CommandType.StoredProcedure
        If (Me._commandTimeout <> -1) Then
            command.CommandTimeout = Me._commandTimeout
        End If
    End Sub

#Region "From Personalization Admin Class for Methods related to checkstring and length and such"
    ''' <summary>
    ''' Shorthand overloads: throwIfNull defaults to True, and lengthToCheck defaults to -1, which
    ''' turns off the length limit.
    ''' </summary>
    Friend Shared Function CheckAndTrimString(ByVal paramValue As String, ByVal paramName As String) As String
        Return CheckAndTrimString(paramValue, paramName, True)
    End Function
    Friend Shared Function CheckAndTrimString(ByVal paramValue As String, ByVal paramName As String, ByVal throwIfNull As Boolean) As String
        Return CheckAndTrimString(paramValue, paramName, throwIfNull, -1)
    End Function
    ''' <summary>
    ''' Returns the trimmed value, or Nothing for Nothing input when throwIfNull is False. Blank
    ''' input always throws, even when nulls are allowed. The length limit applies to the trimmed
    ''' text: with lengthToCheck 5, "  abc  " passes as "abc" while "abcdef" throws.
    ''' </summary>
    Friend Shared Function CheckAndTrimString(ByVal paramValue As String, ByVal paramName As String, ByVal throwIfNull As Boolean, ByVal lengthToCheck As Integer) As String
        If (paramValue Is Nothing) Then
            If (throwIfNull) Then
                Throw New ArgumentNullException(paramName)
            End If
            Return Nothing
        End If
        Dim trimmedParamValue As String = paramValue.Trim()
        If (trimmedParamValue.Length = 0) Then
            Throw New ArgumentException([String].Format("Input parameter '{0}' cannot be an empty string.", paramName))
        End If
        If (lengthToCheck > -1 AndAlso trimmedParamValue.Length > lengthToCheck) Then
            Throw New ArgumentException([String].Format("Trimmed string value '{0}' of input parameter '{1}' cannot exceed character length {2}.", paramValue, paramName, lengthToCheck.ToString(CultureInfo.InvariantCulture)))
        End If
        Return trimmedParamValue
    End Function

    ''' <summary>
    ''' Rejects negative indexes and page sizes below 1, then checks the index of the last row of
    ''' the requested page. For example, pageIndex 2 and pageSize 10 give 2*10+10-1 = 29.
    ''' </summary>
    Private Sub CheckPageIndexAndSize(ByVal pageIndex As Integer, ByVal pageSize As Integer)
        If (pageIndex < 0) Then
            Throw New ArgumentException([String].Format("Input parameter '{0}' must be greater than or equal to {1}.", "pageIndex", "0"))
        End If
        If (pageSize < 1) Then
            Throw New ArgumentException([String].Format("Input parameter '{0}' must be greater than or equal to {1}.", "pageSize", "1"))
        End If
        Dim maxIndex As Long = (pageIndex * pageSize + pageSize) - 1
        If (maxIndex > Int32.MaxValue) Then
            Throw New ArgumentException("The combination of pageIndex and pageSize cannot exceed the maximum value of System.Int32.")
        End If
    End Sub

    ''' <summary>
    ''' Accepts only values from User through Shared, so an integer cast to the enum outside that
    ''' range is refused.
    ''' </summary>
    Private Sub CheckPersonalizationScope(ByVal scope As PersonalizationScope)
        If (scope < PersonalizationScope.User Or scope > PersonalizationScope.Shared) Then
            Throw New ArgumentOutOfRangeException("scope")
        End If
    End Sub

    ''' <summary>
    ''' Any usernames array is refused when the scope is Shared, even one whose entries are all
    ''' valid.
    ''' </summary>
    Private Sub CheckUsernamesInSharedScope(ByVal usernames As String())
        If (usernames IsNot Nothing) Then
            Throw New ArgumentException([String].Format("Input parameter '{0}' cannot be provided when '{1}' is set to '{2}'.", "usernames", "scope", PersonalizationScope.Shared.ToString()))
        End If
    End Sub

    ''' <summary>
    ''' Checks every entry and returns trimmed values without changing the caller's array. A copy is
    ''' made only at the first entry that trimming changes, and the earlier entries are copied into
    ''' it. For example, {"a", " b ", "c"} yields a new array {"a", "b", "c"}, while {"a", "b"}
    ''' returns the same array instance. A Nothing array returns Nothing when that is allowed; an
    ''' empty array always throws.
    ''' </summary>
    Private Function CheckAndTrimNonEmptyStringEntries(ByVal array As String(), ByVal paramName As String, ByVal throwIfArrayIsNull As Boolean, ByVal checkCommas As Boolean, ByVal lengthToCheck As Integer) As String()
        If (array Is Nothing) Then
            If (throwIfArrayIsNull) Then
                Throw New ArgumentNullException(paramName)
            End If
            Return Nothing
        End If
        If (array.Length = 0) Then
            Throw New ArgumentException([String].Format("Input parameter '{0}' cannot be an empty collection.", paramName))
        End If
        Dim returnValue As String() = Nothing

        Dim i As Integer = 0
        While i <= array.Length - 1
            Dim entry As String = array(i)
            Dim trimmedEntry As String = IIf((entry Is Nothing), Nothing, entry.Trim())
            ' Entries made only of whitespace trim to an empty string and are rejected here.
            If [String].IsNullOrEmpty(trimmedEntry) Then
                Throw New ArgumentException([String].Format("Input parameter '{0}' cannot contain null or empty string entries.", paramName))
            End If
            ' Commas are checked only when checkCommas is set. ResetState sets it for usernames
            ' but not for paths.
            If checkCommas And (trimmedEntry.IndexOf(",") <> -1) Then
                Throw New ArgumentException([String].Format("Input parameter '{0}' cannot have comma in string value '{1}'.", paramName, entry))
            End If
            If lengthToCheck > -1 And trimmedEntry.Length > lengthToCheck Then
                Throw New ArgumentException([String].Format("Trimmed entry value '{0}' of input parameter '{1}' cannot exceed character length {2}.", entry, paramName, lengthToCheck.ToString(CultureInfo.CurrentCulture)))
            End If
            ' The lengths differ only when Trim removed characters. From that entry on, every
            ' entry, changed or not, is written into the copy.
            If entry.Length <> trimmedEntry.Length Then
                If returnValue Is Nothing Then
                    returnValue = New String(array.Length - 1) {}
                    System.Array.Copy(array, returnValue, i)
                End If
            End If
            If Not returnValue Is Nothing Then
                returnValue(i) = trimmedEntry
            End If
            i += 1
        End While

        Return IIf(Not returnValue Is Nothing, returnValue, array)

    End Function

    ''' <summary>
    ''' A reset by username takes at most one path, since pResetUserState applies only the first
    ''' path to every user. For example, usernames {"u1"} with paths {"/a", "/b"} throws, while a
    ''' single path, or no usernames, passes.
    ''' </summary>
    Private Sub CheckOnlyOnePathWithUsers(ByVal paths As String(), ByVal usernames As String())
        If Not (usernames Is Nothing) AndAlso usernames.Length > 0 AndAlso Not (paths Is Nothing) AndAlso paths.Length > 1 Then
            Throw New ArgumentException([String].Format("Input parameter '{0}' cannot contain more than one entry when '{1}' contains some entries.", "paths", "usernames"))
        End If
    End Sub

    ''' <summary>
    ''' Works out the key under which blobs are stored. Without a WebPartManager, it uses the
    ''' request's file path with m_refComAPI.SitePath replaced by "~/". With one, the UrlCompareMode
    ''' of the personalization manager found on the page chooses between the file path, the full
    ''' path and query, or the file path plus selected query-string keys.
    ''' </summary>
    Private Function GetPath(ByVal webPartManager As WebPartManager) As String
        Dim path As String = ""

        If webPartManager Is Nothing Then
            If EkFunctions.IsContextValid() Then
                path = HttpContext.Current.Request.FilePath.ToString()
            End If
            ' Replace swaps every occurrence of SitePath. With SitePath "/site/",
            ' "/site/default.aspx" becomes "~/default.aspx".
            If m_refComAPI.SitePath IsNot Nothing Then
                path = path.Replace(m_refComAPI.SitePath, "~/")
            End If
            If path.LastIndexOf("?") = path.Length Then
                path.Replace("?", "")
            End If
        Else
            Dim startFlashPathGeneratingObj As Object = Nothing


            ' we are using late binding because
            ' this component does not reference the
            ' right assembly (Jallavik.Cms.Controls.PersonalizationManager)
            ' the casting does not work. We could reference this
            ' but then we will have 2 copies which would require a change
            ' in many files. That could cause a conflict with an upgrade.
            startFlashPathGeneratingObj = Me.GetJallavikPersonalizeManager(webPartManager)
            ' UrlCompareMode is read by late binding, so a missing member fails only at run time.
            ' An empty mode falls through to the plain file path below.
            If Not (startFlashPathGeneratingObj Is Nothing) AndAlso Not (startFlashPathGeneratingObj.UrlCompareMode.ToString().Trim() = "") Then

                ' The comparison ignores case through ToLower, so "PathAndQuery" and
                ' "pathandquery" both use the full URL path and query.
                If startFlashPathGeneratingObj.UrlCompareMode.ToString().ToLower() = "pathandquery" Then
                    path = webPartManager.Page.Request.Url.PathAndQuery.ToString()
                ElseIf (startFlashPathGeneratingObj.UrlCompareMode.ToLower <> "path" AndAlso startFlashPathGeneratingObj.UrlCompareMode.ToLower.Trim <> "") Then
                    Dim qs As String = startFlashPathGeneratingObj.UrlCompareMode.ToString()
                    Dim qsarry() As String = qs.Split(",")
                    Dim result As StringBuilder = New StringBuilder

                    ' Keys are used exactly as split, so spaces around commas become part of the
                    ' key. A key missing from the query string adds "key=" with no value.
                    For Each item As String In qsarry

                        result.Append("&")
                        result.Append(item)
                        result.Append("=")
                        If EkFunctions.IsContextValid() Then
                            result.Append(HttpContext.Current.Request.QueryString(item))
                        End If
                    Next
                    If EkFunctions.IsContextValid() Then
                        ' Only the first "&" becomes "?". With mode "id,lang", file path "/a.aspx"
                        ' and query id=5&lang=en, the builder holds "&id=5&lang=en" and path
                        ' becomes "/a.aspx?id=5&lang=en".
                        path = HttpContext.Current.Request.FilePath.ToString() & Replace(result.ToString(), "&", "?", 1, 1)
                    End If
                Else
                    If EkFunctions.IsContextValid() Then
                        path = HttpContext.Current.Request.FilePath.ToString()
                    End If
                End If

            Else
                If EkFunctions.IsContextValid() Then
                    path = HttpContext.Current.Request.FilePath.ToString()
                End If
            End If

        End If

        Return path
    End Function

    ''' <summary>
    ''' Depth-first, pre-order search that matches controls by their full type-name string rather
    ''' than by type, so no reference to that control's assembly is needed. Returns the starting
    ''' control itself when it matches; otherwise it returns the first match among its descendants,
    ''' or Nothing.
    ''' </summary>
    Public Shared Function FindControl(Of T As Control)(ByVal startingControl As Control) As T
        Dim subControl As Control = startingControl
        If startingControl.GetType().FullName = "Jallavik.Cms.Controls.PersonalizationManager" Then
            Return CType(subControl, T)
        End If
        For Each ctl As Control In startingControl.Controls
            subControl = FindControl(Of Control)(ctl)
            If subControl IsNot Nothing Then
                Return CType(subControl, T)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the page's personalization manager. On first load it searches the page and stores the
    ''' result, possibly Nothing, in session under "ekPersonalize_Manager". On postback it takes the
    ''' session copy and searches the page again only when that copy is missing.
    ''' </summary>
    Public Function GetJallavikPersonalizeManager(ByVal webPartManager As webPartManager) As Object
        Dim startFlashPathGeneratingObj As Object = Nothing
        If webPartManager.Page.IsPostBack Then
            If EkFunctions.IsContextValid() AndAlso Not (HttpContext.Current.Session("ekPersonalize_Manager") Is Nothing) Then
                startFlashPathGeneratingObj = HttpContext.Current.Session("ekPersonalize_Manager")
            End If
            If startFlashPathGeneratingObj Is Nothing Then
                startFlashPathGeneratingObj = Me.FindControl(Of Control)(webPartManager.Page)
            End If
        Else
            startFlashPathGeneratingObj = Me.FindControl(Of Control)(webPartManager.Page)
            If EkFunctions.IsContextValid() Then
                HttpContext.Current.Session("ekPersonalize_Manager") = startFlashPathGeneratingObj
            End If
        End If
        Return startFlashPathGeneratingObj

    End Function

#End Region
#End Region

#Region "Mixed"

    ''' <summary>
    ''' Chooses how pResetUserState binds its parameters: one call filtered by inactivity date and
    ''' an optional path, one call per path, or one call per username under a single optional path.
    ''' </summary>
    Private Enum ResetUserStateMode
        PerInactiveDate
        PerPaths
        PerUsers
    End Enum

    ''' <summary>
    ''' Deletes shared state for each given path and returns the sum of the Count outputs. A Nothing
    ''' paths array deletes all shared state through ResetAllState.
    ''' </summary>
    Private Function ResetSharedState(ByVal paths As String()) As Integer

        Dim returnValue As Integer = 0
        If (paths Is Nothing) Then
            returnValue = ResetAllState(PersonalizationScope.Shared)

            Return returnValue
        End If

        Dim tc As SqlCommand = Nothing
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing

        Try
            Dim beganTransaction As Boolean = False

            Try
                connection = New SqlConnection(m_refComAPI.RequestInformationRef.ConnectionString)
                connection.Open()

                Dim innerCommand As SqlCommand = New SqlCommand("dbo.aspnet_PersonalizationAdministration_ResetSharedState", connection)
                SetCommandTypeAndTimeout(innerCommand)


                Dim p As SqlParameter
                Dim parameters As SqlParameterCollection = innerCommand.Parameters

                p = parameters.Add(New SqlParameter("Count", SqlDbType.Int))
                p.Direction = ParameterDirection.Output

                parameters.AddWithValue("ApplicationName", ApplicationName)

                p = parameters.Add("Path", SqlDbType.NVarChar)

                Dim currentPath As String
                ' One command is reused for every path, with only its Path value changing. The
                ' counts add up, so paths that delete 1, 0 and 2 rows return 3.
                For Each currentPath In paths

                    ' A transaction is started with plain T-SQL on the same connection only when
                    ' there is more than one path, so a failure part way through undoes the
                    ' earlier deletes. A single path runs without one.
                    If (Not beganTransaction AndAlso paths.Length > 1) Then

                        tc = New SqlCommand("BEGIN TRANSACTION", connection)
                        tc.ExecuteNonQuery()

                        beganTransaction = True

                    End If


                    p.Value = currentPath

                    innerCommand.ExecuteNonQuery()

                    Dim retVal As SqlParameter
                    retVal = innerCommand.Parameters(0)

                    If Not retVal Is Nothing AndAlso Not retVal.Value Is Nothing AndAlso TypeOf (retVal.Value) Is Integer Then
                        returnValue += CInt(retVal.Value)
                    End If
                Next
                If (beganTransaction = True) Then
                    tc = New SqlCommand("COMMIT TRANSACTION", connection)
                    tc.ExecuteNonQuery()
                    beganTransaction = False
                End If
            Catch

                ' Rolls back any open transaction before rethrowing. The connection is then closed
                ' in Finally.
                If (beganTransaction = True) Then
                    tc = New SqlCommand("ROLLBACK TRANSACTION", connection)
                    tc.ExecuteNonQuery()
                    beganTransaction = False
                End If
                Throw
            Finally


                If (connection IsNot Nothing) Then
                    connection.Close()
                    connection = Nothing
                End If

            End Try
        Catch
            Throw
        End Try

        Return returnValue

    End Function

    ''' <summary>
    ''' Chooses the reset strategy. Neither paths nor usernames deletes all user-scope state; paths
    ''' alone resets per path; usernames, with at most one path as ResetState checks, resets per
    ''' user.
    ''' </summary>
    Private Function pResetUserState(ByVal paths As String(), ByVal usernames As String()) As Integer

        Dim returnValue As Integer = 0
        Dim hasPaths As Boolean = Not (paths Is Nothing OrElse paths.Length = 0)
        Dim hasUsernames As Boolean = Not (usernames Is Nothing OrElse usernames.Length = 0)

        If (Not hasPaths AndAlso Not hasUsernames) Then
            returnValue = ResetAllState(PersonalizationScope.User)
        ElseIf (Not hasUsernames) Then
            returnValue = pResetUserState(ResetUserStateMode.PerPaths, DefaultInactiveSinceDate, paths, usernames)
        Else
            returnValue = pResetUserState(ResetUserStateMode.PerUsers, DefaultInactiveSinceDate, paths, usernames)
        End If

        Return returnValue

    End Function

    ''' <summary>
    ''' Runs dbo.aspnet_PersonalizationAdministration_ResetUserState according to mode on one
    ''' connection. Returns the total of the Count outputs, read from parameter index 0 after each
    ''' call.
    ''' </summary>
    Private Function pResetUserState(ByVal mode As ResetUserStateMode, ByVal userInactiveSinceDate As Date, ByVal paths As String(), ByVal usernames As String()) As Integer

        Dim tc As SqlCommand = Nothing
        Dim connection As SqlConnection = Nothing
        Dim returnValue As Integer = 0

        Try
            Dim beganTransaction As Boolean = False

            Try
                connection = New SqlConnection(m_refComAPI.RequestInformationRef.ConnectionString)
                connection.Open()

                Dim innerCommand As SqlCommand = New SqlCommand("dbo.aspnet_PersonalizationAdministration_ResetUserState", connection)
                SetCommandTypeAndTimeout(innerCommand)

                Dim firstPath As String
                Dim p As SqlParameter
                Dim parameters As SqlParameterCollection = innerCommand.Parameters

                p = parameters.Add(New SqlParameter("Count", SqlDbType.Int))
                p.Direction = ParameterDirection.Output

                parameters.AddWithValue("ApplicationName", ApplicationName)

                ' Only the first path is used by the PerInactiveDate and PerUsers modes; PerPaths
                ' goes through all of them.
                firstPath = If(paths IsNot Nothing AndAlso paths.Length > 0, paths(0), Nothing)

                ' A single call, so no transaction is needed. InactiveSinceDate and Path are added
                ' only when set, and are left out of the call otherwise.
                If (mode = ResetUserStateMode.PerInactiveDate) Then

                    If (userInactiveSinceDate <> DefaultInactiveSinceDate) Then
                        p = parameters.Add("InactiveSinceDate", SqlDbType.DateTime)
                        p.Value = userInactiveSinceDate
                    End If

                    If (firstPath IsNot Nothing) Then
                        parameters.AddWithValue("Path", firstPath)
                    End If

                    innerCommand.ExecuteNonQuery()

                    Dim retVal As SqlParameter = innerCommand.Parameters(0)

                    If Not retVal Is Nothing AndAlso Not retVal.Value Is Nothing AndAlso TypeOf (retVal.Value) Is Integer Then
                        returnValue = CInt(retVal.Value)
                    End If

                ElseIf (mode = ResetUserStateMode.PerPaths) Then

                    p = parameters.Add("Path", SqlDbType.NVarChar)

                    Dim currentPath As String
                    ' Follows the same pattern as ResetSharedState: a transaction spans the loop
                    ' only when more than one path is given, and the counts add up.
                    For Each currentPath In paths

                        If (Not beganTransaction AndAlso paths.Length > 1) Then

                            tc = New SqlCommand("BEGIN TRANSACTION", connection)
                            tc.ExecuteNonQuery()

                            beganTransaction = True

                        End If

                        p.Value = currentPath

                        innerCommand.ExecuteNonQuery()

                        Dim retVal As SqlParameter
                        retVal = innerCommand.Parameters(0)

                        If Not retVal Is Nothing AndAlso Not retVal.Value Is Nothing AndAlso TypeOf (retVal.Value) Is Integer Then
                            returnValue += CInt(retVal.Value)
                        End If
                    Next

                Else

                    ' Path stays fixed at the first path, when one exists, while UserName changes
                    ' on each pass, so every listed user is reset under the same path filter.
                    If (firstPath IsNot Nothing) Then
                        parameters.AddWithValue("Path", firstPath)
                    End If

                    p = parameters.Add("UserName", SqlDbType.NVarChar)

                    Dim currentUserName As String
                    ' With more than one username, the deletes share a transaction. For usernames
                    ' {"u1", "u2"} removing 2 and 1 rows, the method returns 3.
                    For Each currentUserName In usernames

                        If (Not beganTransaction AndAlso usernames.Length > 1) Then

                            tc = New SqlCommand("BEGIN TRANSACTION", connection)
                            tc.ExecuteNonQuery()

                            beganTransaction = True

                        End If

                        p.Value = currentUserName

                        innerCommand.ExecuteNonQuery()

                        Dim retVal As SqlParameter
                        retVal = innerCommand.Parameters(0)

                        If Not retVal Is Nothing AndAlso Not retVal.Value Is Nothing AndAlso TypeOf (retVal.Value) Is Integer Then
                            returnValue += CInt(retVal.Value)
                        End If
                    Next

                End If

                ' Commits only when a loop opened a transaction; the single PerInactiveDate call
                ' never opens one.
                If (beganTransaction = True) Then
                    tc = New SqlCommand("COMMIT TRANSACTION", connection)
                    tc.ExecuteNonQuery()
                    beganTransaction = False
                End If
            Catch

                If (beganTransaction = True) Then
                    tc = New SqlCommand("ROLLBACK TRANSACTION", connection)
                    tc.ExecuteNonQuery()
                    beganTransaction = False
                End If
                Throw
            Finally

                If (connection IsNot Nothing) Then
                    connection.Close()
                    connection = Nothing
                End If

            End Try
        Catch
            Throw
        End Try

        Return returnValue

    End Function


#End Region

#Region "Overridden"

    ''' <summary>
    ''' Checks scope and paging, and trims the query's strings: Nothing is allowed, blank text is
    ''' rejected, and length is limited to maxStringLength. It then hands off the work: shared scope
    ''' filters by path only, and user scope also filters by username and inactivity date.
    ''' </summary>
    Public Overrides Function FindState(ByVal scope As System.Web.UI.WebControls.WebParts.PersonalizationScope, ByVal query As System.Web.UI.WebControls.WebParts.PersonalizationStateQuery, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As System.Web.UI.WebControls.WebParts.PersonalizationStateInfoCollection
        CheckPersonalizationScope(scope)
        CheckPageIndexAndSize(pageIndex, pageSize)

        Dim path As String
        If scope = PersonalizationScope.Shared Then

            path = Nothing
            If Not (query Is Nothing) Then
                path = CheckAndTrimString(query.PathToMatch, "query.PathToMatch", False, maxStringLength)
            End If

            Return FindSharedState(path, pageIndex, pageSize, totalRecords)
        Else
            Dim userName As String

            path = Nothing
            ' Without a query, the sentinel date is passed, so FindUserState sends no inactivity
            ' filter.
            Dim dateBefore As Date = DefaultInactiveSinceDate
            userName = Nothing

            If Not (query Is Nothing) Then
                path = CheckAndTrimString(query.PathToMatch, "query.PathToMatch", False, maxStringLength)
                dateBefore = query.UserInactiveSinceDate
                userName = CheckAndTrimString(query.UsernameToMatch, "query.UsernameToMatch", False, maxStringLength)
            End If

            Return FindUserState(path, dateBefore, userName, pageIndex, pageSize, totalRecords)

        End If

    End Function

    ''' <summary>
    ''' Uses the same checks and scope split as FindState, without paging, and hands off to the
    ''' count workers.
    ''' </summary>
    Public Overrides Function GetCountOfState(ByVal scope As PersonalizationScope, ByVal query As PersonalizationStateQuery) As Integer
        CheckPersonalizationScope(scope)

        Dim path As String
        If scope = PersonalizationScope.Shared Then

            path = Nothing
            If Not (query Is Nothing) Then
                path = CheckAndTrimString(query.PathToMatch, "query.PathToMatch", False, maxStringLength)
            End If

            Return GetCountOfSharedState(path)
        Else
            path = Nothing
            Dim dateBefore As Date = DefaultInactiveSinceDate
            Dim userName As String = Nothing

            If Not (query Is Nothing) Then
                path = CheckAndTrimString(query.PathToMatch, "query.PathToMatch", False, maxStringLength)
                dateBefore = query.UserInactiveSinceDate
                userName = CheckAndTrimString(query.UsernameToMatch, "query.UsernameToMatch", False, maxStringLength)
            End If

            Return GetCountOfUserState(path, dateBefore, userName)

        End If

    End Function

    ''' <summary>
    ''' Applies the provider configuration. Each recognised attribute is removed after it is read,
    ''' so any key still left at the end is reported as invalid. For example, an extra "foo"
    ''' attribute throws an error that names "foo" and this provider.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal name As String, ByVal configSettings As NameValueCollection)

        If (configSettings Is Nothing) Then
            Throw New ArgumentNullException("configSettings")
        End If

        ' An empty name gets a default before the base call, because ProviderBase.Initialize
        ' rejects an empty name.
        If [String].IsNullOrEmpty(name) Then
            name = "SqlPersonalizationProvider"
        End If

        ' A default description is put into the collection before MyBase.Initialize, which reads
        ' the description from it.
        If [String].IsNullOrEmpty(configSettings("description")) Then
            configSettings.Remove("description")
            configSettings.Add("description", "Personalization provider that stores data in a SQL Server database.")
        End If

        MyBase.Initialize(name, configSettings)

        Me._SchemaVersionCheck = 0

        Me._applicationName = configSettings("applicationName")


        If (_applicationName IsNot Nothing) Then

            configSettings.Remove("applicationName")

            ' The limit is maxStringLength characters, the same limit applied to query strings and
            ' paths.
            If (_applicationName.Length > maxStringLength) Then
                Throw New ProviderException([String].Format("The ApplicationName cannot exceed character length {0}.", maxStringLength.ToString(CultureInfo.CurrentCulture)))
            End If
        End If


        Dim connectionStringName As String = configSettings("connectionStringName")
        ' connectionStringName must be present and non-empty, but the connection string actually
        ' used comes from m_refComAPI.RequestInformationRef. When that string is empty, the error
        ' names its settings entry.
        If [String].IsNullOrEmpty(connectionStringName) Then
            Throw New ProviderException("The connectionStringName attribute must be specified when registering a personalization provider.")
        End If

        configSettings.Remove("connectionStringName")

        Dim connectionString As String = m_refComAPI.RequestInformationRef.ConnectionString
        If [String].IsNullOrEmpty(connectionString) Then
            Throw New ProviderException([String].Format("The specified connectionStringName, '{0}', was not registered.", m_refComAPI.RequestInformationRef.ConnectionStringSettings.Name.ToString()))
        End If
        Me._connectionString = connectionString

        ' -1 is passed to EkFunctions.ReadDbWholeNumber as the fallback value. When -1 results,
        ' SetCommandTypeAndTimeout leaves command timeouts unchanged.
        Me._commandTimeout = EkFunctions.ReadDbWholeNumber(configSettings("commandTimeout"), -1)
        configSettings.Remove("commandTimeout")

        ' Throw exception if unrecognized attribute present
        If configSettings.Count > 0 Then
            Dim attribUnrecognized As String = configSettings.GetKey(0)
            Throw New ProviderException([String].Format("Invalid attribute '{0}', specified in the '{1}' personalization provider registration.", attribUnrecognized, name))
        End If
    End Sub

    ''' <summary>
    ''' Loads the shared blob, and for a non-empty userName the user blob, on one connection. The
    ''' path argument is replaced by GetPath, so the key follows UrlCompareMode. Both outputs start
    ''' as Nothing and stay Nothing when no row exists.
    ''' </summary>
    Protected Overrides Sub LoadPersonalizationBlobs(ByVal webPartManager As WebPartManager, ByVal path As String, ByVal userName As String, ByRef sharedDataBlob As Byte(), ByRef userDataBlob As Byte())

        sharedDataBlob = Nothing
        userDataBlob = Nothing


        Dim connection As SqlConnection = Nothing
        Try
            connection = New SqlConnection(m_refComAPI.RequestInformationRef.ConnectionString)
            connection.Open()

            path = GetPath(webPartManager)
            sharedDataBlob = LoadPersonalizationBlob(connection, path, Nothing)

            ' An empty or Nothing userName skips the per-user lookup and leaves userDataBlob
            ' Nothing.
            If (Not String.IsNullOrEmpty(userName)) Then
                userDataBlob = LoadPersonalizationBlob(connection, path, userName)
            End If

        Catch
            Throw
        Finally
            If connection IsNot Nothing Then
                connection.Close()
                connection = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Removes the blob under the GetPath key. A Nothing userName resets the shared copy; any other
    ''' value resets that user's copy.
    ''' </summary>
    Protected Overrides Sub ResetPersonalizationBlob(ByVal webPartManager As WebPartManager, ByVal path As String, ByVal userName As String)


        Dim connection As SqlConnection = Nothing
        Try

            connection = New SqlConnection(m_refComAPI.RequestInformationRef.ConnectionString)
            connection.Open()

            path = GetPath(webPartManager)
            ResetPersonalizationState(connection, path, userName)
        Catch
            Throw
        Finally
            If (connection IsNot Nothing) Then
                connection.Close()
                connection = Nothing
            End If
        End Try


    End Sub
    ''' <summary>
    ''' Trims the optional path and resets per-user state inactive since the given date, limited to
    ''' that path when one is given. Date.MaxValue means no date filter.
    ''' </summary>
    Public Overrides Function ResetUserState(ByVal path As String, ByVal userInactiveSinceDate As Date) As Integer

        path = CheckAndTrimString(path, "path", False, maxStringLength)
        Dim paths As String() = IIf(path Is Nothing, Nothing, New String() {path})

        Return pResetUserState(ResetUserStateMode.PerInactiveDate, userInactiveSinceDate, paths, Nothing)

    End Function
    ''' <summary>
    ''' Checks and trims both arrays, with commas forbidden only in usernames, then sends the call
    ''' on by scope. Shared scope refuses usernames and resets by path; user scope allows at most
    ''' one path when usernames are given.
    ''' </summary>
    Public Overrides Function ResetState(ByVal scope As PersonalizationScope, ByVal paths() As String, ByVal usernames() As String) As Integer

        CheckPersonalizationScope(scope)

        paths = CheckAndTrimNonEmptyStringEntries(paths, "paths", False, False, maxStringLength)
        usernames = CheckAndTrimNonEmptyStringEntries(usernames, "usernames", False, True, maxStringLength)

        If (scope = PersonalizationScope.Shared) Then
            CheckUsernamesInSharedScope(usernames)
            Return ResetSharedState(paths)
        Else
            CheckOnlyOnePathWithUsers(paths, usernames)
            Return pResetUserState(paths, usernames)
        End If


    End Function
    ''' <summary>
    ''' Saves under the GetPath key rather than the given path. A Nothing userName stores the shared
    ''' blob; any other value stores that user's blob.
    ''' </summary>
    Protected Overrides Sub SavePersonalizationBlob(ByVal webPartManager As WebPartManager, ByVal path As String, ByVal userName As String, ByVal dataBlob As Byte())

        Dim connection As SqlConnection = Nothing
        Try

            connection = New SqlConnection(m_refComAPI.RequestInformationRef.ConnectionString)
            connection.Open()

            path = GetPath(webPartManager)
            SavePersonalizationState(connection, path, userName, dataBlob)
        Catch
            Throw
        Finally
            If (connection IsNot Nothing) Then
                connection.Close()
                connection = Nothing
            End If
        End Try

    End Sub


#End Region
#End Region

End Class
