' Downloads the URL given on the command line with WebClientWithTimeout and prints the text, or the
' error when the request gives up.
Module Program
    Sub Main(args As String())
        Try
            Console.WriteLine(New PrideVio.WebClientWithTimeout().DownloadString(args(0)))
        Catch ex As Net.WebException
            Console.WriteLine(ex.Status.ToString & ": " & ex.Message)
        End Try
    End Sub
End Module
