' Typed DataSet in the form the DataSet designer generates, with the tables, columns, rows and
' adapter methods that callers use.
Option Strict Off
Option Explicit On

Namespace Global.Jallavik.Cms

<Global.System.Serializable(), _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
 Global.System.Xml.Serialization.XmlRootAttribute("LocalizationJobDataSet"), _
 Global.System.ComponentModel.ToolboxItem(True)> _
Partial Public Class LocalizationJobDataSet
    Inherits Global.System.Data.DataSet

    Private tableLocalizationJob As LocalizationJobDataTable

    Private tableLocalizationJobFile As LocalizationJobFileDataTable

    Private tableLocalizationSkeleton As LocalizationSkeletonDataTable

    Private tableLocalizationTarget As LocalizationTargetDataTable

    Public Sub New()
        MyBase.New()
        Me.BeginInit()
        Me.InitClass()
        Me.EndInit()
    End Sub

    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context, False)
        Me.InitVars()
    End Sub

    <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property LocalizationJob() As LocalizationJobDataTable
        Get
            Return Me.tableLocalizationJob
        End Get
    End Property

    <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property LocalizationJobFile() As LocalizationJobFileDataTable
        Get
            Return Me.tableLocalizationJobFile
        End Get
    End Property

    <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property LocalizationSkeleton() As LocalizationSkeletonDataTable
        Get
            Return Me.tableLocalizationSkeleton
        End Get
    End Property

    <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property LocalizationTarget() As LocalizationTargetDataTable
        Get
            Return Me.tableLocalizationTarget
        End Get
    End Property

    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As LocalizationJobDataSet = CType(MyBase.Clone, LocalizationJobDataSet)
        cln.InitVars()
        Return cln
    End Function

    Friend Sub InitVars()
        Me.tableLocalizationJob = CType(MyBase.Tables("LocalizationJob"), LocalizationJobDataTable)
        If (Not (Me.tableLocalizationJob) Is Nothing) Then
            Me.tableLocalizationJob.InitVars()
        End If
        Me.tableLocalizationJobFile = CType(MyBase.Tables("LocalizationJobFile"), LocalizationJobFileDataTable)
        If (Not (Me.tableLocalizationJobFile) Is Nothing) Then
            Me.tableLocalizationJobFile.InitVars()
        End If
        Me.tableLocalizationSkeleton = CType(MyBase.Tables("LocalizationSkeleton"), LocalizationSkeletonDataTable)
        If (Not (Me.tableLocalizationSkeleton) Is Nothing) Then
            Me.tableLocalizationSkeleton.InitVars()
        End If
        Me.tableLocalizationTarget = CType(MyBase.Tables("LocalizationTarget"), LocalizationTargetDataTable)
        If (Not (Me.tableLocalizationTarget) Is Nothing) Then
            Me.tableLocalizationTarget.InitVars()
        End If
    End Sub

    Private Sub InitClass()
        Me.DataSetName = "LocalizationJobDataSet"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/LocalizationJobDataSet.xsd"
        Me.EnforceConstraints = True
        Me.tableLocalizationJob = New LocalizationJobDataTable()
        MyBase.Tables.Add(Me.tableLocalizationJob)
        Me.tableLocalizationJobFile = New LocalizationJobFileDataTable()
        MyBase.Tables.Add(Me.tableLocalizationJobFile)
        Me.tableLocalizationSkeleton = New LocalizationSkeletonDataTable()
        MyBase.Tables.Add(Me.tableLocalizationSkeleton)
        Me.tableLocalizationTarget = New LocalizationTargetDataTable()
        MyBase.Tables.Add(Me.tableLocalizationTarget)
    End Sub

    <Global.System.Serializable(), _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")> _
    Partial Public Class LocalizationJobDataTable
        Inherits Global.System.Data.TypedTableBase(Of LocalizationJobRow)
        Private columnJobID As Global.System.Data.DataColumn
        Private columnParentJobID As Global.System.Data.DataColumn
        Private columnTopJobID As Global.System.Data.DataColumn
        Private columnJobType As Global.System.Data.DataColumn
        Private columnJobTitle As Global.System.Data.DataColumn
        Private columnStartTime As Global.System.Data.DataColumn
        Private columnUserID As Global.System.Data.DataColumn
        Private columnState As Global.System.Data.DataColumn
        Private columnCurrentStep As Global.System.Data.DataColumn
        Private columnTotalSteps As Global.System.Data.DataColumn
        Private columnDirectory As Global.System.Data.DataColumn
        Private columnErrorMessage As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "LocalizationJob"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property JobIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnJobID
            End Get
        End Property

        Public ReadOnly Property ParentJobIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnParentJobID
            End Get
        End Property

        Public ReadOnly Property TopJobIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTopJobID
            End Get
        End Property

        Public ReadOnly Property JobTypeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnJobType
            End Get
        End Property

        Public ReadOnly Property JobTitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnJobTitle
            End Get
        End Property

        Public ReadOnly Property StartTimeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStartTime
            End Get
        End Property

        Public ReadOnly Property UserIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnUserID
            End Get
        End Property

        Public ReadOnly Property StateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnState
            End Get
        End Property

        Public ReadOnly Property CurrentStepColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCurrentStep
            End Get
        End Property

        Public ReadOnly Property TotalStepsColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTotalSteps
            End Get
        End Property

        Public ReadOnly Property DirectoryColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDirectory
            End Get
        End Property

        Public ReadOnly Property ErrorMessageColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnErrorMessage
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As LocalizationJobRow
            Get
                Return CType(Me.Rows(index), LocalizationJobRow)
            End Get
        End Property

        Public Overloads Sub AddLocalizationJobRow(ByVal row As LocalizationJobRow)
            Me.Rows.Add(row)
        End Sub

        Public Function FindByJobID(ByVal JobID As Long) As LocalizationJobRow
            Return CType(Me.Rows.Find(New Object() {JobID}), LocalizationJobRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As LocalizationJobDataTable = CType(MyBase.Clone, LocalizationJobDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New LocalizationJobDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnJobID = MyBase.Columns("JobID")
            Me.columnParentJobID = MyBase.Columns("ParentJobID")
            Me.columnTopJobID = MyBase.Columns("TopJobID")
            Me.columnJobType = MyBase.Columns("JobType")
            Me.columnJobTitle = MyBase.Columns("JobTitle")
            Me.columnStartTime = MyBase.Columns("StartTime")
            Me.columnUserID = MyBase.Columns("UserID")
            Me.columnState = MyBase.Columns("State")
            Me.columnCurrentStep = MyBase.Columns("CurrentStep")
            Me.columnTotalSteps = MyBase.Columns("TotalSteps")
            Me.columnDirectory = MyBase.Columns("Directory")
            Me.columnErrorMessage = MyBase.Columns("ErrorMessage")
        End Sub

        Private Sub InitClass()
            Me.columnJobID = New Global.System.Data.DataColumn("JobID", GetType(Int64), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnJobID)
            Me.columnParentJobID = New Global.System.Data.DataColumn("ParentJobID", GetType(Int64), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnParentJobID)
            Me.columnTopJobID = New Global.System.Data.DataColumn("TopJobID", GetType(Int64), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTopJobID)
            Me.columnJobType = New Global.System.Data.DataColumn("JobType", GetType(Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnJobType)
            Me.columnJobTitle = New Global.System.Data.DataColumn("JobTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnJobTitle)
            Me.columnStartTime = New Global.System.Data.DataColumn("StartTime", GetType(DateTime), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStartTime)
            Me.columnUserID = New Global.System.Data.DataColumn("UserID", GetType(Int64), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnUserID)
            Me.columnState = New Global.System.Data.DataColumn("State", GetType(Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnState)
            Me.columnCurrentStep = New Global.System.Data.DataColumn("CurrentStep", GetType(Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCurrentStep)
            Me.columnTotalSteps = New Global.System.Data.DataColumn("TotalSteps", GetType(Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTotalSteps)
            Me.columnDirectory = New Global.System.Data.DataColumn("Directory", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDirectory)
            Me.columnErrorMessage = New Global.System.Data.DataColumn("ErrorMessage", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnErrorMessage)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnJobID}, True))
            Me.columnJobID.AllowDBNull = False
            Me.columnJobID.Unique = True
            Me.columnJobType.AllowDBNull = False
            Me.columnJobTitle.AllowDBNull = False
            Me.columnJobTitle.MaxLength = 255
            Me.columnStartTime.AllowDBNull = False
            Me.columnUserID.AllowDBNull = False
            Me.columnState.AllowDBNull = False
            Me.columnCurrentStep.AllowDBNull = False
            Me.columnTotalSteps.AllowDBNull = False
            Me.columnDirectory.MaxLength = 255
            Me.columnErrorMessage.MaxLength = 2000
        End Sub

        Public Function NewLocalizationJobRow() As LocalizationJobRow
            Return CType(Me.NewRow, LocalizationJobRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New LocalizationJobRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(LocalizationJobRow)
        End Function
    End Class

    Partial Public Class LocalizationJobRow
        Inherits Global.System.Data.DataRow

        Private tableLocalizationJob As LocalizationJobDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableLocalizationJob = CType(Me.Table, LocalizationJobDataTable)
        End Sub

        Public Property JobID() As Long
            Get
                Return CType(Me(Me.tableLocalizationJob.JobIDColumn), Long)
            End Get
            Set(ByVal value As Long)
                Me(Me.tableLocalizationJob.JobIDColumn) = value
            End Set
        End Property

        Public Property ParentJobID() As Long
            Get
                Try
                    Return CType(Me(Me.tableLocalizationJob.ParentJobIDColumn), Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ParentJobID' in table 'LocalizationJob' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Long)
                Me(Me.tableLocalizationJob.ParentJobIDColumn) = value
            End Set
        End Property

        Public Property TopJobID() As Long
            Get
                Try
                    Return CType(Me(Me.tableLocalizationJob.TopJobIDColumn), Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'TopJobID' in table 'LocalizationJob' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Long)
                Me(Me.tableLocalizationJob.TopJobIDColumn) = value
            End Set
        End Property

        Public Property JobType() As Integer
            Get
                Return CType(Me(Me.tableLocalizationJob.JobTypeColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLocalizationJob.JobTypeColumn) = value
            End Set
        End Property

        Public Property JobTitle() As String
            Get
                Return CType(Me(Me.tableLocalizationJob.JobTitleColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableLocalizationJob.JobTitleColumn) = value
            End Set
        End Property

        Public Property StartTime() As Date
            Get
                Return CType(Me(Me.tableLocalizationJob.StartTimeColumn), Date)
            End Get
            Set(ByVal value As Date)
                Me(Me.tableLocalizationJob.StartTimeColumn) = value
            End Set
        End Property

        Public Property UserID() As Long
            Get
                Return CType(Me(Me.tableLocalizationJob.UserIDColumn), Long)
            End Get
            Set(ByVal value As Long)
                Me(Me.tableLocalizationJob.UserIDColumn) = value
            End Set
        End Property

        Public Property State() As Integer
            Get
                Return CType(Me(Me.tableLocalizationJob.StateColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLocalizationJob.StateColumn) = value
            End Set
        End Property

        Public Property CurrentStep() As Integer
            Get
                Return CType(Me(Me.tableLocalizationJob.CurrentStepColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLocalizationJob.CurrentStepColumn) = value
            End Set
        End Property

        Public Property TotalSteps() As Integer
            Get
                Return CType(Me(Me.tableLocalizationJob.TotalStepsColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLocalizationJob.TotalStepsColumn) = value
            End Set
        End Property

        Public Property Directory() As String
            Get
                Try
                    Return CType(Me(Me.tableLocalizationJob.DirectoryColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Directory' in table 'LocalizationJob' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLocalizationJob.DirectoryColumn) = value
            End Set
        End Property

        Public Property ErrorMessage() As String
            Get
                Try
                    Return CType(Me(Me.tableLocalizationJob.ErrorMessageColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ErrorMessage' in table 'LocalizationJob' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLocalizationJob.ErrorMessageColumn) = value
            End Set
        End Property

        Public Function IsParentJobIDNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationJob.ParentJobIDColumn)
        End Function

        Public Sub SetParentJobIDNull()
            Me(Me.tableLocalizationJob.ParentJobIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsTopJobIDNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationJob.TopJobIDColumn)
        End Function

        Public Sub SetTopJobIDNull()
            Me(Me.tableLocalizationJob.TopJobIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDirectoryNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationJob.DirectoryColumn)
        End Function

        Public Sub SetDirectoryNull()
            Me(Me.tableLocalizationJob.DirectoryColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsErrorMessageNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationJob.ErrorMessageColumn)
        End Function

        Public Sub SetErrorMessageNull()
            Me(Me.tableLocalizationJob.ErrorMessageColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    <Global.System.Serializable(), _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")> _
    Partial Public Class LocalizationJobFileDataTable
        Inherits Global.System.Data.TypedTableBase(Of LocalizationJobFileRow)
        Private columnFileID As Global.System.Data.DataColumn
        Private columnJobID As Global.System.Data.DataColumn
        Private columnInFileID As Global.System.Data.DataColumn
        Private columnFileName As Global.System.Data.DataColumn
        Private columnFileSize As Global.System.Data.DataColumn
        Private columnSourceLanguage As Global.System.Data.DataColumn
        Private columnTargetLanguage As Global.System.Data.DataColumn
        Private columnErrorMessage As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "LocalizationJobFile"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property FileIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileID
            End Get
        End Property

        Public ReadOnly Property JobIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnJobID
            End Get
        End Property

        Public ReadOnly Property InFileIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnInFileID
            End Get
        End Property

        Public ReadOnly Property FileNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileName
            End Get
        End Property

        Public ReadOnly Property FileSizeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileSize
            End Get
        End Property

        Public ReadOnly Property SourceLanguageColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSourceLanguage
            End Get
        End Property

        Public ReadOnly Property TargetLanguageColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTargetLanguage
            End Get
        End Property

        Public ReadOnly Property ErrorMessageColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnErrorMessage
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As LocalizationJobFileRow
            Get
                Return CType(Me.Rows(index), LocalizationJobFileRow)
            End Get
        End Property

        Public Overloads Sub AddLocalizationJobFileRow(ByVal row As LocalizationJobFileRow)
            Me.Rows.Add(row)
        End Sub

        Public Function FindByFileID(ByVal FileID As Long) As LocalizationJobFileRow
            Return CType(Me.Rows.Find(New Object() {FileID}), LocalizationJobFileRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As LocalizationJobFileDataTable = CType(MyBase.Clone, LocalizationJobFileDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New LocalizationJobFileDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnFileID = MyBase.Columns("FileID")
            Me.columnJobID = MyBase.Columns("JobID")
            Me.columnInFileID = MyBase.Columns("InFileID")
            Me.columnFileName = MyBase.Columns("FileName")
            Me.columnFileSize = MyBase.Columns("FileSize")
            Me.columnSourceLanguage = MyBase.Columns("SourceLanguage")
            Me.columnTargetLanguage = MyBase.Columns("TargetLanguage")
            Me.columnErrorMessage = MyBase.Columns("ErrorMessage")
        End Sub

        Private Sub InitClass()
            Me.columnFileID = New Global.System.Data.DataColumn("FileID", GetType(Int64), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileID)
            Me.columnJobID = New Global.System.Data.DataColumn("JobID", GetType(Int64), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnJobID)
            Me.columnInFileID = New Global.System.Data.DataColumn("InFileID", GetType(Int64), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInFileID)
            Me.columnFileName = New Global.System.Data.DataColumn("FileName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileName)
            Me.columnFileSize = New Global.System.Data.DataColumn("FileSize", GetType(Int64), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileSize)
            Me.columnSourceLanguage = New Global.System.Data.DataColumn("SourceLanguage", GetType(Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSourceLanguage)
            Me.columnTargetLanguage = New Global.System.Data.DataColumn("TargetLanguage", GetType(Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTargetLanguage)
            Me.columnErrorMessage = New Global.System.Data.DataColumn("ErrorMessage", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnErrorMessage)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnFileID}, True))
            Me.columnFileID.AllowDBNull = False
            Me.columnFileID.Unique = True
            Me.columnJobID.AllowDBNull = False
            Me.columnFileName.AllowDBNull = False
            Me.columnFileName.MaxLength = 255
            Me.columnErrorMessage.MaxLength = 2000
        End Sub

        Public Function NewLocalizationJobFileRow() As LocalizationJobFileRow
            Return CType(Me.NewRow, LocalizationJobFileRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New LocalizationJobFileRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(LocalizationJobFileRow)
        End Function
    End Class

    Partial Public Class LocalizationJobFileRow
        Inherits Global.System.Data.DataRow

        Private tableLocalizationJobFile As LocalizationJobFileDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableLocalizationJobFile = CType(Me.Table, LocalizationJobFileDataTable)
        End Sub

        Public Property FileID() As Long
            Get
                Return CType(Me(Me.tableLocalizationJobFile.FileIDColumn), Long)
            End Get
            Set(ByVal value As Long)
                Me(Me.tableLocalizationJobFile.FileIDColumn) = value
            End Set
        End Property

        Public Property JobID() As Long
            Get
                Return CType(Me(Me.tableLocalizationJobFile.JobIDColumn), Long)
            End Get
            Set(ByVal value As Long)
                Me(Me.tableLocalizationJobFile.JobIDColumn) = value
            End Set
        End Property

        Public Property InFileID() As Long
            Get
                Try
                    Return CType(Me(Me.tableLocalizationJobFile.InFileIDColumn), Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'InFileID' in table 'LocalizationJobFile' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Long)
                Me(Me.tableLocalizationJobFile.InFileIDColumn) = value
            End Set
        End Property

        Public Property FileName() As String
            Get
                Return CType(Me(Me.tableLocalizationJobFile.FileNameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableLocalizationJobFile.FileNameColumn) = value
            End Set
        End Property

        Public Property FileSize() As Long
            Get
                Try
                    Return CType(Me(Me.tableLocalizationJobFile.FileSizeColumn), Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileSize' in table 'LocalizationJobFile' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Long)
                Me(Me.tableLocalizationJobFile.FileSizeColumn) = value
            End Set
        End Property

        Public Property SourceLanguage() As Integer
            Get
                Try
                    Return CType(Me(Me.tableLocalizationJobFile.SourceLanguageColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SourceLanguage' in table 'LocalizationJobFile' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLocalizationJobFile.SourceLanguageColumn) = value
            End Set
        End Property

        Public Property TargetLanguage() As Integer
            Get
                Try
                    Return CType(Me(Me.tableLocalizationJobFile.TargetLanguageColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'TargetLanguage' in table 'LocalizationJobFile' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLocalizationJobFile.TargetLanguageColumn) = value
            End Set
        End Property

        Public Property ErrorMessage() As String
            Get
                Try
                    Return CType(Me(Me.tableLocalizationJobFile.ErrorMessageColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ErrorMessage' in table 'LocalizationJobFile' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLocalizationJobFile.ErrorMessageColumn) = value
            End Set
        End Property

        Public Function IsInFileIDNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationJobFile.InFileIDColumn)
        End Function

        Public Sub SetInFileIDNull()
            Me(Me.tableLocalizationJobFile.InFileIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileSizeNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationJobFile.FileSizeColumn)
        End Function

        Public Sub SetFileSizeNull()
            Me(Me.tableLocalizationJobFile.FileSizeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSourceLanguageNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationJobFile.SourceLanguageColumn)
        End Function

        Public Sub SetSourceLanguageNull()
            Me(Me.tableLocalizationJobFile.SourceLanguageColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsTargetLanguageNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationJobFile.TargetLanguageColumn)
        End Function

        Public Sub SetTargetLanguageNull()
            Me(Me.tableLocalizationJobFile.TargetLanguageColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsErrorMessageNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationJobFile.ErrorMessageColumn)
        End Function

        Public Sub SetErrorMessageNull()
            Me(Me.tableLocalizationJobFile.ErrorMessageColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    <Global.System.Serializable(), _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")> _
    Partial Public Class LocalizationSkeletonDataTable
        Inherits Global.System.Data.TypedTableBase(Of LocalizationSkeletonRow)
        Private columnSkeletonID As Global.System.Data.DataColumn
        Private columnJobID As Global.System.Data.DataColumn
        Private columnItemID As Global.System.Data.DataColumn
        Private columnItemType As Global.System.Data.DataColumn
        Private columnTitle As Global.System.Data.DataColumn
        Private columnSourceLanguage As Global.System.Data.DataColumn
        Private columnLastEditDate As Global.System.Data.DataColumn
        Private columnFileName As Global.System.Data.DataColumn
        Private columnSkeleton As Global.System.Data.DataColumn
        Private columnErrorMessage As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "LocalizationSkeleton"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property SkeletonIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSkeletonID
            End Get
        End Property

        Public ReadOnly Property JobIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnJobID
            End Get
        End Property

        Public ReadOnly Property ItemIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnItemID
            End Get
        End Property

        Public ReadOnly Property ItemTypeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnItemType
            End Get
        End Property

        Public ReadOnly Property TitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTitle
            End Get
        End Property

        Public ReadOnly Property SourceLanguageColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSourceLanguage
            End Get
        End Property

        Public ReadOnly Property LastEditDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLastEditDate
            End Get
        End Property

        Public ReadOnly Property FileNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileName
            End Get
        End Property

        Public ReadOnly Property SkeletonColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSkeleton
            End Get
        End Property

        Public ReadOnly Property ErrorMessageColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnErrorMessage
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As LocalizationSkeletonRow
            Get
                Return CType(Me.Rows(index), LocalizationSkeletonRow)
            End Get
        End Property

        Public Overloads Sub AddLocalizationSkeletonRow(ByVal row As LocalizationSkeletonRow)
            Me.Rows.Add(row)
        End Sub

        Public Function FindBySkeletonID(ByVal SkeletonID As Long) As LocalizationSkeletonRow
            Return CType(Me.Rows.Find(New Object() {SkeletonID}), LocalizationSkeletonRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As LocalizationSkeletonDataTable = CType(MyBase.Clone, LocalizationSkeletonDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New LocalizationSkeletonDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnSkeletonID = MyBase.Columns("SkeletonID")
            Me.columnJobID = MyBase.Columns("JobID")
            Me.columnItemID = MyBase.Columns("ItemID")
            Me.columnItemType = MyBase.Columns("ItemType")
            Me.columnTitle = MyBase.Columns("Title")
            Me.columnSourceLanguage = MyBase.Columns("SourceLanguage")
            Me.columnLastEditDate = MyBase.Columns("LastEditDate")
            Me.columnFileName = MyBase.Columns("FileName")
            Me.columnSkeleton = MyBase.Columns("Skeleton")
            Me.columnErrorMessage = MyBase.Columns("ErrorMessage")
        End Sub

        Private Sub InitClass()
            Me.columnSkeletonID = New Global.System.Data.DataColumn("SkeletonID", GetType(Int64), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSkeletonID)
            Me.columnJobID = New Global.System.Data.DataColumn("JobID", GetType(Int64), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnJobID)
            Me.columnItemID = New Global.System.Data.DataColumn("ItemID", GetType(Int64), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnItemID)
            Me.columnItemType = New Global.System.Data.DataColumn("ItemType", GetType(Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnItemType)
            Me.columnTitle = New Global.System.Data.DataColumn("Title", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTitle)
            Me.columnSourceLanguage = New Global.System.Data.DataColumn("SourceLanguage", GetType(Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSourceLanguage)
            Me.columnLastEditDate = New Global.System.Data.DataColumn("LastEditDate", GetType(DateTime), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLastEditDate)
            Me.columnFileName = New Global.System.Data.DataColumn("FileName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileName)
            Me.columnSkeleton = New Global.System.Data.DataColumn("Skeleton", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSkeleton)
            Me.columnErrorMessage = New Global.System.Data.DataColumn("ErrorMessage", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnErrorMessage)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnSkeletonID}, True))
            Me.columnSkeletonID.AllowDBNull = False
            Me.columnSkeletonID.Unique = True
            Me.columnJobID.AllowDBNull = False
            Me.columnItemID.AllowDBNull = False
            Me.columnItemType.AllowDBNull = False
            Me.columnTitle.AllowDBNull = False
            Me.columnTitle.MaxLength = 255
            Me.columnSourceLanguage.AllowDBNull = False
            Me.columnFileName.MaxLength = 255
            Me.columnSkeleton.MaxLength = 1073741823
            Me.columnErrorMessage.MaxLength = 2000
        End Sub

        Public Function NewLocalizationSkeletonRow() As LocalizationSkeletonRow
            Return CType(Me.NewRow, LocalizationSkeletonRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New LocalizationSkeletonRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(LocalizationSkeletonRow)
        End Function
    End Class

    Partial Public Class LocalizationSkeletonRow
        Inherits Global.System.Data.DataRow

        Private tableLocalizationSkeleton As LocalizationSkeletonDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableLocalizationSkeleton = CType(Me.Table, LocalizationSkeletonDataTable)
        End Sub

        Public Property SkeletonID() As Long
            Get
                Return CType(Me(Me.tableLocalizationSkeleton.SkeletonIDColumn), Long)
            End Get
            Set(ByVal value As Long)
                Me(Me.tableLocalizationSkeleton.SkeletonIDColumn) = value
            End Set
        End Property

        Public Property JobID() As Long
            Get
                Return CType(Me(Me.tableLocalizationSkeleton.JobIDColumn), Long)
            End Get
            Set(ByVal value As Long)
                Me(Me.tableLocalizationSkeleton.JobIDColumn) = value
            End Set
        End Property

        Public Property ItemID() As Long
            Get
                Return CType(Me(Me.tableLocalizationSkeleton.ItemIDColumn), Long)
            End Get
            Set(ByVal value As Long)
                Me(Me.tableLocalizationSkeleton.ItemIDColumn) = value
            End Set
        End Property

        Public Property ItemType() As Integer
            Get
                Return CType(Me(Me.tableLocalizationSkeleton.ItemTypeColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLocalizationSkeleton.ItemTypeColumn) = value
            End Set
        End Property

        Public Property Title() As String
            Get
                Return CType(Me(Me.tableLocalizationSkeleton.TitleColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableLocalizationSkeleton.TitleColumn) = value
            End Set
        End Property

        Public Property SourceLanguage() As Integer
            Get
                Return CType(Me(Me.tableLocalizationSkeleton.SourceLanguageColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLocalizationSkeleton.SourceLanguageColumn) = value
            End Set
        End Property

        Public Property LastEditDate() As Date
            Get
                Try
                    Return CType(Me(Me.tableLocalizationSkeleton.LastEditDateColumn), Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LastEditDate' in table 'LocalizationSkeleton' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Date)
                Me(Me.tableLocalizationSkeleton.LastEditDateColumn) = value
            End Set
        End Property

        Public Property FileName() As String
            Get
                Try
                    Return CType(Me(Me.tableLocalizationSkeleton.FileNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileName' in table 'LocalizationSkeleton' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLocalizationSkeleton.FileNameColumn) = value
            End Set
        End Property

        Public Property Skeleton() As String
            Get
                Try
                    Return CType(Me(Me.tableLocalizationSkeleton.SkeletonColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Skeleton' in table 'LocalizationSkeleton' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLocalizationSkeleton.SkeletonColumn) = value
            End Set
        End Property

        Public Property ErrorMessage() As String
            Get
                Try
                    Return CType(Me(Me.tableLocalizationSkeleton.ErrorMessageColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ErrorMessage' in table 'LocalizationSkeleton' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLocalizationSkeleton.ErrorMessageColumn) = value
            End Set
        End Property

        Public Function IsLastEditDateNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationSkeleton.LastEditDateColumn)
        End Function

        Public Sub SetLastEditDateNull()
            Me(Me.tableLocalizationSkeleton.LastEditDateColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileNameNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationSkeleton.FileNameColumn)
        End Function

        Public Sub SetFileNameNull()
            Me(Me.tableLocalizationSkeleton.FileNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSkeletonNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationSkeleton.SkeletonColumn)
        End Function

        Public Sub SetSkeletonNull()
            Me(Me.tableLocalizationSkeleton.SkeletonColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsErrorMessageNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationSkeleton.ErrorMessageColumn)
        End Function

        Public Sub SetErrorMessageNull()
            Me(Me.tableLocalizationSkeleton.ErrorMessageColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    <Global.System.Serializable(), _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")> _
    Partial Public Class LocalizationTargetDataTable
        Inherits Global.System.Data.TypedTableBase(Of LocalizationTargetRow)
        Private columnTargetID As Global.System.Data.DataColumn
        Private columnSkeletonID As Global.System.Data.DataColumn
        Private columnInFileID As Global.System.Data.DataColumn
        Private columnTargetLanguage As Global.System.Data.DataColumn
        Private columnLastEditDate As Global.System.Data.DataColumn
        Private columnFileName As Global.System.Data.DataColumn
        Private columnState As Global.System.Data.DataColumn
        Private columnOriginalID As Global.System.Data.DataColumn
        Private columnErrorMessage As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "LocalizationTarget"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property TargetIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTargetID
            End Get
        End Property

        Public ReadOnly Property SkeletonIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSkeletonID
            End Get
        End Property

        Public ReadOnly Property InFileIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnInFileID
            End Get
        End Property

        Public ReadOnly Property TargetLanguageColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTargetLanguage
            End Get
        End Property

        Public ReadOnly Property LastEditDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLastEditDate
            End Get
        End Property

        Public ReadOnly Property FileNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileName
            End Get
        End Property

        Public ReadOnly Property StateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnState
            End Get
        End Property

        Public ReadOnly Property OriginalIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOriginalID
            End Get
        End Property

        Public ReadOnly Property ErrorMessageColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnErrorMessage
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As LocalizationTargetRow
            Get
                Return CType(Me.Rows(index), LocalizationTargetRow)
            End Get
        End Property

        Public Overloads Sub AddLocalizationTargetRow(ByVal row As LocalizationTargetRow)
            Me.Rows.Add(row)
        End Sub

        Public Function FindByTargetID(ByVal TargetID As Long) As LocalizationTargetRow
            Return CType(Me.Rows.Find(New Object() {TargetID}), LocalizationTargetRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As LocalizationTargetDataTable = CType(MyBase.Clone, LocalizationTargetDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New LocalizationTargetDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnTargetID = MyBase.Columns("TargetID")
            Me.columnSkeletonID = MyBase.Columns("SkeletonID")
            Me.columnInFileID = MyBase.Columns("InFileID")
            Me.columnTargetLanguage = MyBase.Columns("TargetLanguage")
            Me.columnLastEditDate = MyBase.Columns("LastEditDate")
            Me.columnFileName = MyBase.Columns("FileName")
            Me.columnState = MyBase.Columns("State")
            Me.columnOriginalID = MyBase.Columns("OriginalID")
            Me.columnErrorMessage = MyBase.Columns("ErrorMessage")
        End Sub

        Private Sub InitClass()
            Me.columnTargetID = New Global.System.Data.DataColumn("TargetID", GetType(Int64), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTargetID)
            Me.columnSkeletonID = New Global.System.Data.DataColumn("SkeletonID", GetType(Int64), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSkeletonID)
            Me.columnInFileID = New Global.System.Data.DataColumn("InFileID", GetType(Int64), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInFileID)
            Me.columnTargetLanguage = New Global.System.Data.DataColumn("TargetLanguage", GetType(Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTargetLanguage)
            Me.columnLastEditDate = New Global.System.Data.DataColumn("LastEditDate", GetType(DateTime), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLastEditDate)
            Me.columnFileName = New Global.System.Data.DataColumn("FileName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileName)
            Me.columnState = New Global.System.Data.DataColumn("State", GetType(Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnState)
            Me.columnOriginalID = New Global.System.Data.DataColumn("OriginalID", GetType(Int64), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOriginalID)
            Me.columnErrorMessage = New Global.System.Data.DataColumn("ErrorMessage", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnErrorMessage)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnTargetID}, True))
            Me.columnTargetID.AllowDBNull = False
            Me.columnTargetID.Unique = True
            Me.columnFileName.AllowDBNull = False
            Me.columnFileName.MaxLength = 255
            Me.columnState.AllowDBNull = False
            Me.columnErrorMessage.MaxLength = 2000
        End Sub

        Public Function NewLocalizationTargetRow() As LocalizationTargetRow
            Return CType(Me.NewRow, LocalizationTargetRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New LocalizationTargetRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(LocalizationTargetRow)
        End Function
    End Class

    Partial Public Class LocalizationTargetRow
        Inherits Global.System.Data.DataRow

        Private tableLocalizationTarget As LocalizationTargetDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableLocalizationTarget = CType(Me.Table, LocalizationTargetDataTable)
        End Sub

        Public Property TargetID() As Long
            Get
                Return CType(Me(Me.tableLocalizationTarget.TargetIDColumn), Long)
            End Get
            Set(ByVal value As Long)
                Me(Me.tableLocalizationTarget.TargetIDColumn) = value
            End Set
        End Property

        Public Property SkeletonID() As Long
            Get
                Try
                    Return CType(Me(Me.tableLocalizationTarget.SkeletonIDColumn), Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SkeletonID' in table 'LocalizationTarget' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Long)
                Me(Me.tableLocalizationTarget.SkeletonIDColumn) = value
            End Set
        End Property

        Public Property InFileID() As Long
            Get
                Try
                    Return CType(Me(Me.tableLocalizationTarget.InFileIDColumn), Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'InFileID' in table 'LocalizationTarget' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Long)
                Me(Me.tableLocalizationTarget.InFileIDColumn) = value
            End Set
        End Property

        Public Property TargetLanguage() As Integer
            Get
                Try
                    Return CType(Me(Me.tableLocalizationTarget.TargetLanguageColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'TargetLanguage' in table 'LocalizationTarget' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLocalizationTarget.TargetLanguageColumn) = value
            End Set
        End Property

        Public Property LastEditDate() As Date
            Get
                Try
                    Return CType(Me(Me.tableLocalizationTarget.LastEditDateColumn), Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LastEditDate' in table 'LocalizationTarget' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Date)
                Me(Me.tableLocalizationTarget.LastEditDateColumn) = value
            End Set
        End Property

        Public Property FileName() As String
            Get
                Return CType(Me(Me.tableLocalizationTarget.FileNameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableLocalizationTarget.FileNameColumn) = value
            End Set
        End Property

        Public Property State() As Integer
            Get
                Return CType(Me(Me.tableLocalizationTarget.StateColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLocalizationTarget.StateColumn) = value
            End Set
        End Property

        Public Property OriginalID() As Long
            Get
                Try
                    Return CType(Me(Me.tableLocalizationTarget.OriginalIDColumn), Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'OriginalID' in table 'LocalizationTarget' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Long)
                Me(Me.tableLocalizationTarget.OriginalIDColumn) = value
            End Set
        End Property

        Public Property ErrorMessage() As String
            Get
                Try
                    Return CType(Me(Me.tableLocalizationTarget.ErrorMessageColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ErrorMessage' in table 'LocalizationTarget' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLocalizationTarget.ErrorMessageColumn) = value
            End Set
        End Property

        Public Function IsSkeletonIDNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationTarget.SkeletonIDColumn)
        End Function

        Public Sub SetSkeletonIDNull()
            Me(Me.tableLocalizationTarget.SkeletonIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsInFileIDNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationTarget.InFileIDColumn)
        End Function

        Public Sub SetInFileIDNull()
            Me(Me.tableLocalizationTarget.InFileIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsTargetLanguageNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationTarget.TargetLanguageColumn)
        End Function

        Public Sub SetTargetLanguageNull()
            Me(Me.tableLocalizationTarget.TargetLanguageColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsLastEditDateNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationTarget.LastEditDateColumn)
        End Function

        Public Sub SetLastEditDateNull()
            Me(Me.tableLocalizationTarget.LastEditDateColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsOriginalIDNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationTarget.OriginalIDColumn)
        End Function

        Public Sub SetOriginalIDNull()
            Me(Me.tableLocalizationTarget.OriginalIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsErrorMessageNull() As Boolean
            Return Me.IsNull(Me.tableLocalizationTarget.ErrorMessageColumn)
        End Function

        Public Sub SetErrorMessageNull()
            Me(Me.tableLocalizationTarget.ErrorMessageColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
End Class

End Namespace

Namespace Global.Jallavik.Cms.LocalizationJobDataSetTableAdapters

    ''' <summary>Reads and writes localizationjobtable, the table behind LocalizationJobDataSet.LocalizationJob.</summary>
    <Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
     Global.System.ComponentModel.ToolboxItem(True)> _
    Partial Public Class LocalizationJobTableAdapter
        Inherits Global.System.ComponentModel.Component

        Private _adapter As Global.System.Data.SqlClient.SqlDataAdapter
        Private _connection As Global.System.Data.SqlClient.SqlConnection
        Private _clearBeforeFill As Boolean = True

        Public Sub New(ByVal connectionStringSettings As Global.System.Configuration.ConnectionStringSettings)
            MyBase.New()
            Me._connection = New Global.System.Data.SqlClient.SqlConnection(connectionStringSettings.ConnectionString)
            Me.InitAdapter()
        End Sub

        Public Property Connection() As Global.System.Data.SqlClient.SqlConnection
            Get
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.SqlClient.SqlConnection)
                Me._connection = value
                Me._adapter.InsertCommand.Connection = value
                Me._adapter.UpdateCommand.Connection = value
                Me._adapter.DeleteCommand.Connection = value
            End Set
        End Property

        Public Property ClearBeforeFill() As Boolean
            Get
                Return Me._clearBeforeFill
            End Get
            Set(ByVal value As Boolean)
                Me._clearBeforeFill = value
            End Set
        End Property

        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.SqlClient.SqlDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            tableMapping.DataSetTable = "LocalizationJob"
            tableMapping.ColumnMappings.Add("JobID", "JobID")
            tableMapping.ColumnMappings.Add("ParentJobID", "ParentJobID")
            tableMapping.ColumnMappings.Add("TopJobID", "TopJobID")
            tableMapping.ColumnMappings.Add("JobType", "JobType")
            tableMapping.ColumnMappings.Add("JobTitle", "JobTitle")
            tableMapping.ColumnMappings.Add("StartTime", "StartTime")
            tableMapping.ColumnMappings.Add("UserID", "UserID")
            tableMapping.ColumnMappings.Add("State", "State")
            tableMapping.ColumnMappings.Add("CurrentStep", "CurrentStep")
            tableMapping.ColumnMappings.Add("TotalSteps", "TotalSteps")
            tableMapping.ColumnMappings.Add("Directory", "Directory")
            tableMapping.ColumnMappings.Add("ErrorMessage", "ErrorMessage")
            Me._adapter.TableMappings.Add(tableMapping)
            Me._adapter.DeleteCommand = New Global.System.Data.SqlClient.SqlCommand()
            Me._adapter.DeleteCommand.Connection = Me.Connection
            Me._adapter.DeleteCommand.CommandText = "DELETE FROM localizationjobtable WHERE JobID = @Original_JobID"
            Me._adapter.DeleteCommand.CommandType = Global.System.Data.CommandType.Text
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Original_JobID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "JobID", Global.System.Data.DataRowVersion.Original, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand = New Global.System.Data.SqlClient.SqlCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            Me._adapter.InsertCommand.CommandText = "INSERT INTO localizationjobtable (JobID, ParentJobID, TopJobID, JobType, JobTitle, StartTime, UserID, State, CurrentStep, TotalSteps, Directory, ErrorMessage) VALUES (@JobID, @ParentJobID, @TopJobID, @JobType, @JobTitle, @StartTime, @UserID, @State, @CurrentStep, @TotalSteps, @Directory, @ErrorMessage)"
            Me._adapter.InsertCommand.CommandType = Global.System.Data.CommandType.Text
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@JobID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "JobID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ParentJobID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ParentJobID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@TopJobID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "TopJobID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@JobType", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "JobType", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@JobTitle", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "JobTitle", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@StartTime", Global.System.Data.SqlDbType.DateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "StartTime", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@UserID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "UserID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@State", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "State", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@CurrentStep", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "CurrentStep", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@TotalSteps", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "TotalSteps", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Directory", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "Directory", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ErrorMessage", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ErrorMessage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand = New Global.System.Data.SqlClient.SqlCommand()
            Me._adapter.UpdateCommand.Connection = Me.Connection
            Me._adapter.UpdateCommand.CommandText = "UPDATE localizationjobtable SET ParentJobID = @ParentJobID, TopJobID = @TopJobID, JobType = @JobType, JobTitle = @JobTitle, StartTime = @StartTime, UserID = @UserID, State = @State, CurrentStep = @CurrentStep, TotalSteps = @TotalSteps, Directory = @Directory, ErrorMessage = @ErrorMessage WHERE JobID = @Original_JobID"
            Me._adapter.UpdateCommand.CommandType = Global.System.Data.CommandType.Text
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ParentJobID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ParentJobID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@TopJobID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "TopJobID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@JobType", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "JobType", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@JobTitle", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "JobTitle", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@StartTime", Global.System.Data.SqlDbType.DateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "StartTime", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@UserID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "UserID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@State", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "State", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@CurrentStep", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "CurrentStep", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@TotalSteps", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "TotalSteps", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Directory", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "Directory", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ErrorMessage", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ErrorMessage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Original_JobID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "JobID", Global.System.Data.DataRowVersion.Original, False, Nothing, "", "", ""))
        End Sub

        Private Function SelectCommand(ByVal whereClause As String) As Global.System.Data.SqlClient.SqlCommand
            Dim command As New Global.System.Data.SqlClient.SqlCommand("SELECT JobID, ParentJobID, TopJobID, JobType, JobTitle, StartTime, UserID, State, CurrentStep, TotalSteps, Directory, ErrorMessage FROM localizationjobtable WHERE " & whereClause, Me.Connection)
            command.CommandType = Global.System.Data.CommandType.Text
            Return command
        End Function

        Private Function GetDataBy(ByVal command As Global.System.Data.SqlClient.SqlCommand) As LocalizationJobDataSet.LocalizationJobDataTable
            Me._adapter.SelectCommand = command
            Dim dataTable As New LocalizationJobDataSet.LocalizationJobDataTable()
            Me._adapter.Fill(dataTable)
            Return dataTable
        End Function

        Public Overridable Function GetDataByID(ByVal JobID As Long) As LocalizationJobDataSet.LocalizationJobDataTable
            Dim command As Global.System.Data.SqlClient.SqlCommand = Me.SelectCommand("JobID = @JobID")
            command.Parameters.Add("@JobID", Global.System.Data.SqlDbType.BigInt).Value = JobID
            Return Me.GetDataBy(command)
        End Function

        Public Overridable Function GetDataByUserID(ByVal UserID As Long) As LocalizationJobDataSet.LocalizationJobDataTable
            Dim command As Global.System.Data.SqlClient.SqlCommand = Me.SelectCommand("UserID = @UserID ORDER BY JobID DESC")
            command.Parameters.Add("@UserID", Global.System.Data.SqlDbType.BigInt).Value = UserID
            Return Me.GetDataBy(command)
        End Function

        Public Overridable Function GetDataByParentJobID(ByVal ParentJobID As Long) As LocalizationJobDataSet.LocalizationJobDataTable
            Dim command As Global.System.Data.SqlClient.SqlCommand = Me.SelectCommand("ParentJobID = @ParentJobID ORDER BY JobID")
            command.Parameters.Add("@ParentJobID", Global.System.Data.SqlDbType.BigInt).Value = ParentJobID
            Return Me.GetDataBy(command)
        End Function

        Public Overridable Overloads Function Update(ByVal dataTable As LocalizationJobDataSet.LocalizationJobDataTable) As Integer
            Return Me._adapter.Update(dataTable)
        End Function

        Public Overridable Overloads Function Update(ByVal dataRow As LocalizationJobDataSet.LocalizationJobRow) As Integer
            Return Me._adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function
    End Class

    ''' <summary>Reads and writes localizationjobfiletable, the table behind LocalizationJobDataSet.LocalizationJobFile.</summary>
    <Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
     Global.System.ComponentModel.ToolboxItem(True)> _
    Partial Public Class LocalizationJobFileTableAdapter
        Inherits Global.System.ComponentModel.Component

        Private _adapter As Global.System.Data.SqlClient.SqlDataAdapter
        Private _connection As Global.System.Data.SqlClient.SqlConnection
        Private _clearBeforeFill As Boolean = True

        Public Sub New(ByVal connectionStringSettings As Global.System.Configuration.ConnectionStringSettings)
            MyBase.New()
            Me._connection = New Global.System.Data.SqlClient.SqlConnection(connectionStringSettings.ConnectionString)
            Me.InitAdapter()
        End Sub

        Public Property Connection() As Global.System.Data.SqlClient.SqlConnection
            Get
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.SqlClient.SqlConnection)
                Me._connection = value
                Me._adapter.InsertCommand.Connection = value
                Me._adapter.UpdateCommand.Connection = value
                Me._adapter.DeleteCommand.Connection = value
            End Set
        End Property

        Public Property ClearBeforeFill() As Boolean
            Get
                Return Me._clearBeforeFill
            End Get
            Set(ByVal value As Boolean)
                Me._clearBeforeFill = value
            End Set
        End Property

        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.SqlClient.SqlDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            tableMapping.DataSetTable = "LocalizationJobFile"
            tableMapping.ColumnMappings.Add("FileID", "FileID")
            tableMapping.ColumnMappings.Add("JobID", "JobID")
            tableMapping.ColumnMappings.Add("InFileID", "InFileID")
            tableMapping.ColumnMappings.Add("FileName", "FileName")
            tableMapping.ColumnMappings.Add("FileSize", "FileSize")
            tableMapping.ColumnMappings.Add("SourceLanguage", "SourceLanguage")
            tableMapping.ColumnMappings.Add("TargetLanguage", "TargetLanguage")
            tableMapping.ColumnMappings.Add("ErrorMessage", "ErrorMessage")
            Me._adapter.TableMappings.Add(tableMapping)
            Me._adapter.DeleteCommand = New Global.System.Data.SqlClient.SqlCommand()
            Me._adapter.DeleteCommand.Connection = Me.Connection
            Me._adapter.DeleteCommand.CommandText = "DELETE FROM localizationjobfiletable WHERE FileID = @Original_FileID"
            Me._adapter.DeleteCommand.CommandType = Global.System.Data.CommandType.Text
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Original_FileID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "FileID", Global.System.Data.DataRowVersion.Original, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand = New Global.System.Data.SqlClient.SqlCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            Me._adapter.InsertCommand.CommandText = "INSERT INTO localizationjobfiletable (FileID, JobID, InFileID, FileName, FileSize, SourceLanguage, TargetLanguage, ErrorMessage) VALUES (@FileID, @JobID, @InFileID, @FileName, @FileSize, @SourceLanguage, @TargetLanguage, @ErrorMessage)"
            Me._adapter.InsertCommand.CommandType = Global.System.Data.CommandType.Text
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@FileID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "FileID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@JobID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "JobID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@InFileID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "InFileID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@FileName", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "FileName", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@FileSize", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "FileSize", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@SourceLanguage", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "SourceLanguage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@TargetLanguage", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "TargetLanguage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ErrorMessage", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ErrorMessage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand = New Global.System.Data.SqlClient.SqlCommand()
            Me._adapter.UpdateCommand.Connection = Me.Connection
            Me._adapter.UpdateCommand.CommandText = "UPDATE localizationjobfiletable SET JobID = @JobID, InFileID = @InFileID, FileName = @FileName, FileSize = @FileSize, SourceLanguage = @SourceLanguage, TargetLanguage = @TargetLanguage, ErrorMessage = @ErrorMessage WHERE FileID = @Original_FileID"
            Me._adapter.UpdateCommand.CommandType = Global.System.Data.CommandType.Text
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@JobID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "JobID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@InFileID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "InFileID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@FileName", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "FileName", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@FileSize", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "FileSize", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@SourceLanguage", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "SourceLanguage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@TargetLanguage", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "TargetLanguage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ErrorMessage", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ErrorMessage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Original_FileID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "FileID", Global.System.Data.DataRowVersion.Original, False, Nothing, "", "", ""))
        End Sub

        Private Function SelectCommand(ByVal whereClause As String) As Global.System.Data.SqlClient.SqlCommand
            Dim command As New Global.System.Data.SqlClient.SqlCommand("SELECT FileID, JobID, InFileID, FileName, FileSize, SourceLanguage, TargetLanguage, ErrorMessage FROM localizationjobfiletable WHERE " & whereClause, Me.Connection)
            command.CommandType = Global.System.Data.CommandType.Text
            Return command
        End Function

        Private Function GetDataBy(ByVal command As Global.System.Data.SqlClient.SqlCommand) As LocalizationJobDataSet.LocalizationJobFileDataTable
            Me._adapter.SelectCommand = command
            Dim dataTable As New LocalizationJobDataSet.LocalizationJobFileDataTable()
            Me._adapter.Fill(dataTable)
            Return dataTable
        End Function

        Public Overridable Function GetDataByID(ByVal FileID As Long) As LocalizationJobDataSet.LocalizationJobFileDataTable
            Dim command As Global.System.Data.SqlClient.SqlCommand = Me.SelectCommand("FileID = @FileID")
            command.Parameters.Add("@FileID", Global.System.Data.SqlDbType.BigInt).Value = FileID
            Return Me.GetDataBy(command)
        End Function

        Public Overridable Function GetDataByJobID(ByVal JobID As Long) As LocalizationJobDataSet.LocalizationJobFileDataTable
            Dim command As Global.System.Data.SqlClient.SqlCommand = Me.SelectCommand("JobID = @JobID ORDER BY FileID")
            command.Parameters.Add("@JobID", Global.System.Data.SqlDbType.BigInt).Value = JobID
            Return Me.GetDataBy(command)
        End Function

        Public Overridable Function GetDataByInFileID(ByVal InFileID As Long) As LocalizationJobDataSet.LocalizationJobFileDataTable
            Dim command As Global.System.Data.SqlClient.SqlCommand = Me.SelectCommand("InFileID = @InFileID ORDER BY FileID")
            command.Parameters.Add("@InFileID", Global.System.Data.SqlDbType.BigInt).Value = InFileID
            Return Me.GetDataBy(command)
        End Function

        Public Overridable Overloads Function Update(ByVal dataTable As LocalizationJobDataSet.LocalizationJobFileDataTable) As Integer
            Return Me._adapter.Update(dataTable)
        End Function

        Public Overridable Overloads Function Update(ByVal dataRow As LocalizationJobDataSet.LocalizationJobFileRow) As Integer
            Return Me._adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function
    End Class

    ''' <summary>Reads and writes localizationskeletontable, the table behind LocalizationJobDataSet.LocalizationSkeleton.</summary>
    <Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
     Global.System.ComponentModel.ToolboxItem(True)> _
    Partial Public Class LocalizationSkeletonTableAdapter
        Inherits Global.System.ComponentModel.Component

        Private _adapter As Global.System.Data.SqlClient.SqlDataAdapter
        Private _connection As Global.System.Data.SqlClient.SqlConnection
        Private _clearBeforeFill As Boolean = True

        Public Sub New(ByVal connectionStringSettings As Global.System.Configuration.ConnectionStringSettings)
            MyBase.New()
            Me._connection = New Global.System.Data.SqlClient.SqlConnection(connectionStringSettings.ConnectionString)
            Me.InitAdapter()
        End Sub

        Public Property Connection() As Global.System.Data.SqlClient.SqlConnection
            Get
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.SqlClient.SqlConnection)
                Me._connection = value
                Me._adapter.InsertCommand.Connection = value
                Me._adapter.UpdateCommand.Connection = value
                Me._adapter.DeleteCommand.Connection = value
            End Set
        End Property

        Public Property ClearBeforeFill() As Boolean
            Get
                Return Me._clearBeforeFill
            End Get
            Set(ByVal value As Boolean)
                Me._clearBeforeFill = value
            End Set
        End Property

        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.SqlClient.SqlDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            tableMapping.DataSetTable = "LocalizationSkeleton"
            tableMapping.ColumnMappings.Add("SkeletonID", "SkeletonID")
            tableMapping.ColumnMappings.Add("JobID", "JobID")
            tableMapping.ColumnMappings.Add("ItemID", "ItemID")
            tableMapping.ColumnMappings.Add("ItemType", "ItemType")
            tableMapping.ColumnMappings.Add("Title", "Title")
            tableMapping.ColumnMappings.Add("SourceLanguage", "SourceLanguage")
            tableMapping.ColumnMappings.Add("LastEditDate", "LastEditDate")
            tableMapping.ColumnMappings.Add("FileName", "FileName")
            tableMapping.ColumnMappings.Add("Skeleton", "Skeleton")
            tableMapping.ColumnMappings.Add("ErrorMessage", "ErrorMessage")
            Me._adapter.TableMappings.Add(tableMapping)
            Me._adapter.DeleteCommand = New Global.System.Data.SqlClient.SqlCommand()
            Me._adapter.DeleteCommand.Connection = Me.Connection
            Me._adapter.DeleteCommand.CommandText = "DELETE FROM localizationskeletontable WHERE SkeletonID = @Original_SkeletonID"
            Me._adapter.DeleteCommand.CommandType = Global.System.Data.CommandType.Text
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Original_SkeletonID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "SkeletonID", Global.System.Data.DataRowVersion.Original, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand = New Global.System.Data.SqlClient.SqlCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            Me._adapter.InsertCommand.CommandText = "INSERT INTO localizationskeletontable (SkeletonID, JobID, ItemID, ItemType, Title, SourceLanguage, LastEditDate, FileName, Skeleton, ErrorMessage) VALUES (@SkeletonID, @JobID, @ItemID, @ItemType, @Title, @SourceLanguage, @LastEditDate, @FileName, @Skeleton, @ErrorMessage)"
            Me._adapter.InsertCommand.CommandType = Global.System.Data.CommandType.Text
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@SkeletonID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "SkeletonID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@JobID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "JobID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ItemID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ItemID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ItemType", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ItemType", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Title", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "Title", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@SourceLanguage", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "SourceLanguage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@LastEditDate", Global.System.Data.SqlDbType.DateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "LastEditDate", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@FileName", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "FileName", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Skeleton", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "Skeleton", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ErrorMessage", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ErrorMessage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand = New Global.System.Data.SqlClient.SqlCommand()
            Me._adapter.UpdateCommand.Connection = Me.Connection
            Me._adapter.UpdateCommand.CommandText = "UPDATE localizationskeletontable SET JobID = @JobID, ItemID = @ItemID, ItemType = @ItemType, Title = @Title, SourceLanguage = @SourceLanguage, LastEditDate = @LastEditDate, FileName = @FileName, Skeleton = @Skeleton, ErrorMessage = @ErrorMessage WHERE SkeletonID = @Original_SkeletonID"
            Me._adapter.UpdateCommand.CommandType = Global.System.Data.CommandType.Text
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@JobID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "JobID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ItemID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ItemID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ItemType", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ItemType", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Title", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "Title", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@SourceLanguage", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "SourceLanguage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@LastEditDate", Global.System.Data.SqlDbType.DateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "LastEditDate", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@FileName", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "FileName", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Skeleton", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "Skeleton", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ErrorMessage", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ErrorMessage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Original_SkeletonID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "SkeletonID", Global.System.Data.DataRowVersion.Original, False, Nothing, "", "", ""))
        End Sub

        Private Function SelectCommand(ByVal whereClause As String) As Global.System.Data.SqlClient.SqlCommand
            Dim command As New Global.System.Data.SqlClient.SqlCommand("SELECT SkeletonID, JobID, ItemID, ItemType, Title, SourceLanguage, LastEditDate, FileName, Skeleton, ErrorMessage FROM localizationskeletontable WHERE " & whereClause, Me.Connection)
            command.CommandType = Global.System.Data.CommandType.Text
            Return command
        End Function

        Private Function GetDataBy(ByVal command As Global.System.Data.SqlClient.SqlCommand) As LocalizationJobDataSet.LocalizationSkeletonDataTable
            Me._adapter.SelectCommand = command
            Dim dataTable As New LocalizationJobDataSet.LocalizationSkeletonDataTable()
            Me._adapter.Fill(dataTable)
            Return dataTable
        End Function

        Public Overridable Function GetDataByID(ByVal SkeletonID As Long) As LocalizationJobDataSet.LocalizationSkeletonDataTable
            Dim command As Global.System.Data.SqlClient.SqlCommand = Me.SelectCommand("SkeletonID = @SkeletonID")
            command.Parameters.Add("@SkeletonID", Global.System.Data.SqlDbType.BigInt).Value = SkeletonID
            Return Me.GetDataBy(command)
        End Function

        Public Overridable Function GetDataByJobID(ByVal JobID As Long) As LocalizationJobDataSet.LocalizationSkeletonDataTable
            Dim command As Global.System.Data.SqlClient.SqlCommand = Me.SelectCommand("JobID = @JobID ORDER BY SkeletonID")
            command.Parameters.Add("@JobID", Global.System.Data.SqlDbType.BigInt).Value = JobID
            Return Me.GetDataBy(command)
        End Function

        Public Overridable Function GetDataByFileName(ByVal FileName As String) As LocalizationJobDataSet.LocalizationSkeletonDataTable
            Dim command As Global.System.Data.SqlClient.SqlCommand = Me.SelectCommand("FileName = @FileName")
            command.Parameters.Add("@FileName", Global.System.Data.SqlDbType.NVarChar).Value = FileName
            Return Me.GetDataBy(command)
        End Function

        Public Overridable Function GetSkeletonIDByFilename(ByVal FileName As String) As Long
            Dim command As New Global.System.Data.SqlClient.SqlCommand("SELECT SkeletonID FROM localizationskeletontable WHERE FileName = @FileName", Me.Connection)
            command.Parameters.Add("@FileName", Global.System.Data.SqlDbType.NVarChar).Value = FileName
            Dim previousConnectionState As Global.System.Data.ConnectionState = command.Connection.State
            If ((command.Connection.State And Global.System.Data.ConnectionState.Open) <> Global.System.Data.ConnectionState.Open) Then
                command.Connection.Open()
            End If
            Dim returnValue As Object
            Try
                returnValue = command.ExecuteScalar()
            Finally
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then
                    command.Connection.Close()
                End If
            End Try
            If ((returnValue Is Nothing) OrElse (returnValue.GetType Is GetType(Global.System.DBNull))) Then
                Return 0
            End If
            Return CType(returnValue, Long)
        End Function

        Public Overridable Overloads Function Update(ByVal dataTable As LocalizationJobDataSet.LocalizationSkeletonDataTable) As Integer
            Return Me._adapter.Update(dataTable)
        End Function

        Public Overridable Overloads Function Update(ByVal dataRow As LocalizationJobDataSet.LocalizationSkeletonRow) As Integer
            Return Me._adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function
    End Class

    ''' <summary>Reads and writes localizationtargettable, the table behind LocalizationJobDataSet.LocalizationTarget.</summary>
    <Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
     Global.System.ComponentModel.ToolboxItem(True)> _
    Partial Public Class LocalizationTargetTableAdapter
        Inherits Global.System.ComponentModel.Component

        Private _adapter As Global.System.Data.SqlClient.SqlDataAdapter
        Private _connection As Global.System.Data.SqlClient.SqlConnection
        Private _clearBeforeFill As Boolean = True

        Public Sub New(ByVal connectionStringSettings As Global.System.Configuration.ConnectionStringSettings)
            MyBase.New()
            Me._connection = New Global.System.Data.SqlClient.SqlConnection(connectionStringSettings.ConnectionString)
            Me.InitAdapter()
        End Sub

        Public Property Connection() As Global.System.Data.SqlClient.SqlConnection
            Get
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.SqlClient.SqlConnection)
                Me._connection = value
                Me._adapter.InsertCommand.Connection = value
                Me._adapter.UpdateCommand.Connection = value
                Me._adapter.DeleteCommand.Connection = value
            End Set
        End Property

        Public Property ClearBeforeFill() As Boolean
            Get
                Return Me._clearBeforeFill
            End Get
            Set(ByVal value As Boolean)
                Me._clearBeforeFill = value
            End Set
        End Property

        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.SqlClient.SqlDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            tableMapping.DataSetTable = "LocalizationTarget"
            tableMapping.ColumnMappings.Add("TargetID", "TargetID")
            tableMapping.ColumnMappings.Add("SkeletonID", "SkeletonID")
            tableMapping.ColumnMappings.Add("InFileID", "InFileID")
            tableMapping.ColumnMappings.Add("TargetLanguage", "TargetLanguage")
            tableMapping.ColumnMappings.Add("LastEditDate", "LastEditDate")
            tableMapping.ColumnMappings.Add("FileName", "FileName")
            tableMapping.ColumnMappings.Add("State", "State")
            tableMapping.ColumnMappings.Add("OriginalID", "OriginalID")
            tableMapping.ColumnMappings.Add("ErrorMessage", "ErrorMessage")
            Me._adapter.TableMappings.Add(tableMapping)
            Me._adapter.DeleteCommand = New Global.System.Data.SqlClient.SqlCommand()
            Me._adapter.DeleteCommand.Connection = Me.Connection
            Me._adapter.DeleteCommand.CommandText = "DELETE FROM localizationtargettable WHERE TargetID = @Original_TargetID"
            Me._adapter.DeleteCommand.CommandType = Global.System.Data.CommandType.Text
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Original_TargetID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "TargetID", Global.System.Data.DataRowVersion.Original, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand = New Global.System.Data.SqlClient.SqlCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            Me._adapter.InsertCommand.CommandText = "INSERT INTO localizationtargettable (TargetID, SkeletonID, InFileID, TargetLanguage, LastEditDate, FileName, State, OriginalID, ErrorMessage) VALUES (@TargetID, @SkeletonID, @InFileID, @TargetLanguage, @LastEditDate, @FileName, @State, @OriginalID, @ErrorMessage)"
            Me._adapter.InsertCommand.CommandType = Global.System.Data.CommandType.Text
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@TargetID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "TargetID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@SkeletonID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "SkeletonID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@InFileID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "InFileID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@TargetLanguage", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "TargetLanguage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@LastEditDate", Global.System.Data.SqlDbType.DateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "LastEditDate", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@FileName", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "FileName", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@State", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "State", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@OriginalID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "OriginalID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ErrorMessage", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ErrorMessage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand = New Global.System.Data.SqlClient.SqlCommand()
            Me._adapter.UpdateCommand.Connection = Me.Connection
            Me._adapter.UpdateCommand.CommandText = "UPDATE localizationtargettable SET SkeletonID = @SkeletonID, InFileID = @InFileID, TargetLanguage = @TargetLanguage, LastEditDate = @LastEditDate, FileName = @FileName, State = @State, OriginalID = @OriginalID, ErrorMessage = @ErrorMessage WHERE TargetID = @Original_TargetID"
            Me._adapter.UpdateCommand.CommandType = Global.System.Data.CommandType.Text
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@SkeletonID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "SkeletonID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@InFileID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "InFileID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@TargetLanguage", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "TargetLanguage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@LastEditDate", Global.System.Data.SqlDbType.DateTime, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "LastEditDate", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@FileName", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "FileName", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@State", Global.System.Data.SqlDbType.Int, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "State", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@OriginalID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "OriginalID", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@ErrorMessage", Global.System.Data.SqlDbType.NVarChar, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "ErrorMessage", Global.System.Data.DataRowVersion.Current, False, Nothing, "", "", ""))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@Original_TargetID", Global.System.Data.SqlDbType.BigInt, 0, Global.System.Data.ParameterDirection.Input, 0, 0, "TargetID", Global.System.Data.DataRowVersion.Original, False, Nothing, "", "", ""))
        End Sub

        Private Function SelectCommand(ByVal whereClause As String) As Global.System.Data.SqlClient.SqlCommand
            Dim command As New Global.System.Data.SqlClient.SqlCommand("SELECT TargetID, SkeletonID, InFileID, TargetLanguage, LastEditDate, FileName, State, OriginalID, ErrorMessage FROM localizationtargettable WHERE " & whereClause, Me.Connection)
            command.CommandType = Global.System.Data.CommandType.Text
            Return command
        End Function

        Private Function GetDataBy(ByVal command As Global.System.Data.SqlClient.SqlCommand) As LocalizationJobDataSet.LocalizationTargetDataTable
            Me._adapter.SelectCommand = command
            Dim dataTable As New LocalizationJobDataSet.LocalizationTargetDataTable()
            Me._adapter.Fill(dataTable)
            Return dataTable
        End Function

        Public Overridable Function GetDataByID(ByVal TargetID As Long) As LocalizationJobDataSet.LocalizationTargetDataTable
            Dim command As Global.System.Data.SqlClient.SqlCommand = Me.SelectCommand("TargetID = @TargetID")
            command.Parameters.Add("@TargetID", Global.System.Data.SqlDbType.BigInt).Value = TargetID
            Return Me.GetDataBy(command)
        End Function

        Public Overridable Function GetDataBySklID(ByVal SkeletonID As Long) As LocalizationJobDataSet.LocalizationTargetDataTable
            Dim command As Global.System.Data.SqlClient.SqlCommand = Me.SelectCommand("SkeletonID = @SkeletonID ORDER BY TargetID")
            command.Parameters.Add("@SkeletonID", Global.System.Data.SqlDbType.BigInt).Value = SkeletonID
            Return Me.GetDataBy(command)
        End Function

        Public Overridable Function GetDataByInFileID(ByVal InFileID As Long) As LocalizationJobDataSet.LocalizationTargetDataTable
            Dim command As Global.System.Data.SqlClient.SqlCommand = Me.SelectCommand("InFileID = @InFileID ORDER BY TargetID")
            command.Parameters.Add("@InFileID", Global.System.Data.SqlDbType.BigInt).Value = InFileID
            Return Me.GetDataBy(command)
        End Function

        Public Overridable Function GetDataByNewFilename(ByVal FileName As String, ByVal State As Integer) As LocalizationJobDataSet.LocalizationTargetDataTable
            Dim command As Global.System.Data.SqlClient.SqlCommand = Me.SelectCommand("FileName = @FileName AND State = @State")
            command.Parameters.Add("@FileName", Global.System.Data.SqlDbType.NVarChar).Value = FileName
            command.Parameters.Add("@State", Global.System.Data.SqlDbType.Int).Value = State
            Return Me.GetDataBy(command)
        End Function

        Public Overridable Function GetDataByOriginalIDLanguage(ByVal OriginalID As Long, ByVal TargetLanguage As Integer) As LocalizationJobDataSet.LocalizationTargetDataTable
            Dim command As Global.System.Data.SqlClient.SqlCommand = Me.SelectCommand("OriginalID = @OriginalID AND TargetLanguage = @TargetLanguage")
            command.Parameters.Add("@OriginalID", Global.System.Data.SqlDbType.BigInt).Value = OriginalID
            command.Parameters.Add("@TargetLanguage", Global.System.Data.SqlDbType.Int).Value = TargetLanguage
            Return Me.GetDataBy(command)
        End Function

        Public Overridable Overloads Function Update(ByVal dataTable As LocalizationJobDataSet.LocalizationTargetDataTable) As Integer
            Return Me._adapter.Update(dataTable)
        End Function

        Public Overridable Overloads Function Update(ByVal dataRow As LocalizationJobDataSet.LocalizationTargetRow) As Integer
            Return Me._adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function
    End Class

End Namespace
