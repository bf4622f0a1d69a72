' Records task history entries and reads them back with readable text for display. EkTaskHistory
' holds one history row: MakeHistoryObject fills it, and AddTaskHistory assigns an entry ID, saves
' any comment as a separate change note, then hands the object to EkModuleRW as ISerializeData so
' the insert SQL comes from SerializeAddSqlData. Reads go through GetTaskHistoryForTaskID or
' GetTaskHistoryForTime, which give EkModuleRW an EkTaskHistoryCol; that collection's
' GetTaskHistoryCollection turns an IDataReader into EkTaskHistory objects and resolves IDs into
' user, group, content, status and language text. Both classes use -1 to mean "not set", and the
' data methods rely on the request information given to the constructor.
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO

<Serializable()> _
Public Class EkTaskHistory
    Implements Jallavik.Cms.DataIO.ISerializeData
    Private m_nEntryID As Long
    Private m_nTaskID As Long
    Private m_nInitiatorID As Long
    Private m_nChangeType As Int32
    Private m_nChangeData As Long
    Private m_strChangeDate As String
    Private m_strComment As String
    Private m_strActivity As String
    Private m_strInstruction As String
    Private m_nChangeNoteID As Long
    Private m_strInitiatorName As String
    ''' <summary>
    ''' Marks a numeric field as "not set". SerializeAddSqlData maps a -1 note ID to DBNull, and the
    ''' collection reader skips lookups for -1 values.
    ''' </summary>
    Private Const Initial_Numeric As Int32 = -1
    ''' <summary>
    ''' Passed to every EkModuleRW, EkContent and EkMessageHelper this class creates, so only
    ''' instances built with the request-information constructor have it set.
    ''' </summary>
    Dim m_RequestInfo As EkRequestInformation = Nothing
    Private m_iCallerId As Long = 0
    Private Site As String = ""
    Private m_strXmlPath As String = ""
    Private Const InternalAdmin As Int32 = 18611864
    Private m_refMsg As EkMessageHelper = Nothing
    ''' <summary>
    ''' Unlike the parameterless constructor, this one does not apply the -1 and empty-string
    ''' defaults, so numeric fields start at 0 and strings at Nothing until they are assigned.
    ''' </summary>
    Public Sub New(ByVal ReqInfo As Jallavik.Cms.Common.EkRequestInformation)
        m_RequestInfo = ReqInfo
        ' Validation runs before any member of ReqInfo is read, so the copies of caller ID, site
        ' path and XML path below come from checked request information.
        EkRequestInformation.ValidateRI(m_RequestInfo)
        m_iCallerId = m_RequestInfo.CallerId
        Site = m_RequestInfo.SitePath
        m_strXmlPath = m_RequestInfo.XmlPath
    End Sub
    Public Property TaskID() As Long
        Get
            Return m_nTaskID
        End Get
        Set(ByVal Value As Long)
            m_nTaskID = Value
        End Set
    End Property
    Public Property InitiatorID() As Long
        Get
            Return m_nInitiatorID
        End Get
        Set(ByVal Value As Long)
            m_nInitiatorID = Value
        End Set
    End Property
    Public Property ChangeType() As Int32
        Get
            Return m_nChangeType
        End Get
        Set(ByVal Value As Int32)
            m_nChangeType = Value
        End Set
    End Property
    Public Property ChangeData() As Long
        Get
            Return m_nChangeData
        End Get
        Set(ByVal Value As Long)
            m_nChangeData = Value
        End Set
    End Property
    Public Property ChangeDate() As String
        Get
            Return m_strChangeDate
        End Get
        Set(ByVal Value As String)
            m_strChangeDate = Value
        End Set
    End Property
    Public Property Activity() As String
        Get
            Return m_strActivity
        End Get
        Set(ByVal Value As String)
            m_strActivity = Value
        End Set
    End Property
    Public Property Comment() As String
        Get
            Return m_strComment
        End Get
        Set(ByVal Value As String)
            m_strComment = Value
        End Set
    End Property
    ''' <summary>
    ''' Typed Object but backed by a String: the setter converts with CStr, so a non-string value is
    ''' stored as its text.
    ''' </summary>
    Public Property Instruction() As Object
        Get
            Return m_strInstruction
        End Get
        Set(ByVal Value As Object)
            m_strInstruction = CStr(Value)
        End Set
    End Property

    Public Property EntryID() As Long
        Get
            Return m_nEntryID
        End Get
        Set(ByVal Value As Long)
            m_nEntryID = Value
        End Set
    End Property

    Public Property ChangeNoteID() As Long
        Get
            Return m_nChangeNoteID
        End Get
        Set(ByVal Value As Long)
            m_nChangeNoteID = Value
        End Set
    End Property

    Public Property InitiatorName() As String
        Get
            Return m_strInitiatorName
        End Get
        Set(ByVal Value As String)
            m_strInitiatorName = Value
        End Set
    End Property

    ''' <summary>
    ''' Gives every numeric field the -1 "not set" marker and every string field an empty string.
    ''' EntryID and InitiatorName keep their type defaults, and no request information is stored.
    ''' </summary>
    Public Sub New()
        m_nTaskID = Initial_Numeric
        m_nInitiatorID = Initial_Numeric
        m_nChangeType = Initial_Numeric
        m_nChangeData = Initial_Numeric
        m_strChangeDate = ""
        m_strComment = ""
        m_strActivity = ""
        m_strInstruction = ""
        m_nChangeNoteID = Initial_Numeric
    End Sub
    ''' <summary>
    ''' Copies every public property from destObj onto srcObj, so srcObj is the one that changes.
    ''' </summary>
    Private Sub Clone(ByRef srcObj As EkTaskHistory, ByRef destObj As EkTaskHistory)
        srcObj.Activity = destObj.Activity
        srcObj.ChangeData = destObj.ChangeData
        srcObj.ChangeDate = destObj.ChangeDate
        srcObj.ChangeNoteID = destObj.ChangeNoteID
        srcObj.ChangeType = destObj.ChangeType
        srcObj.Comment = destObj.Comment
        srcObj.EntryID = destObj.EntryID
        srcObj.InitiatorID = destObj.InitiatorID
        srcObj.InitiatorName = destObj.InitiatorName
        srcObj.Instruction = destObj.Instruction
        srcObj.TaskID = destObj.TaskID
    End Sub
    ''' <summary>
    ''' Fills the fields AddTaskHistory needs; EntryID and ChangeNoteID are left for AddTaskHistory
    ''' to assign.
    ''' </summary>
    Public Sub MakeHistoryObject(ByVal nTaskID As Long, ByVal nInitiatorID As Long, ByVal nChangeType As Int32, ByVal nChangeData As Long, ByVal strComment As String)
        ' UtcNow is implicitly converted to text because ChangeDate is a String. The database
        ' value is set separately, because SerializeAddSqlData writes its own UtcNow.
        ChangeDate = System.DateTime.UtcNow
        TaskID = nTaskID
        InitiatorID = nInitiatorID
        ChangeData = nChangeData
        Comment = strComment
        ChangeType = nChangeType
    End Sub

    ''' <summary>
    ''' Returns False on every path that returns a value, so success is signalled only by the
    ''' absence of an exception.
    ''' </summary>
    Public Function AddTaskHistory() As Boolean
        Dim oModuleData As Jallavik.Cms.DataIO.EkModuleRW
        Try
            oModuleData = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            ' The entry ID is taken before the insert because SerializeAddSqlData writes it as
            ' entry_id and the row has no other source for it.
            m_nEntryID = oModuleData.GetTableMaxID("task_history", 1)
            ' A non-empty comment is stored once as a change note, and its ID links the history
            ' row to it. With no comment, -1 is kept, and the insert turns it into a database
            ' null.
            If m_strComment <> "" Then
                m_nChangeNoteID = oModuleData.AddTaskHitoryChangeNote(m_strComment)
            Else
                m_nChangeNoteID = Initial_Numeric
            End If
            ' The object is passed as ISerializeData, so the table, columns and parameter values
            ' come from this class's SerializeAddSqlData.
            oModuleData.AddSerializeData(DirectCast(Me, Jallavik.Cms.DataIO.ISerializeData))

            Return False
        Catch ex As Exception
            ' Any failure, including one from the note or ID step, is replaced by this fixed tag,
            ' and the inner message is not kept.
            Throw New Exception("[EkTaskHistory AddTaskHistory R1]")
        Finally
            oModuleData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works only from its arguments and ignores this object's fields. task_ids is passed through
    ''' as one string, so its format is whatever EkModuleRW.AddHistoryAndNoteForTasks accepts.
    ''' </summary>
    Public Function AddHistoryAndNoteForTasks(ByVal task_ids As String, ByVal action_by_id As Long, ByVal change_type As Integer, ByVal change_data As Long, ByVal history_note As String) As Boolean
        Try
            Dim oModuleData As Jallavik.Cms.DataIO.EkModuleRW = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            oModuleData.AddHistoryAndNoteForTasks(task_ids, action_by_id, change_type, change_data, history_note)
            Return False
        Catch ex As Exception
            Throw New Exception("[EkTaskHistory AddTaskHistory R2]")
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the existing row whose entry_id equals EntryID, using SerializeUpdateSqlData, so
    ''' EntryID must already be set. Like the add methods, it returns False when it succeeds.
    ''' </summary>
    Public Function ModifyTaskHistory() As Boolean
        Try
            Dim oModuleData As Jallavik.Cms.DataIO.EkModuleRW
            oModuleData = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            oModuleData.UpdateSerializeData(DirectCast(Me, Jallavik.Cms.DataIO.ISerializeData))
            Return False
        Catch ex As Exception
            Throw New Exception("[EkTaskHistory ModifyTaskHistory R2]")
        Finally
        End Try
    End Function

    ''' <summary>
    ''' The parameter TaskID hides the TaskID property, so the argument, not this object's field,
    ''' picks the rows to delete. The result is whatever EkModuleRW.DeleteTaskHistory returns.
    ''' </summary>
    Public Function DeleteTaskHistory(ByVal TaskID As Long) As Boolean
        Dim iCallerId As Long = m_iCallerId
        Try
            Dim objContent As New EkContent(m_RequestInfo)
            ' Only a logged-in caller may continue. The zero IDs and the "users"/"IsLoggedIn" pair
            ' are passed to EkContent.IsAllowed as shown.
            If (objContent.IsAllowed(0, 0, "users", "IsLoggedIn", 0) = False) Then
                ' The message helper is created on first use and reused by later permission checks
                ' on the same instance.
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If
            Dim oModuleData As Jallavik.Cms.DataIO.EkModuleRW
            oModuleData = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            DeleteTaskHistory = oModuleData.DeleteTaskHistory(TaskID)

        Catch ex As Exception
            ' Unlike the other methods here, this keeps the inner message and adds a tag, so a
            ' permission-denied text reaches the caller.
            Throw New Exception(ex.Message & "[EkTaskHistory->DeleteTaskHistory]")
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Returns an EkTaskHistoryCol typed as Object, filled by EkModuleRW through the
    ''' IGetTaskHistoryCol interface. strOrderBy is passed through as given.
    ''' </summary>
    Public Function GetTaskHistoryForTaskID(ByVal TaskID As Long, ByVal strOrderBy As String) As Object
        Dim iCallerId As Long = m_iCallerId
        Dim coll As EkTaskHistoryCol
        Try
            Dim objContent As New EkContent(m_RequestInfo)
            If (objContent.IsAllowed(0, 0, "users", "IsLoggedIn", 0) = False) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                ' The key text is passed as is, not through m_refMsg.GetMessage. The catch below
                ' replaces it with a fixed tag anyway.
                EkException.ThrowException(New Exception("com: user does not have permission"))
            End If

            Dim oModuleData As Jallavik.Cms.DataIO.EkModuleRW
            oModuleData = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            coll = New EkTaskHistoryCol(m_RequestInfo)
            oModuleData.GetTaskHistoryForTaskID(TaskID, DirectCast(coll, Jallavik.Cms.DataIO.IGetTaskHistoryCol), strOrderBy)
            Return coll

        Catch ex As Exception
            Throw New Exception("[EkTaskHistory GetTaskHistoryForTaskID R4]")
        Finally
            ' The Return value is already taken when Finally runs, so clearing the local here does
            ' not empty the collection the caller receives.
            coll = Nothing
        End Try
    End Function

    ''' <summary>
    ''' startTime and endTime are strings passed through unparsed. EkModuleRW takes them in the
    ''' order start, collection, end, order.
    ''' </summary>
    Public Function GetTaskHistoryForTime(ByVal startTime As String, ByVal endTime As String, ByVal strOrderBy As String) As Object
        Dim iCallerId As Long = m_iCallerId
        Dim coll As EkTaskHistoryCol
        Try
            Dim objContent As New EkContent(m_RequestInfo)
            If (objContent.IsAllowed(0, 0, "users", "IsLoggedIn", 0) = False) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

            Dim oModuleData As Jallavik.Cms.DataIO.EkModuleRW
            oModuleData = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            coll = New EkTaskHistoryCol(m_RequestInfo)
            oModuleData.GetTaskHistoryForTime(startTime, DirectCast(coll, Jallavik.Cms.DataIO.IGetTaskHistoryCol), endTime, strOrderBy)
            Return coll

        Catch ex As Exception
            Throw New Exception("[EkTaskHistory GetTaskHistoryForTime R5]")
        Finally
            coll = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills an insert command for one task_history row. The column list and the parameter list
    ''' must stay in the same order, because the VALUES clause pairs them by position.
    ''' </summary>
    Private Sub SerializeAddSqlData(ByRef cmd As SqlCommand) Implements Jallavik.Cms.DataIO.ISerializeData.SerializeAddSqlData
        Dim sqlL1 As String = ""
        Dim sqlST As String = ""
        Dim sqlL As String = ""
        Try
            Dim oModuleData As Jallavik.Cms.DataIO.EkModuleRW
            oModuleData = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            sqlST = "task_history"
            sqlL = "entry_id, task_id, action_by_id,change_type,change_data,change_date,change_note_id"
            sqlL1 = "@entry_id, @task_id, @action_by_id,@change_type,@change_data,@change_date,@change_note_id"
            cmd.Parameters.Add("@entry_id", SqlDbType.BigInt).Value = m_nEntryID
            cmd.Parameters.Add("@task_id", SqlDbType.BigInt).Value = m_nTaskID
            cmd.Parameters.Add("@action_by_id", SqlDbType.BigInt).Value = m_nInitiatorID
            cmd.Parameters.Add("@change_type", SqlDbType.Int).Value = m_nChangeType
            cmd.Parameters.Add("@change_data", SqlDbType.BigInt).Value = m_nChangeData
            ' The stored change_date is the time this command is built, not the ChangeDate
            ' property.
            cmd.Parameters.Add("@change_date", SqlDbType.DateTime).Value = System.DateTime.UtcNow
            ' A -1 note ID, meaning no comment, is written as a database null rather than as -1.
            If (m_nChangeNoteID = Initial_Numeric) Then
                cmd.Parameters.Add("@change_note_id", SqlDbType.BigInt).Value = DBNull.Value
            Else
                cmd.Parameters.Add("@change_note_id", SqlDbType.BigInt).Value = m_nChangeNoteID
            End If
            ' The table and column names are fixed literals, and every value travels as a typed
            ' SqlParameter.
            cmd.CommandText = "insert into " & sqlST & " ( " & sqlL & " ) values ( " & sqlL1 & " ) "
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkTaskHistory->SerializeAddSqlData()]")
        Finally

        End Try
    End Sub

    Private Sub SerializeUpdateSqlData(ByRef cmd As SqlCommand) Implements Jallavik.Cms.DataIO.ISerializeData.SerializeUpdateSqlData
        Dim sqlST As String = ""
        Try
            Dim oModuleData As Jallavik.Cms.DataIO.EkModuleRW
            oModuleData = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            sqlST = "task_history"
            Dim strSQL As String = ""
            strSQL = "update " & sqlST & " set entry_id = @entry_id, task_id = @task_id, action_by_id=@action_by_id, change_type = @change_type, change_data = @change_data, change_date = @change_date,change_note_id = @change_note_id" & " where entry_id = @entry_id"

            cmd.Parameters.Add("@task_id", SqlDbType.BigInt).Value = m_nTaskID
            cmd.Parameters.Add("@action_by_id", SqlDbType.BigInt).Value = m_nInitiatorID
            cmd.Parameters.Add("@change_type", SqlDbType.Int).Value = m_nChangeType
            cmd.Parameters.Add("@change_data", SqlDbType.BigInt).Value = m_nChangeData
            ' The update also resets change_date to the current UTC time, so the row records its
            ' last modification time.
            cmd.Parameters.Add("@change_date", SqlDbType.DateTime).Value = System.DateTime.UtcNow
            ' Unlike the insert, the note ID goes in as is, so a -1 value is stored as -1 rather
            ' than null.
            cmd.Parameters.Add("@change_note_id", SqlDbType.BigInt).Value = m_nChangeNoteID
            cmd.Parameters.Add("@entry_id", SqlDbType.BigInt).Value = m_nEntryID
            cmd.CommandText = strSQL
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkTaskHistory->SerializeUpdateSqlData]")
        Finally
        End Try

    End Sub

End Class

''' <summary>
''' A wrapper over a VB Collection with 1-based indexes. It also serves as the target that turns a
''' history data reader into EkTaskHistory items.
''' </summary>
Public Class EkTaskHistoryCol
    Implements Jallavik.Cms.DataIO.IGetTaskHistoryCol
    Private m_colTaskHistory As Collection
    Private Const Initial_Numeric As Int32 = -1

    Dim m_RequestInfo As EkRequestInformation = Nothing
    Private m_iCallerId As Long = 0
    Private Site As String = ""
    Private m_strXmlPath As String = ""

    ''' <summary>
    ''' Declared Int64 here but Int32 in EkTaskHistory. Neither class reads it in this code.
    ''' </summary>
    Private Const InternalAdmin As Int64 = 18611864
    Public Sub New(ByVal ReqInfo As Jallavik.Cms.Common.EkRequestInformation)
        m_RequestInfo = ReqInfo
        EkRequestInformation.ValidateRI(m_RequestInfo)
        m_iCallerId = m_RequestInfo.CallerId
        Site = m_RequestInfo.SitePath
        m_strXmlPath = m_RequestInfo.XmlPath
        ' The collection is created in both constructors, so Add, Count and Item never see
        ' Nothing.
        m_colTaskHistory = New Collection
    End Sub

    Public Sub New()
        m_colTaskHistory = New Collection
    End Sub
    ''' <summary>
    ''' The returned count is also the 1-based index of the item just added. For example, adding to
    ''' an empty collection returns 1.
    ''' </summary>
    Public Function Add(ByVal taskHistory As EkTaskHistory) As Int32
        m_colTaskHistory.Add(taskHistory)
        Add = m_colTaskHistory.Count
    End Function

    ''' <summary>
    ''' The index is 1-based, as Collection.Remove requires. An index outside 1 to Count throws
    ''' instead of being ignored.
    ''' </summary>
    Public Sub Remove(ByVal index As Int32)
        m_colTaskHistory.Remove(index)
    End Sub

    ''' <summary>
    ''' Returns Nothing instead of throwing for indexes outside 1 to Count. With 3 items, indexes 0
    ''' and 4 both yield Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Int32) As EkTaskHistory
        Get
            If (index > 0) Then
                If index <= m_colTaskHistory.Count Then
                    Return m_colTaskHistory.Item(index)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Count() As Int32
        Get
            Count = m_colTaskHistory.Count
        End Get
    End Property

    ''' <summary>
    ''' Count is read once when the loop starts, and item 1 is removed each time because the rest
    ''' shift down. With 3 items, index 1 is removed three times.
    ''' </summary>
    Public Sub Clear()
        Dim i As Int32
        For i = 1 To Count
            Remove(1)
        Next i
    End Sub

    ''' <summary>
    ''' coll must be an IDataReader, or the CType below throws. Each row read is appended after any
    ''' items already present, without clearing first.
    ''' </summary>
    Public Sub GetTaskHistoryCollection(ByVal coll As Object) Implements Jallavik.Cms.DataIO.IGetTaskHistoryCol.GetTaskHistoryCollection
        Dim dr As IDataReader
        Dim thObj As EkTaskHistory
        Dim initiator As Collection
        Dim userGroup As Collection
        Dim objContent As Collection
        Dim oUser As New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
        Dim oContent As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        Try
            dr = CType(coll, IDataReader)
            While dr.Read()
                thObj = New EkTaskHistory(m_RequestInfo)
                thObj.EntryID = CType(dr("entry_id"), Long)
                thObj.TaskID = CType(dr("task_id"), Long)
                thObj.InitiatorID = CType(dr("action_by_id"), Long)
                thObj.ChangeType = CType(dr("change_type"), Int32)
                thObj.ChangeData = CType(dr("change_data"), Long)
                ' The change date is kept as text, whatever form the reader's value takes when
                ' converted to String.
                thObj.ChangeDate = CType(dr("change_date"), String)
                ' For a null column, ChangeNoteID keeps the value the request-information
                ' constructor left, which is 0, not -1.
                If (Not IsDBNull(dr("change_note_id"))) Then
                    thObj.ChangeNoteID = CType(dr("change_note_id"), Long)
                End If
                ' The activity name is looked up from the change type, and Activity stays unset
                ' when the type is -1.
                If (thObj.ChangeType <> Initial_Numeric) Then
                    thObj.Activity = oContent.GetHistoryChangeName(thObj.ChangeType)
                End If
                If (thObj.InitiatorID <> Initial_Numeric) Then
                    initiator = oUser.GetUserByID(thObj.InitiatorID, False, False)
                    ' An empty result from GetUserByID means no matching user, so a fixed label
                    ' stands in for the name.
                    If (initiator.Count > 0) Then
                        thObj.InitiatorName = CType(initiator.Item("UserName"), String)
                    Else
                        thObj.InitiatorName = "Unknown User"
                    End If
                End If
                ' The meaning of ChangeData and ChangeNoteID depends on ChangeType, and this block
                ' turns them into the Instruction text. Types with no case, and values that match
                ' no inner case, leave Instruction as the constructor left it.
                Select Case thObj.ChangeType
                    Case 1 ' history activity for task assign
                        If (thObj.ChangeData <> Initial_Numeric) Then
                            If (thObj.ChangeNoteID <> Initial_Numeric) Then

                                ' For an assignment, a change note reading exactly "Group" marks
                                ' ChangeData as a user-group ID. Any other note, or no note at
                                ' all, treats it as a user ID.
                                If oContent.GetTaskHitoryChangeNote(thObj.ChangeNoteID) = "Group" Then
                                    userGroup = oUser.GetUserGroupByIDv2_0(thObj.ChangeData)
                                    If (userGroup.Count > 0) Then
                                        thObj.Instruction = CType(userGroup.Item("UserGroupName"), String)
                                    Else
                                        thObj.Instruction = "Unknown User Group"
                                    End If
                                Else
                                    initiator = oUser.GetUserByID(thObj.ChangeData, False, False)
                                    If (initiator.Count > 0) Then
                                        thObj.Instruction = CType(initiator.Item("UserName"), String)
                                    Else
                                        thObj.Instruction = "Unknown User"
                                    End If

                                End If
                            Else
                                initiator = oUser.GetUserByID(thObj.ChangeData, False, False)
                                If (initiator.Count > 0) Then
                                    thObj.Instruction = CType(initiator.Item("UserName"), String)
                                Else
                                    thObj.Instruction = "Unknown User"
                                End If
                            End If
                        End If
                    Case 5 ' history activity for task status change
                        If (thObj.ChangeData <> Initial_Numeric) Then
                            ' Status codes 1 to 9 map to fixed labels, so 7 becomes "Completed",
                            ' and any other code sets no Instruction.
                            Select Case thObj.ChangeData
                                Case 1
                                    thObj.Instruction = "Not Started"
                                Case 2
                                    thObj.Instruction = "Active"
                                Case 3
                                    thObj.Instruction = "Awaiting Data"
                                Case 4
                                    thObj.Instruction = "On Hold"
                                Case 5
                                    thObj.Instruction = "Pending"
                                Case 6
                                    thObj.Instruction = "Reopened"
                                Case 7
                                    thObj.Instruction = "Completed"
                                Case 8
                                    thObj.Instruction = "Archived"
                                Case 9
                                    thObj.Instruction = "Deleted"
                            End Select
                        End If
                    Case 7
                        If (thObj.ChangeData <> Initial_Numeric) Then
                            If (thObj.ChangeNoteID <> Initial_Numeric) Then
                                oContent.GetTaskHitoryChangeNote(thObj.ChangeNoteID)
                            End If

                            ' ChangeData is treated as a content ID. If content 42 is titled
                            ' "Home", Instruction becomes "Home(42)". If nothing is found, the ID
                            ' is still shown with a deleted message.
                            objContent = oContent.GetContentByID(thObj.ChangeData, False, False, True)

                            If (objContent.Count > 0) Then
                                thObj.Instruction = CType(objContent.Item("ContentTitle"), String) & "(" & (thObj.ChangeData) & ")"
                            Else
                                thObj.Instruction = "Content was deleted its id was (" & (thObj.ChangeData) & ")"
                            End If
                        End If
                    ' For change types 8, 6, 3, 10 and 13, Instruction is just the stored note
                    ' text.
                    Case 8
                        If (thObj.ChangeNoteID <> Initial_Numeric) Then
                            thObj.Instruction = oContent.GetTaskHitoryChangeNote(thObj.ChangeNoteID)
                        End If
                    Case 6
                        If (thObj.ChangeNoteID <> Initial_Numeric) Then
                            thObj.Instruction = oContent.GetTaskHitoryChangeNote(thObj.ChangeNoteID)
                        End If
                    Case 3
                        If (thObj.ChangeNoteID <> Initial_Numeric) Then
                            thObj.Instruction = oContent.GetTaskHitoryChangeNote(thObj.ChangeNoteID)
                        End If
                    Case 9
                        If (thObj.ChangeData <> Initial_Numeric) Then
                            ' Priority codes map as 1 Low, 2 Normal and 3 High. Other values set
                            ' nothing.
                            Select Case thObj.ChangeData
                                Case 3
                                    thObj.Instruction = "High"

                                Case 1
                                    thObj.Instruction = "Low"

                                Case 2
                                    thObj.Instruction = "Normal"
                            End Select
                        End If
                    Case 10
                        If (thObj.ChangeNoteID <> Initial_Numeric) Then
                            thObj.Instruction = oContent.GetTaskHitoryChangeNote(thObj.ChangeNoteID)
                        End If
                    Case 12
                        If (thObj.ChangeData <> Initial_Numeric) Then
                            ' CInt narrows the Long ID, so a value outside the Int32 range throws
                            ' OverflowException and ends the read.
                            thObj.Instruction = oContent.GetLanguageNameByID(CInt(thObj.ChangeData))
                        End If
                    Case 11
                        If (thObj.ChangeData <> Initial_Numeric) Then
                            thObj.Instruction = oContent.GetLanguageNameByID(CInt(thObj.ChangeData))
                        End If
                    Case 13
                        If (thObj.ChangeNoteID <> Initial_Numeric) Then
                            thObj.Instruction = oContent.GetTaskHitoryChangeNote(thObj.ChangeNoteID)
                        End If
                End Select

                Me.Add(thObj)
                thObj = Nothing
            End While


        Catch ex As Exception
            ' Items added before the failing row stay in the collection, and the rethrown
            ' exception keeps the inner message with a tag added.
            initiator = Nothing

            Throw New Exception(ex.Message & " [EkTaskHistoryCOLLECTION IGetTaskHistoryCol_GetTaskHistoryCollection R1]")
        Finally

            dr = Nothing
        End Try
    End Sub
End Class
