' A SOAP client for a remote service with three operations: queue a URL for execution at a date
' and time given as separate month, day, year, hour, minute and period strings; queue a message;
' and read a log file. Each operation sends a security token string and returns one string. Each
' can be called three ways: blocking (Invoke), Begin/End with an IAsyncResult, or event-based
' (XxxAsync followed by a Completed event). On the event path, XxxAsync lazily creates a callback
' bound to OnXxxOperationCompleted, which wraps the raw completion data in typed event args. The
' shadowed Url and UseDefaultCredentials properties share a flag so that default credentials
' switched on for a local endpoint are switched off again when the endpoint moves elsewhere.
Imports Jallavik.Cms.Content
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace Global.Jallavik.Cms.WebReference

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2558.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="JallavikAsyncProcessorWSSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class JallavikAsyncProcessorWS
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Completion callback for QueueExecFromFileAsync. It is created on the first call and
        ''' reused afterwards, so repeated calls do not allocate new delegates.
        ''' </summary>
        Private QueueExecFromFileOperationCompleted As System.Threading.SendOrPostCallback

        Private QueueExecOperationCompleted As System.Threading.SendOrPostCallback

        Private ViewLogFileOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' False only when the constructor itself turned on default credentials for a local
        ''' endpoint. Once true, the Url setter never changes UseDefaultCredentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        Public Sub New()
            MyBase.New
            ' Assigning through the shadowed Url setter. The endpoint comes from application
            ' settings.
            Me.Url = My.MySettings.Default.Jallavik_Cms_Content_WebReference_JallavikAsyncProcessorWS
            ' Example: a settings URL with host localhost on port 8080 enables default credentials
            ' and leaves the flag false. A later switch to a remote host then turns them off
            ' again.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Clears default credentials only if all three hold: the old URL is local, the
                ' caller never set credentials, and the new URL is not local. Example: constructed
                ' on localhost:8080, then Url is set to a remote host, so UseDefaultCredentials
                ' becomes false. If the caller had assigned UseDefaultCredentials first, the value
                ' is kept.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property

        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment marks the value as explicit, even one that repeats the current
                ' value. After that, URL changes never override it.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        Public Event QueueExecFromFileCompleted As QueueExecFromFileCompletedEventHandler

        Public Event QueueExecCompleted As QueueExecCompletedEventHandler

        Public Event ViewLogFileCompleted As ViewLogFileCompletedEventHandler

        ''' <summary>
        ''' Blocking call that waits for the SOAP response. Invoke returns the response values as an
        ''' array, and element 0 is the operation's string result. The date and time parts are sent
        ''' as given, with no parsing or checks here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/QueueExecFromFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function QueueExecFromFile(ByVal URL As String, ByVal month As String, ByVal day As String, ByVal year As String, ByVal hour As String, ByVal minute As String, ByVal period As String, ByVal securitytoken As String) As String
            ' The array order must match this method's parameter order, because Invoke maps values
            ' to parameters by position.
            Dim results() As Object = Me.Invoke("QueueExecFromFile", New Object() {URL, month, day, year, hour, minute, period, securitytoken})
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' The returned IAsyncResult must be passed to EndQueueExecFromFile. That call waits for
        ''' completion and rethrows any failure from the request.
        ''' </summary>
        Public Function BeginQueueExecFromFile(ByVal URL As String, ByVal month As String, ByVal day As String, ByVal year As String, ByVal hour As String, ByVal minute As String, ByVal period As String, ByVal securitytoken As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("QueueExecFromFile", New Object() {URL, month, day, year, hour, minute, period, securitytoken}, callback, asyncState)
        End Function

        Public Function EndQueueExecFromFile(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function

        Public Overloads Sub QueueExecFromFileAsync(ByVal URL As String, ByVal month As String, ByVal day As String, ByVal year As String, ByVal hour As String, ByVal minute As String, ByVal period As String, ByVal securitytoken As String)
            Me.QueueExecFromFileAsync(URL, month, day, year, hour, minute, period, securitytoken, Nothing)
        End Sub

        ''' <summary>
        ''' The completion callback runs through the synchronization context captured when
        ''' InvokeAsync starts, so UI handlers can touch controls directly. userState tells
        ''' concurrent calls apart and is the key that CancelAsync matches.
        ''' </summary>
        Public Overloads Sub QueueExecFromFileAsync(ByVal URL As String, ByVal month As String, ByVal day As String, ByVal year As String, ByVal hour As String, ByVal minute As String, ByVal period As String, ByVal securitytoken As String, ByVal userState As Object)
            If (Me.QueueExecFromFileOperationCompleted Is Nothing) Then
                Me.QueueExecFromFileOperationCompleted = AddressOf Me.OnQueueExecFromFileOperationCompleted
            End If
            Me.InvokeAsync("QueueExecFromFile", New Object() {URL, month, day, year, hour, minute, period, securitytoken}, Me.QueueExecFromFileOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' VB's hidden backing field for the event is Nothing when no handler is attached, and the
        ''' completion is then dropped. Otherwise Results, Error, Cancelled and UserState are copied
        ''' into the typed args.
        ''' </summary>
        Private Sub OnQueueExecFromFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.QueueExecFromFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent QueueExecFromFileCompleted(Me, New QueueExecFromFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same pattern as QueueExecFromFile, with only a message and the token as arguments.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/QueueExec", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function QueueExec(ByVal message As String, ByVal securitytoken As String) As String
            Dim results() As Object = Me.Invoke("QueueExec", New Object() {message, securitytoken})
            Return CType(results(0),String)
        End Function

        Public Function BeginQueueExec(ByVal message As String, ByVal securitytoken As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("QueueExec", New Object() {message, securitytoken}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Waits for the call started by BeginQueueExec and rethrows any failure it raised.
        ''' </summary>
        Public Function EndQueueExec(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function

        Public Overloads Sub QueueExecAsync(ByVal message As String, ByVal securitytoken As String)
            Me.QueueExecAsync(message, securitytoken, Nothing)
        End Sub

        ''' <summary>
        ''' The callback delegate is cached the same way as for QueueExecFromFileAsync.
        ''' </summary>
        Public Overloads Sub QueueExecAsync(ByVal message As String, ByVal securitytoken As String, ByVal userState As Object)
            If (Me.QueueExecOperationCompleted Is Nothing) Then
                Me.QueueExecOperationCompleted = AddressOf Me.OnQueueExecOperationCompleted
            End If
            Me.InvokeAsync("QueueExec", New Object() {message, securitytoken}, Me.QueueExecOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Raises QueueExecCompleted only when at least one handler is attached.
        ''' </summary>
        Private Sub OnQueueExecOperationCompleted(ByVal arg As Object)
            If (Not (Me.QueueExecCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent QueueExecCompleted(Me, New QueueExecCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Sends only the token. The string returned is whatever the service reports for its log.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ViewLogFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ViewLogFile(ByVal securitytoken As String) As String
            Dim results() As Object = Me.Invoke("ViewLogFile", New Object() {securitytoken})
            Return CType(results(0),String)
        End Function

        Public Function BeginViewLogFile(ByVal securitytoken As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ViewLogFile", New Object() {securitytoken}, callback, asyncState)
        End Function

        Public Function EndViewLogFile(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function

        Public Overloads Sub ViewLogFileAsync(ByVal securitytoken As String)
            Me.ViewLogFileAsync(securitytoken, Nothing)
        End Sub

        ''' <summary>
        ''' Event-based form. The result arrives through ViewLogFileCompleted.
        ''' </summary>
        Public Overloads Sub ViewLogFileAsync(ByVal securitytoken As String, ByVal userState As Object)
            If (Me.ViewLogFileOperationCompleted Is Nothing) Then
                Me.ViewLogFileOperationCompleted = AddressOf Me.OnViewLogFileOperationCompleted
            End If
            Me.InvokeAsync("ViewLogFile", New Object() {securitytoken}, Me.ViewLogFileOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Wraps the completion data for ViewLogFileCompleted subscribers; with no subscribers,
        ''' nothing is raised.
        ''' </summary>
        Private Sub OnViewLogFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.ViewLogFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ViewLogFileCompleted(Me, New ViewLogFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Cancels the pending XxxAsync call started with an equal userState. Its Completed event
        ''' then reports Cancelled, and reading Result throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

    ''' <summary>
    ''' Signature for handlers of QueueExecFromFileCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2558.0")>  _
    Public Delegate Sub QueueExecFromFileCompletedEventHandler(ByVal sender As Object, ByVal e As QueueExecFromFileCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2558.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class QueueExecFromFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Raw response values from InvokeCompletedEventArgs; index 0 holds the operation's return
        ''' string.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed (wrapping Error) or was cancelled. Check Error and
                ' Cancelled before reading Result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Signature for handlers of QueueExecCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2558.0")>  _
    Public Delegate Sub QueueExecCompletedEventHandler(ByVal sender As Object, ByVal e As QueueExecCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2558.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class QueueExecCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Response values for QueueExec; index 0 holds the returned string.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Same guard as above: a failed or cancelled call throws here instead of returning
                ' a value.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Signature for handlers of ViewLogFileCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2558.0")>  _
    Public Delegate Sub ViewLogFileCompletedEventHandler(ByVal sender As Object, ByVal e As ViewLogFileCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2558.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ViewLogFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Response values for ViewLogFile; index 0 holds the log text returned by the service.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' A failed or cancelled request throws here, so handlers should test Error first.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
