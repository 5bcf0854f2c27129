' Usage: LorbeLioExample.exe EXISTING LINK COPY PATH
' Links LINK to EXISTING, copies EXISTING to COPY (refusing an existing COPY) and prints the
' attributes of PATH.
Module Program
    Sub Main(args As String())
        Report("CreateHardLink", CreateHardLink(args(1), args(0), IntPtr.Zero))
        Report("CopyFile", CopyFile(args(0), args(2), True))
        Dim attributes = GetFileAttributes(args(3))
        Report("GetFileAttributes = 0x" & Hex(attributes), attributes <> -1)
    End Sub

    Sub Report(name As String, result As Boolean)
        Console.WriteLine(name & ": " & If(result, "True", "False, error " & Marshal.GetLastWin32Error))
    End Sub
End Module
