' Records localization jobs and their items as job, job file, skeleton and target rows. Each table
' lives in one shared LocalizationJobDataSet and is written through its own table adapter. Each
' Create method builds a new row and gets its identity through GetTableMaxID. It then cuts names,
' titles and text to the column's MaxLength, adds the row to the cached table and saves it at once
' through the matching Update overload. Rows are chained by IDs: sub-jobs to parent and top jobs,
' files to jobs or to another file, skeletons to jobs, and targets to skeletons or files. Find and
' Get methods query the adapters directly.
Imports Jallavik.Cms.DataIO
#Region " Usings "

Imports Jallavik.Cms.ApplicationAPI
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms.DataSets
Imports Jallavik.Cms.Extensions
Imports Jallavik.Cms.Framework.Settings.UrlAliasing
Imports Jallavik.Cms.Instrumentation

#End Region 'Usings

Namespace Global.Jallavik.Cms
#Region "Localization"

#Region "Factories"

    Public Class LocalizationJobFactory

#Region "Construction"

        ''' <summary>
        ''' ReqInfo must not be Nothing, because its connection string is read here. Later, the
        ''' adapters take its ConnectionStringSettings, new jobs take its UserId and GetTableMaxID
        ''' passes it on.
        ''' </summary>
        Public Sub New(
            ByVal ReqInfo As EkRequestInformation
        )
            MyBase.New()
            m_RequestInfo = ReqInfo
            m_ConnectionString = m_RequestInfo.ConnectionString
        End Sub

#End Region 'Construction

#Region "Accessors"

        Protected m_RequestInfo As EkRequestInformation = Nothing
        Protected m_ConnectionString As String = ""

#End Region 'Accessors

#Region "DataTables"

        ''' <summary>
        ''' There is one data set per factory, created on first use. Each row a Create method makes
        ''' is added to it, so the DataTable properties show rows added here, not the separate
        ''' tables the Find methods return.
        ''' </summary>
        Protected m_dsJobs As LocalizationJobDataSet = Nothing
        ''' <summary>
        ''' There is one adapter per table, each Nothing until an Ensure call builds it. The Update
        ''' overloads read these fields directly and do not build them.
        ''' </summary>
        Protected m_taJob As LocalizationJobDataSetTableAdapters.LocalizationJobTableAdapter = Nothing
        Protected m_taZip As LocalizationJobDataSetTableAdapters.LocalizationJobFileTableAdapter = Nothing
        Protected m_taSkl As LocalizationJobDataSetTableAdapters.LocalizationSkeletonTableAdapter = Nothing
        Protected m_taXlf As LocalizationJobDataSetTableAdapters.LocalizationTargetTableAdapter = Nothing

#End Region 'DataTables

#Region "Public Properties"

        ''' <summary>
        ''' Reading any table property creates the shared data set if needed, and all four
        ''' properties return tables of that same data set.
        ''' </summary>
        Public ReadOnly Property JobDataTable() As LocalizationJobDataSet.LocalizationJobDataTable
            Get
                Ensure(m_dsJobs)
                Return m_dsJobs.LocalizationJob
            End Get
        End Property

        Public ReadOnly Property JobFileDataTable() As LocalizationJobDataSet.LocalizationJobFileDataTable
            Get
                Ensure(m_dsJobs)
                Return m_dsJobs.LocalizationJobFile
            End Get
        End Property

        Public ReadOnly Property SkeletonDataTable() As LocalizationJobDataSet.LocalizationSkeletonDataTable
            Get
                Ensure(m_dsJobs)
                Return m_dsJobs.LocalizationSkeleton
            End Get
        End Property

        Public ReadOnly Property TargetDataTable() As LocalizationJobDataSet.LocalizationTargetDataTable
            Get
                Ensure(m_dsJobs)
                Return m_dsJobs.LocalizationTarget
            End Get
        End Property

        ''' <summary>
        ''' Builds the adapter on first access, so once this has been read the job-row Update
        ''' overload has an adapter to use even if no job was created.
        ''' </summary>
        Public ReadOnly Property JobTableAdapter() As LocalizationJobDataSetTableAdapters.LocalizationJobTableAdapter
            Get
                Ensure(m_taJob)
                Return m_taJob
            End Get
        End Property

        Public ReadOnly Property JobFileTableAdapter() As LocalizationJobDataSetTableAdapters.LocalizationJobFileTableAdapter
            Get
                Ensure(m_taZip)
                Return m_taZip
            End Get
        End Property

        Public ReadOnly Property SkeletonTableAdapter() As LocalizationJobDataSetTableAdapters.LocalizationSkeletonTableAdapter
            Get
                Ensure(m_taSkl)
                Return m_taSkl
            End Get
        End Property

        Public ReadOnly Property TargetTableAdapter() As LocalizationJobDataSetTableAdapters.LocalizationTargetTableAdapter
            Get
                Ensure(m_taXlf)
                Return m_taXlf
            End Get
        End Property

#End Region 'Public Properties

#Region "Public Functions"

        ''' <summary>
        ''' Starts a job in the Pending state at step 0 of TotalSteps, owned by the request's user,
        ''' and saves it before returning. ParentJobID and TopJobID are not assigned here;
        ''' CreateSubJobEntry treats a parent whose TopJobID is null as the top of its chain.
        ''' </summary>
        Public Function CreateJobEntry(
            ByVal JobType As LocalizationJobDataSet.LocalizationJobRow.Types,
            ByVal Title As String,
            ByVal TotalSteps As Integer
        ) As LocalizationJobDataSet.LocalizationJobRow
            Dim dr As LocalizationJobDataSet.LocalizationJobRow = Nothing

            Try
                Ensure(m_dsJobs)
                Ensure(m_taJob)

                dr = m_dsJobs.LocalizationJob.NewLocalizationJobRow
                ' SetIdentity receives GetTableMaxID, which maps a table name to a Long from
                ' EkUserRW, so the identity is set before the row is added and saved.
                dr.SetIdentity(AddressOf GetTableMaxID)
                dr.JobType = CType(JobType, Int32)
                ' Title is cut to the column's MaxLength. With a limit of 50, a 60-character title
                ' keeps its first 50 characters, and a shorter one is kept whole.
                dr.JobTitle = Left(Title, m_dsJobs.LocalizationJob.JobTitleColumn.MaxLength)
                ' Start times are stored in UTC, not server local time.
                dr.StartTime = DateTime.UtcNow
                dr.UserID = m_RequestInfo.UserId
                dr.State = LocalizationJobDataSet.LocalizationJobRow.States.Pending
                dr.CurrentStep = 0
                dr.TotalSteps = TotalSteps
                ' The row has to be in the table first: a new row only gets its Added state there,
                ' and that state is what the adapter writes from.
                m_dsJobs.LocalizationJob.AddLocalizationJobRow(dr)

                ' Saving at once puts the row in the database before the caller adds files,
                ' skeletons or sub-jobs that refer to its JobID.
                Update(dr)
            Catch ex As Exception
                ' Failures go to EkException.ThrowException. If that returns, dr is returned as it
                ' stood, which may be Nothing or a row not yet saved.
                EkException.ThrowException(ex)
            End Try

            Return dr
        End Function

        ''' <summary>
        ''' A job entry that starts in the given state, with no steps counted yet (an export job
        ''' counts its steps as it goes).
        ''' </summary>
        Public Function CreateJobEntry(
            ByVal JobType As LocalizationJobDataSet.LocalizationJobRow.Types,
            ByVal Title As String,
            ByVal State As LocalizationJobDataSet.LocalizationJobRow.States
        ) As LocalizationJobDataSet.LocalizationJobRow
            ' Reuses the main overload with zero total steps, which gives each new job the Pending
            ' state. It writes a second time only when the requested state differs; the Nothing
            ' test covers the main overload returning without a row.
            Dim dr As LocalizationJobDataSet.LocalizationJobRow = CreateJobEntry(JobType, Title, 0)
            If dr IsNot Nothing AndAlso dr.State <> State Then
                dr.State = State
                Update(dr)
            End If
            Return dr
        End Function

        ''' <summary>
        ''' Builds a child job under ParentJob. The directory and user come from the parent rather
        ''' than the request, ParentJobID points to the parent, and TopJobID points to the root of
        ''' the chain.
        ''' </summary>
        Public Function CreateSubJobEntry(
            ByVal ParentJob As LocalizationJobDataSet.LocalizationJobRow,
            ByVal JobType As LocalizationJobDataSet.LocalizationJobRow.Types,
            ByVal Title As String,
            ByVal TotalSteps As Integer
        ) As LocalizationJobDataSet.LocalizationJobRow
            Dim dr As LocalizationJobDataSet.LocalizationJobRow = Nothing

            Try
                Ensure(m_dsJobs)
                Ensure(m_taJob)

                dr = m_dsJobs.LocalizationJob.NewLocalizationJobRow
                With dr
                    .SetIdentity(AddressOf GetTableMaxID)
                    .JobType = CType(JobType, Int32)
                    .JobTitle = Left(Title, m_dsJobs.LocalizationJob.JobTitleColumn.MaxLength)
                    .StartTime = DateTime.UtcNow
                    .Directory = ParentJob.Directory
                    .UserID = ParentJob.UserID
                    .State = LocalizationJobDataSet.LocalizationJobRow.States.Pending
                    .CurrentStep = 0
                    .TotalSteps = TotalSteps
                    .ParentJobID = ParentJob.JobID
                    ' A parent with no TopJobID is itself the root, so its own ID is used;
                    ' otherwise the parent's TopJobID is copied. For example, sub-job 11 under top
                    ' job 10 gets TopJobID 10, and sub-job 12 under 11 also gets 10.
                    If (ParentJob.IsTopJobIDNull) Then
                        .TopJobID = ParentJob.JobID
                    Else
                        .TopJobID = ParentJob.TopJobID
                    End If
                End With '.dr
                m_dsJobs.LocalizationJob.AddLocalizationJobRow(dr)

                Update(dr)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try

            Return dr
        End Function

        ''' <summary>
        ''' Records one file of a job. The size and languages default to -1, and only values above
        ''' zero are written, so 0 or a default leaves those columns unassigned.
        ''' </summary>
        Public Function CreateFileEntry(
            ByVal Job As LocalizationJobDataSet.LocalizationJobRow,
            ByVal FileName As String,
            Optional ByVal Filesize As Long = -1,
            Optional ByVal SourceLanguage As Int32 = -1,
            Optional ByVal TargetLanguage As Int32 = -1
        ) As LocalizationJobDataSet.LocalizationJobFileRow
            Dim dr As LocalizationJobDataSet.LocalizationJobFileRow = Nothing

            Try
                Ensure(m_dsJobs)
                Ensure(m_taZip)

                dr = m_dsJobs.LocalizationJobFile.NewLocalizationJobFileRow
                With dr
                    .SetIdentity(AddressOf GetTableMaxID)
                    .JobID = Job.JobID
                    .FileName = Left(FileName, m_dsJobs.LocalizationJobFile.FileNameColumn.MaxLength)
                    If (Filesize > 0) Then
                        .FileSize = Filesize
                    End If
                    If (SourceLanguage > 0) Then
                        .SourceLanguage = SourceLanguage
                    End If
                    If (TargetLanguage > 0) Then
                        .TargetLanguage = TargetLanguage
                    End If
                End With '.dr
                m_dsJobs.LocalizationJobFile.AddLocalizationJobFileRow(dr)

                Update(dr)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try

            Return dr
        End Function

        ''' <summary>
        ''' Records a file that failed, with the same job link as CreateFileEntry but no size or
        ''' languages. A Nothing ErrorMessage leaves the error unset.
        ''' </summary>
        Public Function CreateFileErrorEntry(
            ByVal Job As LocalizationJobDataSet.LocalizationJobRow,
            ByVal FileName As String,
            ByVal ErrorMessage As String
        ) As LocalizationJobDataSet.LocalizationJobFileRow
            Dim dr As LocalizationJobDataSet.LocalizationJobFileRow = Nothing

            Try
                Ensure(m_dsJobs)
                Ensure(m_taZip)

                dr = m_dsJobs.LocalizationJobFile.NewLocalizationJobFileRow
                With dr
                    .SetIdentity(AddressOf GetTableMaxID)
                    .JobID = Job.JobID
                    .FileName = Left(FileName, m_dsJobs.LocalizationJobFile.FileNameColumn.MaxLength)
                    If (Not IsNothing(ErrorMessage)) Then
                        .SetErrorMessage(ErrorMessage)
                    End If
                End With '.dr
                m_dsJobs.LocalizationJobFile.AddLocalizationJobFileRow(dr)

                Update(dr)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try

            Return dr
        End Function

        ''' <summary>
        ''' Records a file that belongs to ParentFile. It takes the parent file's JobID, and
        ''' InFileID holds the parent's FileID, so these entries form a chain; the size rule matches
        ''' CreateFileEntry.
        ''' </summary>
        Public Function CreateCompressedFileEntry(
            ByVal ParentFile As LocalizationJobDataSet.LocalizationJobFileRow,
            ByVal FileName As String,
            Optional ByVal Filesize As Long = -1
        ) As LocalizationJobDataSet.LocalizationJobFileRow
            Dim dr As LocalizationJobDataSet.LocalizationJobFileRow = Nothing

            Try
                Ensure(m_dsJobs)
                Ensure(m_taZip)

                dr = m_dsJobs.LocalizationJobFile.NewLocalizationJobFileRow
                With dr
                    .SetIdentity(AddressOf GetTableMaxID)
                    .JobID = ParentFile.JobID
                    .InFileID = ParentFile.FileID
                    .FileName = Left(FileName, m_dsJobs.LocalizationJobFile.FileNameColumn.MaxLength)
                    If (Filesize > 0) Then
                        .FileSize = Filesize
                    End If
                End With '.dr
                m_dsJobs.LocalizationJobFile.AddLocalizationJobFileRow(dr)

                Update(dr)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try

            Return dr
        End Function

        ''' <summary>
        ''' Records one item's source text for a job. ItemID and ItemType identify the item,
        ''' LanguageID is saved as the source language, and the skeleton text is cut to its column's
        ''' MaxLength like the title and file name.
        ''' </summary>
        Public Function CreateSkeletonEntry(
            ByVal Job As LocalizationJobDataSet.LocalizationJobRow,
            ByVal ItemType As LocalizationJobDataSet.LocalizationSkeletonRow.Types,
            ByVal ItemID As Long,
            ByVal Title As String,
            ByVal LanguageID As Int32,
            ByVal LastEditDate As DateTime,
            ByVal FileName As String,
            ByVal SkeletonText As String
        ) As LocalizationJobDataSet.LocalizationSkeletonRow
            Dim dr As LocalizationJobDataSet.LocalizationSkeletonRow = Nothing

            Try
                Ensure(m_dsJobs)
                Ensure(m_taSkl)

                dr = m_dsJobs.LocalizationSkeleton.NewLocalizationSkeletonRow
                With dr
                    .SetIdentity(AddressOf GetTableMaxID)
                    .JobID = Job.JobID
                    .ItemID = ItemID
                    .ItemType = CType(ItemType, Int32)
                    .Title = Left(Title, m_dsJobs.LocalizationSkeleton.TitleColumn.MaxLength)
                    .SourceLanguage = LanguageID
                    ' DateTime.MinValue stands for no edit date, so the column is left unassigned
                    ' in that case.
                    If (LastEditDate <> DateTime.MinValue) Then
                        .LastEditDate = LastEditDate
                    End If
                    .FileName = Left(FileName, m_dsJobs.LocalizationSkeleton.FileNameColumn.MaxLength)
                    .Skeleton = Left(SkeletonText, m_dsJobs.LocalizationSkeleton.SkeletonColumn.MaxLength)
                End With '.dr
                m_dsJobs.LocalizationSkeleton.AddLocalizationSkeletonRow(dr)

                Update(dr)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try

            Return dr
        End Function

        ''' <summary>
        ''' Adds a message row to the skeleton table rather than a real item. ItemID 0 and the
        ''' LocalizationInformation type set it apart, and the message is stored in Title, cut to
        ''' that column's length.
        ''' </summary>
        Public Function CreateInformationEntry(
            ByVal Job As LocalizationJobDataSet.LocalizationJobRow,
            ByVal InformationMessage As String,
            ByVal LanguageID As Int32
        ) As LocalizationJobDataSet.LocalizationSkeletonRow
            Dim dr As LocalizationJobDataSet.LocalizationSkeletonRow = Nothing

            Try
                Ensure(m_dsJobs)
                Ensure(m_taSkl)

                dr = m_dsJobs.LocalizationSkeleton.NewLocalizationSkeletonRow
                With dr
                    .SetIdentity(AddressOf GetTableMaxID)
                    .JobID = Job.JobID
                    .ItemID = 0
                    .ItemType = LocalizationJobDataSet.LocalizationSkeletonRow.Types.LocalizationInformation
                    .Title = Left(InformationMessage, m_dsJobs.LocalizationSkeleton.TitleColumn.MaxLength)
                    .SourceLanguage = LanguageID
                End With '.dr
                m_dsJobs.LocalizationSkeleton.AddLocalizationSkeletonRow(dr)

                Update(dr)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try

            Return dr
        End Function

        ''' <summary>
        ''' Works like the message overload, but the title comes from Exception.Message and the
        ''' whole exception goes to SetErrorMessage. A Nothing exception fails on reading Message
        ''' and is handed to EkException.ThrowException.
        ''' </summary>
        Public Function CreateInformationEntry(
            ByVal Job As LocalizationJobDataSet.LocalizationJobRow,
            ByVal Exception As Exception,
            ByVal LanguageID As Int32
        ) As LocalizationJobDataSet.LocalizationSkeletonRow
            Dim dr As LocalizationJobDataSet.LocalizationSkeletonRow = Nothing

            Try
                Ensure(m_dsJobs)
                Ensure(m_taSkl)

                dr = m_dsJobs.LocalizationSkeleton.NewLocalizationSkeletonRow
                With dr
                    .SetIdentity(AddressOf GetTableMaxID)
                    .JobID = Job.JobID
                    .ItemID = 0
                    .ItemType = LocalizationJobDataSet.LocalizationSkeletonRow.Types.LocalizationInformation
                    .Title = Left(Exception.Message, m_dsJobs.LocalizationSkeleton.TitleColumn.MaxLength)
                    .SourceLanguage = LanguageID
                    .SetErrorMessage(Exception)
                End With '.dr
                m_dsJobs.LocalizationSkeleton.AddLocalizationSkeletonRow(dr)

                Update(dr)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try

            Return dr
        End Function

        ''' <summary>
        ''' Records one target-language version of a skeleton. SkeletonID links it to its source
        ''' row, State is stored as its integer value, and OriginalID holds OriginalSkeletonID, the
        ''' value FindTargetByOriginalID searches with.
        ''' </summary>
        Public Function CreateTargetEntry(
            ByVal Skeleton As LocalizationJobDataSet.LocalizationSkeletonRow,
            ByVal LanguageID As Int32,
            ByVal LastEditDate As DateTime,
            ByVal FileName As String,
            ByVal State As LocalizationJobDataSet.LocalizationTargetRow.States,
            ByVal OriginalSkeletonID As Long
        ) As LocalizationJobDataSet.LocalizationTargetRow
            Dim dr As LocalizationJobDataSet.LocalizationTargetRow = Nothing

            Try
                Ensure(m_dsJobs)
                Ensure(m_taXlf)

                dr = m_dsJobs.LocalizationTarget.NewLocalizationTargetRow
                With dr
                    .SetIdentity(AddressOf GetTableMaxID)
                    .SkeletonID = Skeleton.SkeletonID
                    .TargetLanguage = LanguageID
                    ' As with skeletons, DateTime.MinValue leaves the edit date unassigned.
                    If (LastEditDate <> DateTime.MinValue) Then
                        .LastEditDate = LastEditDate
                    End If
                    .FileName = Left(FileName, m_dsJobs.LocalizationTarget.FileNameColumn.MaxLength)
                    .State = CType(State, Int32)
                    .OriginalID = OriginalSkeletonID
                End With '.dr
                m_dsJobs.LocalizationTarget.AddLocalizationTargetRow(dr)

                Update(dr)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try

            Return dr
        End Function

        ''' <summary>
        ''' Makes a target row tied to a job file instead of a skeleton. No SkeletonID or language
        ''' is set, InFileID points to InFile, and State is FileEntry, the state
        ''' FindNewTargetFileEntries filters on.
        ''' </summary>
        Public Function CreateTargetFileEntry(
            ByVal InFile As LocalizationJobDataSet.LocalizationJobFileRow,
            ByVal FileName As String
        ) As LocalizationJobDataSet.LocalizationTargetRow
            Dim dr As LocalizationJobDataSet.LocalizationTargetRow = Nothing

            Try
                Ensure(m_dsJobs)
                Ensure(m_taXlf)

                dr = m_dsJobs.LocalizationTarget.NewLocalizationTargetRow
                dr.SetIdentity(AddressOf GetTableMaxID)
                dr.FileName = Left(FileName, m_dsJobs.LocalizationTarget.FileNameColumn.MaxLength)
                dr.State = LocalizationJobDataSet.LocalizationTargetRow.States.FileEntry
                dr.InFileID = InFile.FileID
                m_dsJobs.LocalizationTarget.AddLocalizationTargetRow(dr)

                Update(dr)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try

            Return dr
        End Function

        ''' <summary>
        ''' Queries the database through the target adapter for targets with this OriginalID and
        ''' target language. The result is a new table, separate from TargetDataTable.
        ''' </summary>
        Public Function FindTargetByOriginalID(
            ByVal OriginalID As Long,
            ByVal TargetLanguage As Int32
        ) As LocalizationJobDataSet.LocalizationTargetDataTable
            Ensure(m_taXlf)
            Return m_taXlf.GetDataByOriginalIDLanguage(OriginalID, TargetLanguage)
        End Function 'FindTargetByOriginalID

        ''' <summary>
        ''' Returns target rows with this file name that are still in the FileEntry state, which are
        ''' the rows CreateTargetFileEntry makes.
        ''' </summary>
        Public Function FindNewTargetFileEntries(ByVal FileName As String) As LocalizationJobDataSet.LocalizationTargetDataTable
            Ensure(m_taXlf)
            Return m_taXlf.GetDataByNewFilename(FileName, LocalizationJobDataSet.LocalizationTargetRow.States.FileEntry)
        End Function 'FindNewTargetFileEntries

        ''' <summary>
        ''' Fetches only the skeleton ID for the file name; GetSkeletonByFileName returns the whole
        ''' row.
        ''' </summary>
        Public Function GetSkeletonIDByFileName(ByVal FileName As String) As Long
            Ensure(m_taSkl)
            Return m_taSkl.GetSkeletonIDByFilename(FileName)
        End Function 'GetSkeletonIDByFileName

        ''' <summary>
        ''' Returns the first skeleton row whose file name matches, or Nothing when none does. If
        ''' several rows share a name, only the first one the query returns is used.
        ''' </summary>
        Public Function GetSkeletonByFileName(ByVal FileName As String) As LocalizationJobDataSet.LocalizationSkeletonRow
            Dim dr As LocalizationJobDataSet.LocalizationSkeletonRow = Nothing
            Ensure(m_taSkl)

            Dim dt As LocalizationJobDataSet.LocalizationSkeletonDataTable = m_taSkl.GetDataByFileName(FileName)

            If (dt.Count > 0) Then
                dr = dt(0)
            End If 'dt.count>0

            Return dr

        End Function 'GetSkeletonByFileName

        ''' <summary>
        ''' The Update overloads call the adapter fields without Ensure. Each needs its adapter
        ''' built first by a Create method or adapter property of this instance; otherwise the field
        ''' is Nothing.
        ''' </summary>
        Public Sub Update(ByVal DataRow As LocalizationJobDataSet.LocalizationJobRow)
            m_taJob.Update(DataRow)
        End Sub

        Public Sub Update(ByVal DataRow As LocalizationJobDataSet.LocalizationJobFileRow)
            m_taZip.Update(DataRow)
        End Sub

        Public Sub Update(ByVal DataRow As LocalizationJobDataSet.LocalizationSkeletonRow)
            m_taSkl.Update(DataRow)
        End Sub

        Public Sub Update(ByVal DataRow As LocalizationJobDataSet.LocalizationTargetRow)
            m_taXlf.Update(DataRow)
        End Sub

        ''' <summary>
        ''' Writes every changed row of a whole target table, for example one returned by a Find
        ''' method after its rows were edited.
        ''' </summary>
        Public Sub Update(ByVal DataTable As LocalizationJobDataSet.LocalizationTargetDataTable)
            m_taXlf.Update(DataTable)
        End Sub

#End Region 'Public Functions

#Region "Private Functions"

        ''' <summary>
        ''' Each Ensure takes its field ByRef, so an object created here is stored in the caller's
        ''' field, and later calls find it set and reuse it.
        ''' </summary>
        Private Sub Ensure(ByRef ds As LocalizationJobDataSet)
            If (IsNothing(ds)) Then
                ds = New LocalizationJobDataSet
            End If
        End Sub 'Ensure

        ''' <summary>
        ''' Adapters are built from the request's ConnectionStringSettings, so all four use the same
        ''' connection settings as the request.
        ''' </summary>
        Private Sub Ensure(ByRef ta As LocalizationJobDataSetTableAdapters.LocalizationJobTableAdapter)
            If (IsNothing(ta)) Then
                ta = New LocalizationJobDataSetTableAdapters.LocalizationJobTableAdapter(m_RequestInfo.ConnectionStringSettings)
            End If
        End Sub 'Ensure

        Private Sub Ensure(ByRef ta As LocalizationJobDataSetTableAdapters.LocalizationJobFileTableAdapter)
            If (IsNothing(ta)) Then
                ta = New LocalizationJobDataSetTableAdapters.LocalizationJobFileTableAdapter(m_RequestInfo.ConnectionStringSettings)
            End If
        End Sub 'Ensure

        Private Sub Ensure(ByRef ta As LocalizationJobDataSetTableAdapters.LocalizationSkeletonTableAdapter)
            If (IsNothing(ta)) Then
                ta = New LocalizationJobDataSetTableAdapters.LocalizationSkeletonTableAdapter(m_RequestInfo.ConnectionStringSettings)
            End If
        End Sub 'Ensure

        Private Sub Ensure(ByRef ta As LocalizationJobDataSetTableAdapters.LocalizationTargetTableAdapter)
            If (IsNothing(ta)) Then
                ta = New LocalizationJobDataSetTableAdapters.LocalizationTargetTableAdapter(m_RequestInfo.ConnectionStringSettings)
            End If
        End Sub 'Ensure

        ''' <summary>
        ''' Supplies row identities by passing the table name and 1 to EkUserRW.GetTableMaxID and
        ''' returning its result.
        ''' </summary>
        Private Function GetTableMaxID(ByVal TableName As String) As Long
            ' A Static local in an instance method keeps one EkUserRW per factory, built on the
            ' first call and reused for every later row.
            Static ekur As DataIO.EkUserRW
            If (IsNothing(ekur)) Then
                ekur = New DataIO.EkUserRW(m_RequestInfo)
            End If
            Return ekur.GetTableMaxID(TableName, 1)
        End Function

#End Region 'Private Functions

    End Class 'LocalizationJobFactory

#End Region 'Factories

#End Region 'Localization

End Namespace
