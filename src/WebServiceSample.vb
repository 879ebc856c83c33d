' Downloads one file from a web service and writes it to a folder. The module fields start from
' the application settings, and ParseParameters overrides them from the command line. Main then
' sets an optional proxy and calls the chosen service method on one of two service clients. It
' passes the returned bytes to SaveDownloadedFile, which may run a named conversion before
' writing. Every failure path goes through QuitError, which prints a message and ends the process
' with a numeric exit code, so no code after a failed step runs.
Imports System.Net, System.Text.RegularExpressions, System.Globalization, _
       System.Text, System.IO

Module WebServiceSample


    ''' <summary>
    ''' Each field starts from the application settings and may be replaced by a command-line
    ''' argument in ParseParameters, which Main runs before reading any of them.
    ''' </summary>
    Dim _Username As String = My.Settings.Username
    Dim _Password As String = My.Settings.Password
    Dim _Command As String = My.Settings.Command
    Dim _Folder As String = My.Settings.Folder
    ''' <summary>
    ''' Empty means no name was given, in which case Main takes the name proposed by the service
    ''' call.
    ''' </summary>
    Dim _Filename As String = ""
    Dim _Market As String = My.Settings.Market
    ''' <summary>
    ''' Defaults to the current day and is replaced only by a valid TradingDay argument.
    ''' </summary>
    Dim _TradingDay As Date = Today()
    Dim _InfoType As String = My.Settings.InfoType
    Dim _Subset As String = My.Settings.Subset
    Dim _Extension As String = My.Settings.Extension
    ''' <summary>
    ''' Held as text and passed to the service in that form; ParseParameters sets it to "True" or
    ''' "False".
    ''' </summary>
    Dim _Cyclic As String = CStr(My.Settings.Cyclic)
    ''' <summary>
    ''' Empty means the downloaded bytes are written unchanged; otherwise it holds a name accepted
    ''' by Conversions.IsKnown.
    ''' </summary>
    Dim _Conversion As String = ""
    Dim _EEVersion As Boolean = My.Settings.EE_Version
    ''' <summary>
    ''' Both clients are created when the module initialises, but each command calls only the one
    ''' that _EEVersion selects.
    ''' </summary>
    Dim _ws As New DynamicsOrig.DirectAccess()
    Dim _wsEE As New DynamicsEE.DirectAccessEE()

    Public Sub Main()

        ' SaveDownloadedFile compares retCode against the same literal, so both places must agree
        ' on the success status.
        Dim OKReturnCode As String = "OK"
        Dim retCode As String = ""

        Dim content() As Byte

        Dim proxy As WebProxy
        Dim dproxy As System.Net.IWebProxy


        Console.WriteLine("BIT@EPI.Dynamics Downloader Version " & My.Application.Info.Version.ToString())

        ParseParameters()

        Console.WriteLine("Connecting to Dynamics Server...")


        ' WebRequest.DefaultWebProxy is set process-wide before any service call. An empty
        ' ProxyServer uses the system proxy with the logged-on user's credentials. Otherwise an
        ' explicit server and port are used with a user name and password, and ProxyDomain is
        ' added only when it is not empty.
        If My.Settings.UseProxy Then

            If My.Settings.ProxyServer = "" Then

                dproxy = WebRequest.GetSystemWebProxy
                dproxy.Credentials = CredentialCache.DefaultNetworkCredentials
                WebRequest.DefaultWebProxy = dproxy

            ElseIf My.Settings.ProxyDomain = "" Then

                proxy = New WebProxy(My.Settings.ProxyServer, My.Settings.ProxyPort)

                proxy.Credentials = New Net.NetworkCredential(My.Settings.ProxyUser, My.Settings.ProxyPassword)
                WebRequest.DefaultWebProxy = proxy
            Else
                proxy = New WebProxy(My.Settings.ProxyServer, My.Settings.ProxyPort)
                proxy.Credentials = New Net.NetworkCredential(My.Settings.ProxyUser, My.Settings.ProxyPassword, My.Settings.ProxyDomain)
                WebRequest.DefaultWebProxy = proxy
            End If

        End If


        content = Nothing

        Try

            Dim proposedFile As String = ""

            ' The command is matched case-insensitively, so command=getinfofile works as well as
            ' the exact GetInfoFile argument. Every branch takes the same steps: call the service,
            ' fill in the name, save, then exit with the service's code if the status was not OK.
            Select Case _Command.ToLower
                Case "getprognosisfile"
                    If _EEVersion Then
                        Console.WriteLine("Downloading price prognosis file (EE-version)...")
                        content = _wsEE.GetPrognosisFile(_Market, _TradingDay, _InfoType, _
                                                         _Subset, _Extension, _Cyclic, _Username, _
                                                         _Password, proposedFile, retCode)
                    Else
                        Console.WriteLine("Downloading price prognosis file (original version)...")
                        content = _ws.GetPrognosisFile(_Market, _TradingDay, _InfoType, _
                                                       _Subset, _Extension, _Cyclic, _Username, _
                                                       _Password, proposedFile, retCode)
                    End If

                    ' The service's proposed name is used only when no Filename argument was
                    ' given.
                    If _Filename = "" Then _Filename = proposedFile

                    ' Saving comes before the status check because SaveDownloadedFile writes
                    ' nothing unless retCode is OK. QuitError then ends the run with retCode as
                    ' the exit code, so a returned "-12" gives exit code -12.
                    SaveDownloadedFile(retCode, content, _Filename)
                    If (retCode <> OKReturnCode) Then _
                        QuitError("Unable to download prognosis file.", retCode)
                Case "getinfofile"
                    If _EEVersion Then
                        Console.WriteLine("Downloading market info file (EE-version)...")
                        content = _wsEE.GetInfoFile(_Market, _TradingDay, _Extension, _Username, _Password, proposedFile, retCode)
                    Else
                        Console.WriteLine("Downloading market info file (original version)...")
                        content = _ws.GetInfoFile(_Market, _TradingDay, _Extension, _Username, _Password, proposedFile, retCode)
                    End If

                    If _Filename = "" Then _Filename = proposedFile
                    SaveDownloadedFile(retCode, content, _Filename)
                    If (retCode <> OKReturnCode) Then _
                      QuitError("Unable to download info file.", retCode)
                Case "gettermstructurefile"
                    If _EEVersion Then
                        Console.WriteLine("Downloading termstructure file (EE-version)...")
                        content = _wsEE.GetTermstructureFile(_Market, _TradingDay, _InfoType, _
                                                             _Extension, _Username, _
                                                             _Password, proposedFile, retCode)
                    Else
                        Console.WriteLine("Downloading termstructure file (original version)...")
                        content = _ws.GetTermstructureFile(_Market, _TradingDay, _InfoType, _
                                                           _Extension, _Username, _
                                                           _Password, proposedFile, retCode)
                    End If

                    If _Filename = "" Then _Filename = proposedFile
                    SaveDownloadedFile(retCode, content, _Filename)
                    If (retCode <> OKReturnCode) Then _
                        QuitError("Unable to download termstructure file.", retCode)
                Case Else
                    ' An unrecognised command prints the usage text and then exits with -999.
                    PrintUsage()
                    QuitError("Invalid command provided.", "-999")
            End Select

            ' This line is reached only when the chosen branch returned OK, because every failure
            ' path before it ends the process.
            Console.WriteLine("File '" & _Folder & "\" & _Filename & "' downloaded.")

        Catch ex As Exception

            ' Exceptions from the service call, saving or conversion all end with exit code -999.
            ' QuitError's Environment.Exit stops the process without raising an exception, so
            ' earlier QuitError calls never arrive here.
            QuitError(ex.Message, "-999")

        End Try

    End Sub


    ''' <summary>
    ''' Writes the downloaded bytes to _Folder when retCode is exactly "OK" and does nothing for any
    ''' other code. The name is lower-cased first, so the conversion and the saved file both see it
    ''' in lower case, e.g. "Prices.CSV" is saved as "prices.csv".
    ''' </summary>
    Private Sub SaveDownloadedFile(ByVal retCode As String, _
                                   ByVal content As Byte(), _
                                   ByVal filename As String)

        If retCode = "OK" Then

            filename = filename.ToLower

            If _Conversion <> "" Then
                Console.WriteLine("Applying conversion... " & _Conversion)
                ' The conversion receives the bytes and the lower-cased name, and the bytes it
                ' returns are written in place of the download.
                content = Conversions.Convert(content, filename, _Conversion)
                Console.WriteLine("Saving converted file...")
            Else
                Console.WriteLine("Saving file...")
            End If

            ' Opened only once the conversion has run, so a failed conversion leaves an existing
            ' file alone. FileMode.Create overwrites an existing file of the same name.
            Using fs As FileStream = New FileStream(_Folder & "\" & filename, FileMode.Create)
                fs.Write(content, 0, content.Length)
            End Using

        End If

    End Sub

    ''' <summary>
    ''' Only prints the command-line help; it sets no state and does not exit, so each caller
    ''' decides whether to quit afterwards.
    ''' </summary>
    Private Sub PrintUsage()
        Console.WriteLine()
        Console.WriteLine("USAGE: downloader.exe <command> [parameters] ")
        Console.WriteLine("                                [Folder=<output-folder-name>]")
        Console.WriteLine("                                [Filename=<output-file-name>]")
        Console.WriteLine("                                [Conversion=<name of conversion")
        Console.WriteLine()
        Console.WriteLine("This command line tools utilizes the web services ""https://www.provider.example/Services/DirectAccess.asmx"" ")
        Console.WriteLine("(respectively "".../DirectAccessEE.asmx"") to download information from the Dynamics server.")
        Console.WriteLine("The available commands are the same as the provided service functions. Please refer ")
        Console.WriteLine("to the service description to obtain the definition of the availble (or mandatory) ")
        Console.WriteLine("parameters for each command.")
        Console.WriteLine("Every parameter of a command can be specified as a command-line-parameter in the form ")
        Console.WriteLine("of <Parameter-Name>=<Parameter-Value> within the command line.")
        Console.WriteLine("If a parameter is omitted, then the default value as specified in downloader.exe.config is used.")
        Console.WriteLine()
        Console.WriteLine("Exceptions: - The ProposedFileName parameter must not be specified")
        Console.WriteLine("            - When the Filename parameter is omitted, then the file is saved ")
        Console.WriteLine("              with the filename which is proposed by the service.")
        Console.WriteLine("            - When the TradingDay is omitted, then the current day is ")
        Console.WriteLine("              assumed as the TradingDay.")
        Console.WriteLine()
        Console.WriteLine("The date format for the trading day is dd.mm.yyyy. (E.g. TradingDay=31.12.2012)")
        Console.WriteLine("For boolean parameters use ""true"" or ""false"" as possible values. (E.g. Cyclic=true)")
        Console.WriteLine()
        Console.WriteLine("Conversion:  If a conversion is provided, then the respective file is initially downloaded in the original format.")
        Console.WriteLine("             After downloading, the file is converted to the wanted format, and the resulting")
        Console.WriteLine("             file is place to the output folder.")
        Console.WriteLine("             Conversion routines are implemented separately for every customer, please contact")
        Console.WriteLine("             the Example Institute, if you need a specific conversion of a file format.")
        Console.WriteLine()
        Console.WriteLine("Exit codes: If the service call has been successful, the exit code = 0, ")
        Console.WriteLine("in case of an error, the exit code is a negative value which correspondents ")
        Console.WriteLine("to the failure codes in the documentation of the webservice available at")
        Console.WriteLine("https://www.provider.example/dynamics/Downloads/DirectAccess.aspx")
        Console.WriteLine("For any unknown error, the exit code -999 is returned.")
        Console.WriteLine()
        Console.WriteLine("Proxy settings:")
        Console.WriteLine("If you have to connect to the web server through a local proxy server, ")
        Console.WriteLine("provide the relevant information in the config file. ")
        Console.WriteLine()
        Console.WriteLine("Note: Setting UseProxy to True and leaving all other strings empty will use ")
        Console.WriteLine("the default internet explorer proxy settings of the currently logged on user.")

        Console.WriteLine()

    End Sub

    ''' <summary>
    ''' Reads the arguments left to right, so a later argument for the same key replaces an earlier
    ''' one. Any invalid argument ends the process through QuitError before the remaining arguments
    ''' are read.
    ''' </summary>
    Private Sub ParseParameters()
        For Each param As String In My.Application.CommandLineArgs

            ' The three command names match only with exact case. Any other argument, including a
            ' command name written in another case, must have the form key=value.
            If param = "GetInfoFile" Then
                _Command = "GetInfoFile"
            ElseIf param = "GetTermstructureFile" Then
                _Command = "GetTermstructureFile"
            ElseIf param = "GetPrognosisFile" Then
                _Command = "GetPrognosisFile"
            Else

                ' /help or /? prints the usage text and stops the program at once, ignoring any
                ' arguments that follow it.
                If param.StartsWith("/help") Or param.StartsWith("/?") Then
                    PrintUsage()
                    End ' Quit
                End If

                ' Exactly one "=" is allowed, so "password=a=b" splits into three parts and is
                ' rejected; a value of only spaces is rejected too. Because QuitError ends the
                ' process, parts(1) is read only after both checks pass.
                Dim parts() As String = param.Split("="c)
                If (parts.Length <> 2) Then
                    QuitError("Invalid command line parameter '" & param & "'", "-999")
                ElseIf parts(1).Trim.Length = 0 Then
                    QuitError("Invalid command line parametervalue '" & param & "'", "-999")
                End If

                ' Keys are compared in lower case, while values keep the case they were given in.
                Select Case parts(0).ToLower
                    Case "username"
                        _Username = parts(1)
                    Case "password"
                        _Password = parts(1)
                    Case "command"
                        _Command = parts(1)
                    Case "folder"
                        _Folder = parts(1)
                    Case "filename"
                        _Filename = parts(1)
                    Case "market"
                        _Market = parts(1)
                    Case "tradingday"
                        ' A value not in the form dd.MM.yyyy ends the run with exit code -999.
                        If Not Date.TryParseExact(parts(1), "dd.MM.yyyy", _
                            New System.Globalization.CultureInfo("de-DE"), _
                            System.Globalization.DateTimeStyles.None, _TradingDay) Then _
                            QuitError("Invalid command line parametervalue '" & param & "'", "-999")
                    Case "infotype"
                        _InfoType = parts(1)
                    Case "subset"
                        _Subset = parts(1)
                    Case "extension"
                        _Extension = parts(1)
                    Case "cyclic"
                        ' true, yes or ja in any case, or exactly 1, give True; anything else
                        ' gives False. The Boolean is stored as text, so "Yes" becomes "True" and
                        ' "0" becomes "False".
                        _Cyclic = CType(IIf(parts(1).ToLower = "true" Or _
                                            parts(1).ToLower = "yes" Or _
                                            parts(1).ToLower = "ja" Or _
                                            parts(1) = "1", True, False), String)
                    Case "ee_version"
                        ' Accepts the same values as cyclic but keeps the result as a Boolean,
                        ' which decides between _wsEE and _ws in Main.
                        _EEVersion = CType(IIf(parts(1).ToLower = "true" Or _
                                            parts(1).ToLower = "yes" Or _
                                            parts(1).ToLower = "ja" Or _
                                            parts(1) = "1", True, False), Boolean)
                    Case "conversion"
                        _Conversion = parts(1)
                        ' An unknown conversion name ends the run with -998, the only exit code
                        ' this method uses besides -999.
                        If Not (Conversions.IsKnown(_Conversion)) Then _
                            QuitError("Invalid conversion type: '" & _Conversion & _
                                      "' is unknown.", "-998")
                    Case Else
                        QuitError("Invalid command line parameter '" & param & "'", "-999")

                End Select

            End If
        Next

        ' This runs once all arguments are read, so the trading day is substituted wherever
        ' TradingDay stands on the command line. "{tradingday}" is replaced whatever its case,
        ' e.g. 31.12.2012 becomes "2012-12-31".
        If _Filename.ToLower.Contains("{tradingday}") Then
            _Filename = Regex.Replace(_Filename, "\{tradingday\}", _TradingDay.ToString("yyyy-MM-dd"), RegexOptions.IgnoreCase)
        End If

        Console.WriteLine("Paramters --> Command:    " & _Command)
        Console.WriteLine("              Username:   " & _Username)
        ' The password itself is never echoed; the log shows only whether one was given.
        Console.WriteLine("              Password:   " & _
                          If(_Password.Length > 0, "<provided, hidden from log>", "<not provided>"))
        Console.WriteLine("              Folder:     " & _
                          If(_Folder.Trim.Length > 0, _Folder, "<not provided, default folder will be used>"))
        Console.WriteLine("              Filename:   " & _
                          If(_Filename.Trim.Length > 0, _Filename, "<not provided, default proposed filename will be used>"))
        Console.WriteLine("              Market:     " & _Market)
        Console.WriteLine("              TradingDay: " & _TradingDay)
        Console.WriteLine("              InfoType:   " & _InfoType)
        Console.WriteLine("              Subset:     " & _Subset)
        Console.WriteLine("              Extension:  " & _Extension)
        Console.WriteLine("              Cyclic:     " & _Cyclic)
        Console.WriteLine("              EE-Version: " & _EEVersion)
        Console.WriteLine("              Conversion: " & _Conversion)
    End Sub

    ''' <summary>
    ''' Prints the message and ends the process. The exit code is read with Val from at most the
    ''' first four characters of code. For example, "-999" gives -999, "-1234" is cut to "-123" and
    ''' gives -123, and text with no leading number such as "ERR" gives 0.
    ''' </summary>
    Private Sub QuitError(ByVal msg As String, ByVal code As String)
        Console.WriteLine(msg & " - exit code " & code)

        System.Environment.ExitCode = CInt(Val(code.Substring(0, Math.Min(4, code.Length))))
        ' Environment.Exit ends the process directly rather than throwing, so callers never
        ' continue after this call and no surrounding Catch sees it.
        System.Environment.Exit(System.Environment.ExitCode)
    End Sub


End Module
