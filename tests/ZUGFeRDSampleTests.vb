' Form1's paths, o:\temp\..., are plain file names in the current folder under Mono on Linux.
Public Class ZUGFeRDSampleTests
    Implements IDisposable
    ''' <summary>
    ''' The constructor changes the process-wide current directory, so it is remembered here and put
    ''' back in Dispose.
    ''' </summary>
    Private ReadOnly Started As String = Environment.CurrentDirectory
    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Path.GetRandomFileName)).FullName

    Public Sub New()
        Environment.CurrentDirectory = Folder
    End Sub

    ''' <summary>Clicks a button of Form1 and tells whether it showed a message, which is closed.</summary>
    Private Function Click(name As String) As Boolean
        Dim shown = False
        ' The 100 ms WinForms timer ticks while the click's message loop runs, so it can close any
        ' dialog the click opens.
        Using form As New ZUGFeRDSample.Form1, timer As New Timer With {.Interval = 100}
            form.Show()
            AddHandler timer.Tick, Sub()
                                       ' Every open form other than Form1 counts as a shown
                                       ' message. ToList copies the collection first because
                                       ' closing a form changes Application.OpenForms.
                                       For Each dialog In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot form).ToList
                                           shown = True
                                           dialog.Close()
                                       Next
                                   End Sub
            timer.Start()
            CType(form.Controls(name), Button).PerformClick()
            ' After the click returns, every control must be enabled again.
            Assert.True(form.Controls.Cast(Of Control).All(Function(c) c.Enabled))
        End Using
        Return shown
    End Function

    <Fact>
    Public Sub XmlKonvertierenWritesTheSameInvoiceAgain()
        ' Puts the sample invoice from the test output folder under the name Form1 reads from the
        ' current folder.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "testing.xml"), "o:\temp\testing.xml")
        Assert.False(Click("Button2"))
        ' The written invoice must match the input element for element.
        Assert.True(XNode.DeepEquals(XElement.Load("o:\temp\testing.xml"), XElement.Load("o:\temp\newtesting.xml")))
    End Sub

    <Theory>
    <InlineData("Button2", False)>
    <InlineData("Button1", True)>
    <InlineData("Button3", True)>
    Public Sub WithoutInputOrLicenceNothingIsWritten(name As String, licenceMessage As Boolean)
        ' Only Button1 and Button3 are expected to show a message.
        Assert.Equal(licenceMessage, Click(name))
        ' Nothing at all may be written into the folder.
        Assert.Empty(Directory.GetFiles(Folder))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The working directory is restored first, so the process no longer points into the folder
        ' being deleted.
        Environment.CurrentDirectory = Started
        Directory.Delete(Folder, True)
    End Sub
End Class
