' Client for a SOAP web service that offers three file downloads. Each download returns a byte
' array, a proposed file name and a return code. Each operation has a blocking method that calls
' Invoke and unpacks the result array by position (0 bytes, 1 file name, 2 return code). It also
' has two async overloads that start InvokeAsync with a callback created on first use. That
' callback wraps the completion data in a typed event-args class and raises the matching event.
' The constructor, the shadowed Url and UseDefaultCredentials properties and a shared flag keep
' default credentials on only while the endpoint is a localhost address and the caller has not set
' credentials.
Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace DynamicsEE
    
    ''' <summary>
    ''' Inherits the SOAP plumbing from SoapHttpClientProtocol; the binding attribute names the
    ''' service binding that the method attributes below belong to.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="DirectAccessEESoap", [Namespace]:="http://service.example/")>  _
    Public Class DirectAccessEE
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks are created on the first async call for each operation and reused
        ''' afterwards, so every later call shares one delegate instance.
        ''' </summary>
        Private GetInfoFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetTermstructureFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetPrognosisFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once anything other than the constructor's localhost rule has decided
        ''' UseDefaultCredentials; the Url setter reads it to decide whether it may switch
        ''' credentials off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The endpoint comes from application settings; assigning it runs the shadowed Url setter,
        ''' but the old MyBase.Url is still empty then, so that setter only stores the value.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.Downloader_DynamicsEE_DirectAccessEE
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Setting the shadowed property also marks the flag true, so the reset on the next
                ' line must stay after it; otherwise the Url setter would treat this automatic
                ' choice as the caller's.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that switching endpoints can undo credentials that were turned
        ''' on automatically.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' The old MyBase.Url is tested before the assignment below. For example, after
                ' construction with a localhost URL on port 8080 and no explicit credential
                ' setting, assigning a remote host turns default credentials off. Moving from
                ' remote to local, or local to local, leaves them as they were.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment, even False, counts as explicit and stops the Url setter from changing
        ''' credentials afterwards.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' These events are raised only by the async paths, from the completion callbacks below,
        ''' and only when a handler is attached.
        ''' </summary>
        Public Event GetInfoFileCompleted As GetInfoFileCompletedEventHandler
        
        Public Event GetTermstructureFileCompleted As GetTermstructureFileCompletedEventHandler
        
        Public Event GetPrognosisFileCompleted As GetPrognosisFileCompletedEventHandler
        
        ''' <summary>
        ''' Synchronous call: ProposedFileName and retCode are sent with the request and then
        ''' overwritten from the response, so callers read them after the call returns.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://service.example/GetInfoFile", RequestNamespace:="http://service.example/", ResponseNamespace:="http://service.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetInfoFile(ByVal Market As String, ByVal TradingDay As Date, ByVal Extension As String, ByVal Username As String, ByVal Password As String, ByRef ProposedFileName As String, ByRef retCode As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The array follows this method's parameter order, because the base class maps the
            ' values onto the method's parameters by position; reordering it would send values
            ' under the wrong element names.
            Dim results() As Object = Me.Invoke("GetInfoFile", New Object() {Market, TradingDay, Extension, Username, Password, ProposedFileName, retCode})
            ProposedFileName = CType(results(1),String)
            retCode = CType(results(2),String)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Convenience overload that passes Nothing as the user state.
        ''' </summary>
        Public Overloads Sub GetInfoFileAsync(ByVal Market As String, ByVal TradingDay As Date, ByVal Extension As String, ByVal Username As String, ByVal Password As String, ByVal ProposedFileName As String, ByVal retCode As String)
            Me.GetInfoFileAsync(Market, TradingDay, Extension, Username, Password, ProposedFileName, retCode, Nothing)
        End Sub
        
        ''' <summary>
        ''' ProposedFileName and retCode are passed by value here; their response values reach the
        ''' caller only through GetInfoFileCompletedEventArgs.
        ''' </summary>
        Public Overloads Sub GetInfoFileAsync(ByVal Market As String, ByVal TradingDay As Date, ByVal Extension As String, ByVal Username As String, ByVal Password As String, ByVal ProposedFileName As String, ByVal retCode As String, ByVal userState As Object)
            If (Me.GetInfoFileOperationCompleted Is Nothing) Then
                Me.GetInfoFileOperationCompleted = AddressOf Me.OnGetInfoFileOperationCompleted
            End If
            Me.InvokeAsync("GetInfoFile", New Object() {Market, TradingDay, Extension, Username, Password, ProposedFileName, retCode}, Me.GetInfoFileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the base class's InvokeCompletedEventArgs. When no handler is attached, the
        ''' results, error and cancellation are dropped without being looked at.
        ''' </summary>
        Private Sub OnGetInfoFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetInfoFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetInfoFileCompleted(Me, New GetInfoFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same pattern as GetInfoFile with an extra InfoType argument; the response positions are
        ''' the same.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://service.example/GetTermstructureFile", RequestNamespace:="http://service.example/", ResponseNamespace:="http://service.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetTermstructureFile(ByVal Market As String, ByVal TradingDay As Date, ByVal InfoType As String, ByVal Extension As String, ByVal Username As String, ByVal Password As String, ByRef ProposedFileName As String, ByRef retCode As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetTermstructureFile", New Object() {Market, TradingDay, InfoType, Extension, Username, Password, ProposedFileName, retCode})
            ProposedFileName = CType(results(1),String)
            retCode = CType(results(2),String)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Convenience overload that passes Nothing as the user state.
        ''' </summary>
        Public Overloads Sub GetTermstructureFileAsync(ByVal Market As String, ByVal TradingDay As Date, ByVal InfoType As String, ByVal Extension As String, ByVal Username As String, ByVal Password As String, ByVal ProposedFileName As String, ByVal retCode As String)
            Me.GetTermstructureFileAsync(Market, TradingDay, InfoType, Extension, Username, Password, ProposedFileName, retCode, Nothing)
        End Sub
        
        ''' <summary>
        ''' The response values for the two file-name and code arguments arrive only through
        ''' GetTermstructureFileCompletedEventArgs.
        ''' </summary>
        Public Overloads Sub GetTermstructureFileAsync(ByVal Market As String, ByVal TradingDay As Date, ByVal InfoType As String, ByVal Extension As String, ByVal Username As String, ByVal Password As String, ByVal ProposedFileName As String, ByVal retCode As String, ByVal userState As Object)
            If (Me.GetTermstructureFileOperationCompleted Is Nothing) Then
                Me.GetTermstructureFileOperationCompleted = AddressOf Me.OnGetTermstructureFileOperationCompleted
            End If
            Me.InvokeAsync("GetTermstructureFile", New Object() {Market, TradingDay, InfoType, Extension, Username, Password, ProposedFileName, retCode}, Me.GetTermstructureFileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Does nothing unless a handler is attached to GetTermstructureFileCompleted.
        ''' </summary>
        Private Sub OnGetTermstructureFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetTermstructureFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetTermstructureFileCompleted(Me, New GetTermstructureFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes the most arguments of the three; Cyclic is sent as a boolean element, and results
        ''' 0, 1 and 2 are unpacked as in the other operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://service.example/GetPrognosisFile", RequestNamespace:="http://service.example/", ResponseNamespace:="http://service.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetPrognosisFile(ByVal MarketName As String, ByVal TradingDay As Date, ByVal InfoType As String, ByVal Subset As String, ByVal Extension As String, ByVal Cyclic As Boolean, ByVal Username As String, ByVal Password As String, ByRef ProposedFileName As String, ByRef retCode As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetPrognosisFile", New Object() {MarketName, TradingDay, InfoType, Subset, Extension, Cyclic, Username, Password, ProposedFileName, retCode})
            ProposedFileName = CType(results(1),String)
            retCode = CType(results(2),String)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Convenience overload that passes Nothing as the user state.
        ''' </summary>
        Public Overloads Sub GetPrognosisFileAsync(ByVal MarketName As String, ByVal TradingDay As Date, ByVal InfoType As String, ByVal Subset As String, ByVal Extension As String, ByVal Cyclic As Boolean, ByVal Username As String, ByVal Password As String, ByVal ProposedFileName As String, ByVal retCode As String)
            Me.GetPrognosisFileAsync(MarketName, TradingDay, InfoType, Subset, Extension, Cyclic, Username, Password, ProposedFileName, retCode, Nothing)
        End Sub
        
        ''' <summary>
        ''' The values of ProposedFileName and retCode after the call are read from
        ''' GetPrognosisFileCompletedEventArgs, not from these parameters.
        ''' </summary>
        Public Overloads Sub GetPrognosisFileAsync(ByVal MarketName As String, ByVal TradingDay As Date, ByVal InfoType As String, ByVal Subset As String, ByVal Extension As String, ByVal Cyclic As Boolean, ByVal Username As String, ByVal Password As String, ByVal ProposedFileName As String, ByVal retCode As String, ByVal userState As Object)
            If (Me.GetPrognosisFileOperationCompleted Is Nothing) Then
                Me.GetPrognosisFileOperationCompleted = AddressOf Me.OnGetPrognosisFileOperationCompleted
            End If
            Me.InvokeAsync("GetPrognosisFile", New Object() {MarketName, TradingDay, InfoType, Subset, Extension, Cyclic, Username, Password, ProposedFileName, retCode}, Me.GetPrognosisFileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Does nothing unless a handler is attached to GetPrognosisFileCompleted.
        ''' </summary>
        Private Sub OnGetPrognosisFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetPrognosisFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetPrognosisFileCompleted(Me, New GetPrognosisFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending call started with the same userState. Its completion event then
        ''' reports Cancelled, and the typed result getters throw instead of returning data.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an address counts as local for the credential rule. Nothing or empty
        ''' gives False; any other string must parse as an absolute URI, or the Uri constructor
        ''' throws.
        ''' </summary>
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
    
    ''' <summary>
    ''' Typed completion data for GetInfoFileAsync. It holds the raw result array plus the error,
    ''' cancellation and user state passed to the base class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetInfoFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same layout as the synchronous results: index 0 bytes, 1 proposed file name, 2 return
        ''' code.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, such as the client's completion callback, builds
        ''' these objects.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                ' Throws the call's exception, or a cancellation error, before the array is
                ' touched, so a failed call never reaches a missing or partial result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
        
        Public ReadOnly Property ProposedFileName() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Index 1 holds the response value of the ByRef file-name parameter.
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        Public ReadOnly Property retCode() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Index 2 holds the response value of the ByRef return-code parameter.
                Return CType(Me.results(2),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0")>  _
    Public Delegate Sub GetTermstructureFileCompletedEventHandler(ByVal sender As Object, ByVal e As GetTermstructureFileCompletedEventArgs)
    
    ''' <summary>
    ''' Typed completion data for GetTermstructureFileAsync, with the same array layout and guards
    ''' as the info-file class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetTermstructureFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Index 0 bytes, 1 proposed file name, 2 return code.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                ' Fails with the stored error or cancellation before reading index 0.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
        
        Public ReadOnly Property ProposedFileName() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Guarded like Result; index 1 holds the file name.
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        Public ReadOnly Property retCode() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Guarded like Result; index 2 holds the return code.
                Return CType(Me.results(2),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0")>  _
    Public Delegate Sub GetPrognosisFileCompletedEventHandler(ByVal sender As Object, ByVal e As GetPrognosisFileCompletedEventArgs)
    
    ''' <summary>
    ''' Typed completion data for GetPrognosisFileAsync; only the three response values are kept,
    ''' not the request arguments such as Cyclic.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetPrognosisFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Index 0 bytes, 1 proposed file name, 2 return code.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                ' Fails with the stored error or cancellation before reading index 0.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
        
        Public ReadOnly Property ProposedFileName() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Guarded like Result; index 1 holds the file name.
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        Public ReadOnly Property retCode() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Guarded like Result; index 2 holds the return code.
                Return CType(Me.results(2),String)
            End Get
        End Property
    End Class
    
End Namespace
