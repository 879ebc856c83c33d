Imports System.IO, System.Net, System.Net.Sockets, System.Xml

''' <summary>
''' Starts the stand-in from stubs/ on a free localhost port with a data folder in a temporary
''' folder, and runs downloader.exe under Mono as users do, with a config that points at it.
''' </summary>
Public Class StandInFixture
    Implements IDisposable

    Public Const Username As String = "trader"
    Public Const Password As String = "secret"
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "downloader-tests-" & Path.GetRandomFileName())
    Public ReadOnly Port As Integer = FreePort()
    Private ReadOnly _StandIn As Process

    Public Sub New()
        Directory.CreateDirectory(Root)
        _StandIn = Process.Start(Mono(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DirectAccessStandIn.exe"), Port & " """ & Path.Combine(Root, "data") & """ " & Username & " " & Password))
        _StandIn.StandardOutput.ReadLine() ' It prints its first line once it listens.
    End Sub

    Public Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Private Shared Function Mono(ByVal exe As String, ByVal arguments As String) As ProcessStartInfo
        Mono = New ProcessStartInfo("mono", """" & exe & """ " & arguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Mono.EnvironmentVariables("MONO_IOMAP") = "all"
    End Function

    ''' <summary>Writes a file into the stand-in's data folder of that service.</summary>
    Public Sub AddData(ByVal service As String, ByVal name As String, ByVal content As String)
        Directory.CreateDirectory(Path.Combine(Root, "data", service))
        File.WriteAllText(Path.Combine(Root, "data", service, name), content)
    End Sub

    ''' <summary>A new empty folder for one run's downloads.</summary>
    Public Function NewFolder() As String
        NewFolder = Path.Combine(Root, Path.GetRandomFileName())
        Directory.CreateDirectory(NewFolder)
    End Function

    ''' <summary>
    ''' Runs a copy of the built program whose downloader.exe.config points both service URLs at
    ''' the stand-in, with the given settings changed too. Gives the exit code and the output.
    ''' </summary>
    Public Function Run(ByVal arguments As String, Optional ByVal settings As Dictionary(Of String, String) = Nothing,
                        Optional ByVal serviceHost As String = "localhost") As (ExitCode As Integer, Output As String)
        Dim folder As String = NewFolder()
        Dim built As String = AppDomain.CurrentDomain.BaseDirectory
        File.Copy(Path.Combine(built, "downloader.exe"), Path.Combine(folder, "downloader.exe"))
        Dim config As New XmlDocument()
        config.Load(Path.Combine(built, "downloader.exe.config"))
        Dim values As New Dictionary(Of String, String) From {
            {"Downloader_DynamicsEE_DirectAccessEE", "http://" & serviceHost & ":" & Port & "/Services/DirectAccessEE.asmx"},
            {"Downloader_DynamicsOrig_DirectAccess", "http://" & serviceHost & ":" & Port & "/Services/DirectAccess.asmx"}}
        If settings IsNot Nothing Then
            For Each pair In settings
                values(pair.Key) = pair.Value
            Next
        End If
        For Each pair In values
            config.SelectSingleNode("//setting[@name='" & pair.Key & "']/value").InnerText = pair.Value
        Next
        config.Save(Path.Combine(folder, "downloader.exe.config"))

        Using program As Process = Process.Start(Mono(Path.Combine(folder, "downloader.exe"), arguments))
            Dim output As String = program.StandardOutput.ReadToEnd()
            program.WaitForExit()
            Return (program.ExitCode, output)
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _StandIn.Kill()
        _StandIn.Dispose()
        Directory.Delete(Root, True)
    End Sub

End Class
