Imports System.IO, System.Net, Xunit

''' <summary>
''' Each test runs downloader.exe as users do, against the stand-in for the provider's services.
''' The process's exit code is the program's code modulo 256.
''' </summary>
Public Class DownloaderTests
    Implements IClassFixture(Of StandInFixture)

    Private ReadOnly _Fixture As StandInFixture
    Private ReadOnly _Login As String = " Username=" & StandInFixture.Username & " Password=" & StandInFixture.Password

    Public Sub New(ByVal fixture As StandInFixture)
        _Fixture = fixture
    End Sub

    ''' <summary>
    ''' Keeps the low eight bits, as the exit code does: -1 gives 255, -2 gives 254, -998 gives 26
    ''' and -999 gives 25.
    ''' </summary>
    Private Shared Function ExitCodeOf(ByVal code As Integer) As Integer
        Return code And 255
    End Function

    ''' <summary>
    ''' Serves content as dataFile, runs the program with the arguments and the login, and checks
    ''' that it succeeds and saves the content as savedFile.
    ''' </summary>
    Private Sub AssertSaved(ByVal service As String, ByVal dataFile As String, ByVal content As String,
                            ByVal arguments As String, ByVal savedFile As String)
        _Fixture.AddData(service, dataFile, content)
        ' A fresh folder per call, so the check below can only find what this run saved.
        Dim folder As String = _Fixture.NewFolder()
        Dim result = _Fixture.Run(arguments & " Folder=" & folder & _Login)
        Assert.Equal(0, result.ExitCode)
        ' Compared as text, so the content must survive the base64 round trip through the SOAP
        ' response unchanged.
        Assert.Equal(content, File.ReadAllText(Path.Combine(folder, savedFile)))
    End Sub

    <Fact>
    Public Sub GetInfoFileSavesTheProposedFileLowercasedInFolder()
        AssertSaved("DirectAccessEE", "Info_Austria_20121231.txt", "info EE", "GetInfoFile Market=Austria TradingDay=31.12.2012", "info_austria_20121231.txt")
    End Sub

    <Fact>
    Public Sub EEVersionFalseDownloadsThroughTheOriginalService()
        ' The data exists only under DirectAccess, so a request sent to DirectAccessEE would get
        ' "-2" and fail the test.
        AssertSaved("DirectAccess", "Info_France_20121231.txt", "info original", "GetInfoFile EE_Version=false Market=France TradingDay=31.12.2012", "info_france_20121231.txt")
    End Sub

    <Fact>
    Public Sub GetTermstructureFileSendsInfoType()
        AssertSaved("DirectAccessEE", "Termstructure_Italy_PEAK_20130102.csv", "term", "GetTermstructureFile Market=Italy InfoType=PEAK Extension=csv TradingDay=02.01.2013", "termstructure_italy_peak_20130102.csv")
    End Sub

    <Fact>
    Public Sub GetPrognosisFileSendsInfoTypeSubsetAndCyclic()
        AssertSaved("DirectAccessEE", "Prognosis_Spain_BASE_Hours_20130102_cyclic.txt", "prognosis", "GetPrognosisFile Market=Spain InfoType=BASE Subset=Hours Cyclic=ja TradingDay=02.01.2013", "prognosis_spain_base_hours_20130102_cyclic.txt")
    End Sub

    <Fact>
    Public Sub FilenameTakesTheTradingDayGivenAfterIt()
        _Fixture.AddData("DirectAccessEE", "Info_Poland_20121231.txt", "prices")
        Dim folder As String = _Fixture.NewFolder()
        Dim result = _Fixture.Run("GetInfoFile Filename=Prices_{TradingDay}.txt Market=Poland TradingDay=31.12.2012 Folder=" & folder & _Login)
        Assert.Equal(0, result.ExitCode)
        ' Comparing the whole listing also proves that exactly one file was saved, as yyyy-MM-dd
        ' and lowercased.
        Assert.Equal(New String() {"prices_2012-12-31.txt"}, Directory.GetFiles(folder).Select(AddressOf Path.GetFileName).ToArray())
    End Sub

    <Fact>
    Public Sub ConversionSavesTheConvertedFile()
        ' Five header lines, columns split by runs of spaces, decimal commas and an empty line
        ' exercise the conversion.
        _Fixture.AddData("DirectAccessEE", "Info_Czechia_20131014.txt",
                         "h1" & vbLf & "h2" & vbLf & "h3" & vbLf & "h4" & vbLf & "h5" & vbLf &
                         "01.10.2013 00:00   12,5" & vbLf & "13.10.2013 05:00 7,25" & vbLf & vbLf & "14.10.2013 00:00 1,0" & vbLf)
        Dim folder As String = _Fixture.NewFolder()
        Dim result = _Fixture.Run("GetInfoFile Conversion=GasEndTSInclHoursCSV Market=Czechia TradingDay=14.10.2013 Folder=" & folder & _Login)
        Assert.Equal(0, result.ExitCode)
        ' Each time moves 30 hours, 01.10.2013 00:00 to 02.10.2013 06:00, commas become points and
        ' the separator becomes ';'; the row dated on the trading day itself does not appear.
        Assert.Equal(New String() {"02.10.2013 06:00;12.5", "14.10.2013 11:00;7.25"},
                     File.ReadAllLines(Path.Combine(folder, "info_czechia_20131014.txt")))
    End Sub

    <Fact>
    Public Sub DefaultsComeFromTheConfig()
        ' No TradingDay is given, so the program falls back to today, and the data and saved names
        ' must carry today's date.
        Dim today As String = Date.Today.ToString("yyyyMMdd")
        _Fixture.AddData("DirectAccess", "Termstructure_Norway_OFFPEAK_" & today & ".dat", "defaults")
        Dim folder As String = _Fixture.NewFolder()
        ' Empty arguments: the command and all parameters come from config settings, which Run
        ' writes into existing setting elements of the same names.
        Dim result = _Fixture.Run("", New Dictionary(Of String, String) From {
            {"Command", "GetTermstructureFile"}, {"Market", "Norway"}, {"InfoType", "OFFPEAK"}, {"Extension", "dat"},
            {"EE_Version", "False"}, {"Folder", folder}, {"Username", StandInFixture.Username}, {"Password", StandInFixture.Password}})
        Assert.Equal(0, result.ExitCode)
        Assert.Equal("defaults", File.ReadAllText(Path.Combine(folder, "termstructure_norway_offpeak_" & today & ".dat")))
    End Sub

    <Fact>
    Public Sub DownloadGoesThroughTheConfiguredProxy()
        _Fixture.AddData("DirectAccessEE", "Info_Sweden_20121231.txt", "proxied")
        Dim folder As String = _Fixture.NewFolder()
        Using proxy As New ForwardingProxy(_Fixture.Port)
            Dim result = _Fixture.Run("GetInfoFile Market=Sweden TradingDay=31.12.2012 Folder=" & folder & _Login,
                                      New Dictionary(Of String, String) From {
                                          {"UseProxy", "True"}, {"ProxyServer", "localhost"}, {"ProxyPort", CStr(proxy.Port)}},
                                      "stand-in.invalid")
            Assert.Equal(0, result.ExitCode)
            ' Exactly one request passed through the proxy.
            Assert.Equal(1, proxy.Forwarded)
        End Using
        ' Checked after the proxy is closed, since the file was written before the run ended.
        Assert.Equal("proxied", File.ReadAllText(Path.Combine(folder, "info_sweden_20121231.txt")))
    End Sub

    <Fact>
    Public Sub HelpPrintsTheUsage()
        Dim result = _Fixture.Run("/help")
        Assert.Equal(0, result.ExitCode)
        Assert.Contains("USAGE: downloader.exe", result.Output)
    End Sub

    <Fact>
    Public Sub RefusedDownloadsExitWithTheServicesRetCodeAndSaveNothing()
        _Fixture.AddData("DirectAccessEE", "Info_Denmark_20121231.txt", "info")
        Dim folder As String = _Fixture.NewFolder()
        Dim wrongPassword = _Fixture.Run("GetInfoFile Market=Denmark TradingDay=31.12.2012 Username=" & StandInFixture.Username & " Password=wrong Folder=" & folder)
        Assert.Equal(ExitCodeOf(-1), wrongPassword.ExitCode)
        Dim missingFile = _Fixture.Run("GetInfoFile Market=Denmark TradingDay=01.01.2013 Folder=" & folder & _Login)
        Assert.Equal(ExitCodeOf(-2), missingFile.ExitCode)
        ' Both runs shared this folder, so this shows neither one saved anything.
        Assert.Empty(Directory.GetFiles(folder))
    End Sub

    <Fact>
    Public Sub InvalidParametersAndCommandsExitWithMinus999()
        ' An unknown parameter, an empty value and a date with slashes are all rejected; the third
        ' run carries a valid login, so the date alone causes the failure.
        Assert.Equal(ExitCodeOf(-999), _Fixture.Run("GetInfoFile Colour=red").ExitCode)
        Assert.Equal(ExitCodeOf(-999), _Fixture.Run("GetInfoFile Market=").ExitCode)
        Assert.Equal(ExitCodeOf(-999), _Fixture.Run("GetInfoFile TradingDay=31/12/2012" & _Login).ExitCode)
        Dim unknownCommand = _Fixture.Run("Command=GetEverything")
        Assert.Equal(ExitCodeOf(-999), unknownCommand.ExitCode)
        Assert.Contains("USAGE: downloader.exe", unknownCommand.Output)
    End Sub

    <Fact>
    Public Sub ConversionErrors()
        ' The data row's day 32 cannot be parsed as a date.
        _Fixture.AddData("DirectAccessEE", "Info_Latvia_20121231.txt", "h1" & vbLf & "h2" & vbLf & "h3" & vbLf & "h4" & vbLf & "h5" & vbLf & "32.12.2012 00:00 1,0" & vbLf)
        Dim folder As String = _Fixture.NewFolder()
        Dim unknown = _Fixture.Run("GetInfoFile Conversion=nope Market=Latvia TradingDay=31.12.2012 Folder=" & folder & _Login)
        ' An unknown conversion name fails with -998, and the empty folder shows it fails before
        ' anything is saved.
        Assert.Equal(ExitCodeOf(-998), unknown.ExitCode)
        Assert.Empty(Directory.GetFiles(folder))
        Dim badRow = _Fixture.Run("GetInfoFile Conversion=GasEndTSInclHoursCSV Market=Latvia TradingDay=31.12.2012 Folder=" & folder & _Login)
        Assert.Equal(ExitCodeOf(-999), badRow.ExitCode)
        ' The message quotes the offending row as it stands in the file.
        Assert.Contains("in line '32.12.2012 00:00 1,0'", badRow.Output)
    End Sub

End Class

''' <summary>
''' A small forwarding proxy on localhost that passes each request on to the stand-in, for a
''' service URL that names a host only the proxy can reach.
''' </summary>
Public Class ForwardingProxy
    Implements IDisposable

    ''' <summary>
    ''' Comes from FreePort, which lets the OS pick an unused loopback port.
    ''' </summary>
    Public ReadOnly Port As Integer = StandInFixture.FreePort()
    ''' <summary>
    ''' Incremented with Interlocked on the listener's callback thread and read by the test once the
    ''' run has finished.
    ''' </summary>
    Public Forwarded As Integer
    Private ReadOnly _Listener As New HttpListener()
    Private ReadOnly _Target As Integer

    Public Sub New(ByVal target As Integer)
        _Target = target
        _Listener.Prefixes.Add("http://*:" & Port & "/")
        _Listener.Start()
        ' Only one accept is ever pending; Forward starts the next one when it is done, so
        ' requests are handled one at a time.
        _Listener.BeginGetContext(AddressOf Forward, Nothing)
    End Sub

    Private Sub Forward(ByVal pending As IAsyncResult)
        Dim context As HttpListenerContext = _Listener.EndGetContext(pending)
        Threading.Interlocked.Increment(Forwarded)
        Dim request As HttpWebRequest = CType(WebRequest.Create("http://localhost:" & _Target & context.Request.Url.PathAndQuery), HttpWebRequest)
        ' Goes direct, not through any default proxy of the machine.
        request.Proxy = Nothing
        request.Method = context.Request.HttpMethod
        request.ContentType = context.Request.ContentType
        request.Headers("SOAPAction") = context.Request.Headers("SOAPAction")
        Using body As Stream = request.GetRequestStream()
            context.Request.InputStream.CopyTo(body)
        End Using
        Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
            context.Response.ContentType = response.ContentType
            response.GetResponseStream().CopyTo(context.Response.OutputStream)
        End Using
        context.Response.Close()
        ' Re-arms the listener for the next request only after this response has been closed.
        _Listener.BeginGetContext(AddressOf Forward, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Listener.Close()
    End Sub

End Class
