' Stand-in for the data-submission web service and the template download server, on this machine
' only. It hosts the add-in's own contract (IDataSubmissionService) with ServiceHost and checks no
' credentials: CheckVersion compares the version with its current one, SubmitData keeps the file
' under its uploads folder and answers a new reference number. It also serves a folder of template
' files over HTTP, at the address that the add-in's DownloadTemplateURL resource names.
Imports System.IO
Imports System.Net
Imports System.ServiceModel
Imports ExcelAddIn2007.DataSubmissionService

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, UseSynchronizationContext:=False, IncludeExceptionDetailInFaults:=True)>
Public Class Server
    Implements IDataSubmissionService

    Public Const ServiceAddress As String = "http://localhost:8731/DataSubmissionService"
    Public Const TemplateAddress As String = "http://localhost:8732/templates/"

    Private ReadOnly currentVersion As String
    Private ReadOnly templateFolder As String
    Public ReadOnly Property UploadFolder As String
    Private host As ServiceHost
    Private listener As HttpListener

    Public Sub New(ByVal currentVersion As String, ByVal templateFolder As String, ByVal uploadFolder As String)
        Me.currentVersion = currentVersion
        Me.templateFolder = templateFolder
        Me.UploadFolder = uploadFolder
    End Sub

    Public Shared Sub Main(ByVal args As String())
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: DataSubmissionServer.exe <current version> [template folder]")
            Environment.Exit(2)
        End If
        Dim server As New Server(args(0), If(args.Length > 1, args(1), Nothing), Path.GetFullPath("uploads"))
        server.Start()
        Console.WriteLine("Service at " & ServiceAddress & ", version " & args(0) & ", uploads in " & server.UploadFolder)
        If server.templateFolder IsNot Nothing Then Console.WriteLine("Templates from " & server.templateFolder & " at " & TemplateAddress)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub Start()
        Directory.CreateDirectory(UploadFolder)
        Dim binding As New BasicHttpBinding With {.TransferMode = TransferMode.Streamed, .MaxReceivedMessageSize = Integer.MaxValue}
        host = New ServiceHost(Me)
        host.AddServiceEndpoint(GetType(IDataSubmissionService), binding, ServiceAddress)
        host.Open()
        If templateFolder IsNot Nothing Then
            listener = New HttpListener
            listener.Prefixes.Add(TemplateAddress)
            listener.Start()
            Dim serving As New Threading.Thread(AddressOf ServeTemplates) With {.IsBackground = True}
            serving.Start()
        End If
    End Sub

    Public Sub [Stop]()
        host.Close()
        If listener IsNot Nothing Then listener.Close()
    End Sub

    Public Function CheckVersion(ByVal AppVersion As String) As String Implements IDataSubmissionService.CheckVersion
        Return If(AppVersion = currentVersion, "", currentVersion)
    End Function

    Public Function SubmitData(ByVal request As SubmitFile) As SubmitFileResult Implements IDataSubmissionService.SubmitData
        Dim referenceNumber As String = DateTime.Now.ToString("yyyyMMddHHmmssfff")
        Dim saved As String = Path.Combine(UploadFolder, referenceNumber & "_" & Path.GetFileName(request.FileName))
        Dim size As Long
        Using target As FileStream = File.Create(saved)
            request.FileContentStream.CopyTo(target)
            size = target.Length
        End Using
        If size <> request.FileSize Then
            File.Delete(saved)
            Throw New InvalidDataException("Received " & size & " bytes, expected " & request.FileSize)
        End If
        Console.WriteLine("Submission " & referenceNumber & ": user " & request.UserName & ", DS code " & request.DSCode & ", report " & request.ReportName & ", period " & request.Period.ToString("dd/MM/yyyy") & ", file " & request.FileName & ", " & size & " bytes")
        Return New SubmitFileResult(referenceNumber)
    End Function

    ''' <summary>Answers each GET with the file of that name in the template folder, or 404.</summary>
    Private Sub ServeTemplates()
        While listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch ex As HttpListenerException
                Exit Sub
            End Try
            Dim file As String = Path.Combine(templateFolder, Path.GetFileName(Uri.UnescapeDataString(context.Request.Url.AbsolutePath)))
            If IO.File.Exists(file) Then
                Dim content As Byte() = IO.File.ReadAllBytes(file)
                context.Response.ContentLength64 = content.Length
                context.Response.OutputStream.Write(content, 0, content.Length)
            Else
                context.Response.StatusCode = 404
            End If
            context.Response.Close()
        End While
    End Sub
End Class
