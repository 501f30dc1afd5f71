' Client proxy for a remote data submission service, built on the framework's service client
' library. SubmitFile is the outgoing message: eight metadata values travel as SOAP headers and
' the file content is the only body member, so the content can be streamed while the metadata goes
' with it. SubmitFileResult wraps the reference number the service returns.
' DataSubmissionServiceClient forwards each call to the channel that ClientBase opens from the
' endpoint configuration or binding. Its flattened SubmitData overload packs its arguments into a
' SubmitFile, sends it through the message-based overload, and returns only the reference number.
Option Strict On
Option Explicit On


Namespace DataSubmissionService
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="SubmitFile", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class SubmitFile
        
        ''' <summary>
        ''' Fields marked as message headers go in the SOAP header rather than the body; because the
        ''' body holds only the stream, any other value the service needs has to be added as a
        ''' header like these.
        ''' </summary>
        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public AppVersion As String
        
        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public DSCode As String
        
        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public FileName As String
        
        ''' <summary>
        ''' The size is sent as its own header value and is not checked here against the length of
        ''' FileContentStream.
        ''' </summary>
        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public FileSize As Long
        
        ''' <summary>
        ''' Sent as an ordinary header value; whether it is protected in transit depends on the
        ''' binding chosen in the endpoint configuration.
        ''' </summary>
        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public Password As String
        
        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public Period As Date
        
        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public ReportName As String
        
        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public UserName As String
        
        ''' <summary>
        ''' The stream is the single body member, which the framework requires when a message body
        ''' is streamed. It is read from its current position while the request is sent, so it must
        ''' stay open and be positioned at the start of the data until the call returns.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public FileContentStream As System.IO.Stream
        
        ''' <summary>
        ''' Leaves every member at its default so fields can be set one at a time, as the flattened
        ''' SubmitData overload does.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Sets every header and the body stream in one call.
        ''' </summary>
        Public Sub New(ByVal AppVersion As String, ByVal DSCode As String, ByVal FileName As String, ByVal FileSize As Long, ByVal Password As String, ByVal Period As Date, ByVal ReportName As String, ByVal UserName As String, ByVal FileContentStream As System.IO.Stream)
            MyBase.New
            Me.AppVersion = AppVersion
            Me.DSCode = DSCode
            Me.FileName = FileName
            Me.FileSize = FileSize
            Me.Password = Password
            Me.Period = Period
            Me.ReportName = ReportName
            Me.UserName = UserName
            Me.FileContentStream = FileContentStream
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="SubmitFileResult", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class SubmitFileResult
        
        ''' <summary>
        ''' The reply carries the reference number as its only body member.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public ReferenceNumber As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal ReferenceNumber As String)
            MyBase.New
            Me.ReferenceNumber = ReferenceNumber
        End Sub
    End Class
    
    ''' <summary>
    ''' ConfigurationName is the contract name an endpoint entry in the application configuration
    ''' must use for the client to find its address and binding.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="DataSubmissionService.IDataSubmissionService")>  _
    Public Interface IDataSubmissionService
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IDataSubmissionService/CheckVersion", ReplyAction:="http://tempuri.org/IDataSubmissionService/CheckVersionResponse")>  _
        Function CheckVersion(ByVal AppVersion As String) As String
        
        ''' <summary>
        ''' Takes and returns whole message contracts, so the header and body layout of SubmitFile
        ''' and SubmitFileResult decides the wire format.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IDataSubmissionService/SubmitData", ReplyAction:="http://tempuri.org/IDataSubmissionService/SubmitDataResponse")>  _
        Function SubmitData(ByVal request As ExcelAddIn2007.DataSubmissionService.SubmitFile) As ExcelAddIn2007.DataSubmissionService.SubmitFileResult
    End Interface
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class DataSubmissionServiceClient
        Inherits System.ServiceModel.ClientBase(Of ExcelAddIn2007.DataSubmissionService.IDataSubmissionService)
        Implements ExcelAddIn2007.DataSubmissionService.IDataSubmissionService
        
        ''' <summary>
        ''' Uses the one endpoint configured for this contract; the other constructors pick a named
        ''' endpoint, override its address, or supply binding and address directly without
        ''' configuration.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Passes the version string through unchanged; how the reply is interpreted is left to the
        ''' caller.
        ''' </summary>
        Public Function CheckVersion(ByVal AppVersion As String) As String Implements ExcelAddIn2007.DataSubmissionService.IDataSubmissionService.CheckVersion
            Return MyBase.Channel.CheckVersion(AppVersion)
        End Function
        
        ''' <summary>
        ''' Hidden from editor completion so callers see the flattened overload first.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SubmitData(ByVal request As ExcelAddIn2007.DataSubmissionService.SubmitFile) As ExcelAddIn2007.DataSubmissionService.SubmitFileResult Implements ExcelAddIn2007.DataSubmissionService.IDataSubmissionService.SubmitData
            Return MyBase.Channel.SubmitData(request)
        End Function
        
        ''' <summary>
        ''' Lets callers submit without building a SubmitFile themselves.
        ''' </summary>
        Public Function SubmitData(ByVal AppVersion As String, ByVal DSCode As String, ByVal FileName As String, ByVal FileSize As Long, ByVal Password As String, ByVal Period As Date, ByVal ReportName As String, ByVal UserName As String, ByVal FileContentStream As System.IO.Stream) As String
            Dim inValue As ExcelAddIn2007.DataSubmissionService.SubmitFile = New ExcelAddIn2007.DataSubmissionService.SubmitFile()
            inValue.AppVersion = AppVersion
            inValue.DSCode = DSCode
            inValue.FileName = FileName
            inValue.FileSize = FileSize
            inValue.Password = Password
            inValue.Period = Period
            inValue.ReportName = ReportName
            inValue.UserName = UserName
            inValue.FileContentStream = FileContentStream
            ' Casting to the interface sends the call through the message-based SubmitData
            ' implementation, which forwards it to the channel.
            Dim retVal As ExcelAddIn2007.DataSubmissionService.SubmitFileResult = CType(Me,ExcelAddIn2007.DataSubmissionService.IDataSubmissionService).SubmitData(inValue)
            ' Only the reference number is returned; the rest of the reply is dropped.
            Return retVal.ReferenceNumber
        End Function
    End Class
End Namespace
