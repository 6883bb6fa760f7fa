''' <summary>
''' Checks frmMain's start-up: the tab names saved in tab.xml come first, with Customise after them,
''' or a single "Programs" tab when there is no tab file. The ini and lnk folders exist once it has
''' started.
''' </summary>
Public Class StartTests
    Implements IDisposable

    <Fact>
    Public Sub StartShowsTheSavedTabsThenCustomise()
        Dim main = StartMain(TabXml("Work", "Games"))
        Assert.Equal({"Work", "Games", "Customise"}, TabNames(main))
        Assert.True(Directory.Exists(Path.Combine(AppDir, "ini")))
        Assert.True(Directory.Exists(Path.Combine(AppDir, "lnk")))
        Assert.Equal(16, main.btnUp.Image.Width)
        main.mnuFileExit.PerformClick()
    End Sub

    <Fact>
    Public Sub StartWithoutTabFileShowsTheDefaultTab()
        Dim main = StartMain()
        Assert.Equal({"Programs", "Customise"}, TabNames(main))
        main.mnuFileExit.PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CleanUp()
    End Sub
End Class
