Namespace Global.Jallavik.Cms

    Partial Public Class LocalizationJobDataSet

        Partial Public Class LocalizationJobRow
            Public Enum Types
                Export = 1
                ExportFromFolder = 2
                ExportFromXml = 3
                ExportMenusFromXml = 4
                ExportTaxonomyFromXml = 5
                Extract = 6
                Compress = 7
                ImportFromXml = 8
                ImportTranslation = 9
                MergeXliff = 10
                UnzipFile = 11
            End Enum

            ''' <summary>
            ''' Pending is 0; StartJob, CompleteJob, CompleteJobWithErrors and CancelJob each move a
            ''' job to one of the other states, and IsJobDone counts the last three as final.
            ''' </summary>
            Public Enum States
                Pending = 0
                Running = 1
                Completed = 2
                CompletedWithErrors = 3
                Cancelled = 4
            End Enum

            ''' <summary>A job in one of these states has ended and takes no more steps.</summary>
            Public Shared Function IsJobDone(ByVal State As States) As Boolean
                Return State = States.Completed OrElse State = States.CompletedWithErrors OrElse State = States.Cancelled
            End Function

            Public Sub StartJob()
                ' Only the state changes; CurrentStep is not touched.
                Me.State = States.Running
            End Sub

            Public Sub CompleteJob()
                Me.State = States.Completed
                ' Completing sets CurrentStep to TotalSteps, so progress reads full whatever step
                ' the job stopped at: a job at step 4 of 10 ends at 10 of 10.
                Me.CurrentStep = Me.TotalSteps
            End Sub

            Public Sub CompleteJobWithErrors()
                ' The same as CompleteJob: a job that ended with errors still shows its steps as
                ' all done.
                Me.State = States.CompletedWithErrors
                Me.CurrentStep = Me.TotalSteps
            End Sub

            Public Sub CancelJob()
                ' Cancelling keeps CurrentStep, so the progress shows how far the job got before
                ' it was stopped.
                Me.State = States.Cancelled
            End Sub

            ''' <summary>Gives a new row its JobID from the table's id allocator.</summary>
            Public Sub SetIdentity(ByVal GetTableMaxID As Func(Of String, Long))
                ' The allocator gets the table's name and its result becomes the id; each row
                ' class here passes the name of its own table.
                Me.JobID = GetTableMaxID("localizationjobtable")
            End Sub

            Public Sub SetErrorMessage(ByVal Message As String)
                ' A DataColumn with a MaxLength rejects longer text with an exception, so the
                ' message is cut to fit first.
                Me.ErrorMessage = LimitErrorMessage(Message, Me.tableLocalizationJob.ErrorMessageColumn)
            End Sub
        End Class

        Partial Public Class LocalizationJobFileRow
            Public Sub SetIdentity(ByVal GetTableMaxID As Func(Of String, Long))
                Me.FileID = GetTableMaxID("localizationjobfiletable")
            End Sub

            Public Sub SetErrorMessage(ByVal Message As String)
                Me.ErrorMessage = LimitErrorMessage(Message, Me.tableLocalizationJobFile.ErrorMessageColumn)
            End Sub

            Public Sub SetErrorMessage(ByVal ex As Exception)
                ' Message first, then stack trace: when the column is short, the trace is what
                ' gets cut off.
                SetErrorMessage(ex.Message & Environment.NewLine & ex.StackTrace)
            End Sub

            ''' <summary>The job the file belongs to, from the same data set (Nothing when it is not there).</summary>
            Public ReadOnly Property LocalizationJobRow() As LocalizationJobRow
                Get
                    ' FindByJobID looks the job up by its primary key in this data set's
                    ' LocalizationJob table, so a job held in another data set is not found.
                    Return CType(Me.Table.DataSet, LocalizationJobDataSet).LocalizationJob.FindByJobID(Me.JobID)
                End Get
            End Property
        End Class

        Partial Public Class LocalizationSkeletonRow
            ''' <summary>
            ''' Unknown is 0, the value an unset Types field holds.
            ''' </summary>
            Public Enum Types
                Unknown = 0
                Content = 1
                Form = 2
                SmartForm = 3
                Product = 4
                MenuInfo = 5
                MenuItemInfo = 6
                TaxonomyInfo = 7
                LocalizationInformation = 8
                HTML = 9
                XML = 10
                Text = 11
                Office = 12
                Word = 13
                Excel = 14
                Powerpoint = 15
                Visio = 16
                Publisher = 17
                OOXMLDocument = 18
                PDF = 19
                Image = 20
                Audio = 21
                Video = 22
                Flash = 23
                Archive = 24
            End Enum

            Public Sub SetIdentity(ByVal GetTableMaxID As Func(Of String, Long))
                Me.SkeletonID = GetTableMaxID("localizationskeletontable")
            End Sub

            Public Sub SetErrorMessage(ByVal Message As String)
                Me.ErrorMessage = LimitErrorMessage(Message, Me.tableLocalizationSkeleton.ErrorMessageColumn)
            End Sub

            ''' <summary>Keeps the exception's message and, after it, its stack trace as far as the column holds.</summary>
            Public Sub SetErrorMessage(ByVal ex As Exception)
                SetErrorMessage(ex.Message & Environment.NewLine & ex.StackTrace)
            End Sub
        End Class

        Partial Public Class LocalizationTargetRow
            ''' <summary>
            ''' FileEntry is 0, the value an unset States field holds; [Error] is bracketed because
            ''' Error is a Visual Basic keyword.
            ''' </summary>
            Public Enum States
                FileEntry = 0
                Ready = 1
                IsTranslated = 2
                [Error] = 3
            End Enum

            Public Sub SetIdentity(ByVal GetTableMaxID As Func(Of String, Long))
                Me.TargetID = GetTableMaxID("localizationtargettable")
            End Sub

            Public Sub SetErrorMessage(ByVal Message As String)
                Me.ErrorMessage = LimitErrorMessage(Message, Me.tableLocalizationTarget.ErrorMessageColumn)
            End Sub

            Public Sub SetErrorMessage(ByVal ex As Exception)
                SetErrorMessage(ex.Message & Environment.NewLine & ex.StackTrace)
            End Sub
        End Class

        Private Shared Function LimitErrorMessage(ByVal Message As String, ByVal Column As Global.System.Data.DataColumn) As String
            ' A Nothing message is stored as an empty string rather than as Nothing.
            If Message Is Nothing Then Return ""
            ' MaxLength is -1 when a column sets no limit, and neither -1 nor 0 cuts anything;
            ' with MaxLength 10 a 25-character message keeps its first 10 characters.
            If Column.MaxLength > 0 AndAlso Message.Length > Column.MaxLength Then
                Return Message.Substring(0, Column.MaxLength)
            End If
            Return Message
        End Function

    End Class

End Namespace
