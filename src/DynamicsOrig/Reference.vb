' Client for a SOAP web service with three download operations, each taking market, trading day
' and login details and returning file contents as a byte array plus two output strings: a
' proposed file name and a return code. A synchronous call sends its arguments through the base
' Invoke and unpacks the returned object array: slot 0 is the byte array, slot 1 the file name and
' slot 2 the return code. An asynchronous call goes through InvokeAsync with a cached callback,
' and that callback wraps the base completion data in a typed event-args class read with the same
' slot layout. The service URL comes from application settings, and a private flag decides whether
' a URL change may reset UseDefaultCredentials.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace DynamicsOrig
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="DirectAccessSoap", [Namespace]:="http://dynamics.fentelin.eu/")>  _
    Public Class DirectAccess
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these three callback fields stays Nothing until its operation's first async
        ''' call, then holds one delegate that every later call of that operation reuses.
        ''' </summary>
        Private GetInfoFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetTermstructureFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetPrognosisFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Holds True once default credentials were chosen deliberately, so the Url setter must
        ''' leave them alone; holds False only while they were switched on automatically for a local
        ''' endpoint.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' This goes through the shadowed Url setter; MyBase.Url is still empty here, so the
            ' local check on the old URL is False and the setter only stores the value.
            Me.Url = My.MySettings.Default.Downloader_DynamicsOrig_DirectAccess
            ' A localhost URL on a port of 1024 or higher, such as localhost:8080, turns on
            ' default credentials automatically.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' The setter on the previous line sets the flag to True, so it must be reset after
                ' that call; otherwise moving later to a remote URL would keep the automatic
                ' credentials.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a remote URL the flag is True from the start, so no later URL change alters
                ' the credential setting.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Credentials are cleared only when all three conditions hold: the old URL is
                ' local, the credentials were not set explicitly, and the new URL is not local.
                ' For example, switching from localhost:8080 to a remote host with the flag False
                ' sets UseDefaultCredentials to False before the new URL is stored.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment through this property, even False, counts as explicit and stops the Url
        ''' setter from changing the value later.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event GetInfoFileCompleted As GetInfoFileCompletedEventHandler
        
        '''<remarks/>
        Public Event GetTermstructureFileCompleted As GetTermstructureFileCompletedEventHandler
        
        '''<remarks/>
        Public Event GetPrognosisFileCompleted As GetPrognosisFileCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dynamics.fentelin.eu/GetInfoFile", RequestNamespace:="http://dynamics.fentelin.eu/", ResponseNamespace:="http://dynamics.fentelin.eu/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetInfoFile(ByVal Market As String, ByVal TradingDay As Date, ByVal Extension As String, ByVal Username As String, ByVal Password As String, ByRef ProposedFileName As String, ByRef retCode As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The output parameters are also sent in the request, so the current values of
            ' ProposedFileName and retCode go to the service as inputs. The array order must match
            ' the operation's parameter order.
            Dim results() As Object = Me.Invoke("GetInfoFile", New Object() {Market, TradingDay, Extension, Username, Password, ProposedFileName, retCode})
            ' After the call, Invoke puts the output values after the return value, in declaration
            ' order: slot 1 is ProposedFileName and slot 2 is retCode.
            ProposedFileName = CType(results(1),String)
            retCode = CType(results(2),String)
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetInfoFileAsync(ByVal Market As String, ByVal TradingDay As Date, ByVal Extension As String, ByVal Username As String, ByVal Password As String, ByVal ProposedFileName As String, ByVal retCode As String)
            ' Starts the call with no userState. With a Nothing userState, only one call can be
            ' pending at a time, because a second call would reuse the same state key.
            Me.GetInfoFileAsync(Market, TradingDay, Extension, Username, Password, ProposedFileName, retCode, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetInfoFileAsync(ByVal Market As String, ByVal TradingDay As Date, ByVal Extension As String, ByVal Username As String, ByVal Password As String, ByVal ProposedFileName As String, ByVal retCode As String, ByVal userState As Object)
            ' The delegate is created on first use and then kept in the field, so repeated async
            ' calls do not allocate a new one.
            If (Me.GetInfoFileOperationCompleted Is Nothing) Then
                Me.GetInfoFileOperationCompleted = AddressOf Me.OnGetInfoFileOperationCompleted
            End If
            ' Because the output parameters are passed by value here, their results arrive only
            ' through the GetInfoFileCompleted event args, never through the caller's variables.
            Me.InvokeAsync("GetInfoFile", New Object() {Market, TradingDay, Extension, Username, Password, ProposedFileName, retCode}, Me.GetInfoFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetInfoFileOperationCompleted(ByVal arg As Object)
            ' GetInfoFileCompletedEvent is the backing field of the event. If no handler is
            ' attached, the completion, including any error, is dropped without notice.
            If (Not (Me.GetInfoFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The base results array is passed unchanged, so the event args read the byte
                ' array, file name and return code from slots 0, 1 and 2.
                RaiseEvent GetInfoFileCompleted(Me, New GetInfoFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dynamics.fentelin.eu/GetTermstructureFile", RequestNamespace:="http://dynamics.fentelin.eu/", ResponseNamespace:="http://dynamics.fentelin.eu/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetTermstructureFile(ByVal Market As String, ByVal TradingDay As Date, ByVal InfoType As String, ByVal Extension As String, ByVal Username As String, ByVal Password As String, ByRef ProposedFileName As String, ByRef retCode As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' This works the same way as GetInfoFile, with InfoType inserted after TradingDay. The
            ' return value and the two outputs are read from the same three slots.
            Dim results() As Object = Me.Invoke("GetTermstructureFile", New Object() {Market, TradingDay, InfoType, Extension, Username, Password, ProposedFileName, retCode})
            ProposedFileName = CType(results(1),String)
            retCode = CType(results(2),String)
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetTermstructureFileAsync(ByVal Market As String, ByVal TradingDay As Date, ByVal InfoType As String, ByVal Extension As String, ByVal Username As String, ByVal Password As String, ByVal ProposedFileName As String, ByVal retCode As String)
            ' Passes Nothing as userState, as the shorter GetInfoFileAsync overload does.
            Me.GetTermstructureFileAsync(Market, TradingDay, InfoType, Extension, Username, Password, ProposedFileName, retCode, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetTermstructureFileAsync(ByVal Market As String, ByVal TradingDay As Date, ByVal InfoType As String, ByVal Extension As String, ByVal Username As String, ByVal Password As String, ByVal ProposedFileName As String, ByVal retCode As String, ByVal userState As Object)
            ' The callback is created lazily and cached, in the same way as for GetInfoFile.
            If (Me.GetTermstructureFileOperationCompleted Is Nothing) Then
                Me.GetTermstructureFileOperationCompleted = AddressOf Me.OnGetTermstructureFileOperationCompleted
            End If
            Me.InvokeAsync("GetTermstructureFile", New Object() {Market, TradingDay, InfoType, Extension, Username, Password, ProposedFileName, retCode}, Me.GetTermstructureFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetTermstructureFileOperationCompleted(ByVal arg As Object)
            ' The event is raised only if a handler is attached; otherwise the result is
            ' discarded.
            If (Not (Me.GetTermstructureFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetTermstructureFileCompleted(Me, New GetTermstructureFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dynamics.fentelin.eu/GetPrognosisFile", RequestNamespace:="http://dynamics.fentelin.eu/", ResponseNamespace:="http://dynamics.fentelin.eu/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetPrognosisFile(ByVal MarketName As String, ByVal TradingDay As Date, ByVal InfoType As String, ByVal Subset As String, ByVal Extension As String, ByVal Cyclic As Boolean, ByVal Username As String, ByVal Password As String, ByRef ProposedFileName As String, ByRef retCode As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' This adds Subset and the Boolean Cyclic to the request. The array order must still
            ' follow the operation's parameter order, with the two outputs sent last.
            Dim results() As Object = Me.Invoke("GetPrognosisFile", New Object() {MarketName, TradingDay, InfoType, Subset, Extension, Cyclic, Username, Password, ProposedFileName, retCode})
            ProposedFileName = CType(results(1),String)
            retCode = CType(results(2),String)
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetPrognosisFileAsync(ByVal MarketName As String, ByVal TradingDay As Date, ByVal InfoType As String, ByVal Subset As String, ByVal Extension As String, ByVal Cyclic As Boolean, ByVal Username As String, ByVal Password As String, ByVal ProposedFileName As String, ByVal retCode As String)
            ' Passes Nothing as userState, as the other short overloads do.
            Me.GetPrognosisFileAsync(MarketName, TradingDay, InfoType, Subset, Extension, Cyclic, Username, Password, ProposedFileName, retCode, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetPrognosisFileAsync(ByVal MarketName As String, ByVal TradingDay As Date, ByVal InfoType As String, ByVal Subset As String, ByVal Extension As String, ByVal Cyclic As Boolean, ByVal Username As String, ByVal Password As String, ByVal ProposedFileName As String, ByVal retCode As String, ByVal userState As Object)
            ' The callback is created lazily and cached, in the same way as for the other two
            ' operations.
            If (Me.GetPrognosisFileOperationCompleted Is Nothing) Then
                Me.GetPrognosisFileOperationCompleted = AddressOf Me.OnGetPrognosisFileOperationCompleted
            End If
            Me.InvokeAsync("GetPrognosisFile", New Object() {MarketName, TradingDay, InfoType, Subset, Extension, Cyclic, Username, Password, ProposedFileName, retCode}, Me.GetPrognosisFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetPrognosisFileOperationCompleted(ByVal arg As Object)
            ' The completion is passed on only if a handler is attached.
            If (Not (Me.GetPrognosisFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetPrognosisFileCompleted(Me, New GetPrognosisFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending async call registered with this userState. Its handler then gets
            ' args with Cancelled set, and reading their result properties throws.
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
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0")>  _
    Public Delegate Sub GetInfoFileCompletedEventHandler(ByVal sender As Object, ByVal e As GetInfoFileCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetInfoFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' This holds the base results array unchanged: slot 0 is the byte array, slot 1 the
        ''' proposed file name and slot 2 the return code.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result As Byte()
            Get
                ' RaiseExceptionIfNecessary throws if the call was cancelled or failed, so each of
                ' these properties can be read safely only after checking Cancelled and Error.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ProposedFileName As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property retCode As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(2),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0")>  _
    Public Delegate Sub GetTermstructureFileCompletedEventHandler(ByVal sender As Object, ByVal e As GetTermstructureFileCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetTermstructureFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' This uses the same three-slot layout as the GetInfoFile args: bytes, file name, return
        ''' code.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result As Byte()
            Get
                ' Throws instead of returning data when the call failed or was cancelled.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ProposedFileName As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property retCode As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(2),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0")>  _
    Public Delegate Sub GetPrognosisFileCompletedEventHandler(ByVal sender As Object, ByVal e As GetPrognosisFileCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetPrognosisFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' This uses the same three-slot layout as the other event-args classes.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result As Byte()
            Get
                ' Throws instead of returning data when the call failed or was cancelled. The file
                ' name and return code properties below behave the same way.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ProposedFileName As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property retCode As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(2),String)
            End Get
        End Property
    End Class
End Namespace
