' Converts a whitespace-separated text export into lines of "timestamp;value", choosing the
' conversion by a case-insensitive type name. IsKnown and Convert recognize the same single name,
' and Convert returns Nothing for any other name, so callers can check IsKnown first.
Imports System.IO

Public Class Conversions

    Public Shared Function IsKnown(ByVal conversionType As String) As Boolean
        Select Case conversionType.ToLower
            Case "gasendtsinclhourscsv"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function Convert(ByVal content() As Byte, ByVal filename As String, ByVal conversionType As String) As Byte()
        ' ToLower makes the match case-insensitive, and a Nothing type name throws here.
        Select Case conversionType.ToLower
            Case "gasendtsinclhourscsv"
                Return ConvertGasEndTSInclHoursCSV(content)
        End Select
        Return Nothing
    End Function

    Private Shared Function ConvertGasEndTSInclHoursCSV(ByVal content() As Byte) As Byte()

        Dim myStream As IO.MemoryStream
        myStream = New IO.MemoryStream(content)
        Dim sr As StreamReader
        sr = New StreamReader(myStream)

        Dim outputStream As New IO.MemoryStream
        Dim sw As New StreamWriter(outputStream)

        Dim inputline As String
        Dim i As Integer
        ' Skips five header lines before the data rows.
        For i = 1 To 5
            sr.ReadLine()
        Next

        inputline = sr.ReadLine
        ' Stops at the first blank line or at end of input, because Trim(Nothing) gives an empty
        ' string.
        While Trim(inputline) <> ""
            Try
                Dim oldlength As Integer
                ' Collapses space runs so Split gives the date in fields(0), the time of day in
                ' fields(1) and the value in fields(2).
                Do
                    oldlength = inputline.Length
                    inputline = inputline.Replace("  ", " ")
                Loop While oldlength <> inputline.Length
                Dim fields() As String = inputline.Split(" "c)
                Dim zeit = DateTime.Parse(fields(0) & " " & fields(1), New System.Globalization.CultureInfo("de-DE"))
                ' A reading at 23:00 becomes 05:00 two calendar days later.
                zeit = zeit.AddDays(1).AddHours(6)
                Dim value As String
                ' Turns a decimal comma into a point, and any fields after the third are ignored.
                value = fields(2).Replace(",", ".")
                sw.WriteLine(zeit.ToString("dd.MM.yyyy HH:mm") & ";" & value)
                inputline = sr.ReadLine
            Catch ex As Exception
                ' Any unparsable line ends the whole process with exit code -999 instead of
                ' returning partial output.
                Console.WriteLine("Error during file conversion in line '" & inputline & "':" & ex.Message & " - exit code -999")
                Environment.ExitCode = -999
                Environment.Exit(Environment.ExitCode)
            End Try
        End While
        ' Writes the buffered text into outputStream before ToArray copies it out.
        sw.Flush()
        Return outputStream.ToArray
    End Function

End Class
