Imports System.Reflection

Public Class CloseTests
    Implements IDisposable

    ''' <summary>
    ''' WM_SYSCOMMAND is sent with SC_CLOSE (&amp;HF060) or SC_MINIMIZE (&amp;HF020) in wParam.
    ''' </summary>
    Private Const WM_SYSCOMMAND As Integer = &H112
    Private Const WM_CLOSE As Integer = &H10

    <Fact>
    Public Sub CloseButtonHidesToTheTrayOpenBringsItBackAndExitCloses()
        Dim main = StartMain(TabXml("Work"))
        ' What Mono hands the form for the title bar's close button.
        Send(main, WM_SYSCOMMAND, &HF060)
        ' WM_CLOSE follows, as it does after the title bar's close button.
        Send(main, WM_CLOSE, 0)
        Assert.False(main.Visible)
        ' The form is hidden but not disposed.
        Assert.False(main.IsDisposed)
        ' The first item of the tray icon's menu brings the form back.
        main.NotifyIcon1.ContextMenu.MenuItems(0).PerformClick()
        Assert.True(main.Visible)
        Assert.Equal(FormWindowState.Normal, main.WindowState)
        ' Exit still closes the form for good after it was hidden.
        main.mnuFileExit.PerformClick()
        Assert.True(main.IsDisposed)
    End Sub

    <Fact>
    Public Sub MinimizingDoesNotTurnExitIntoHide()
        Dim main = StartMain(TabXml("Work"))
        Send(main, WM_SYSCOMMAND, &HF020)
        ' After a minimize, Exit must still dispose the form rather than hide it.
        main.mnuFileExit.PerformClick()
        Assert.True(main.IsDisposed)
    End Sub

    <Fact>
    Public Sub SecondStartEndsAndLeavesTheRunningCopy()
        ' Started as the README starts it: a copy of Mono under the program's name.
        Dim runtime = Path.Combine(Folder, "kibookmark")
        ' This gives an empty Folder to hold the runtime copy.
        NewFiles()
        File.Copy("/usr/bin/mono-sgen", runtime)
        Process.Start("chmod", "+x """ & runtime & """").WaitForExit()
        Dim programDir = Path.GetDirectoryName(GetType(frmMain).Assembly.Location)
        ' This program run keeps its ini folder beside the assembly, not beside the test host.
        Directory.CreateDirectory(Path.Combine(programDir, "ini"))
        File.WriteAllText(Path.Combine(programDir, "ini", "tab.xml"), TabXml("Work"))
        File.WriteAllText(Path.Combine(programDir, "ini", "details.xml"), DetailsXml(runtime))
        Dim info As New ProcessStartInfo(runtime, """" & GetType(frmMain).Assembly.Location & """") With {.UseShellExecute = False}
        Using first = Process.Start(info)
            Try
                ' The test waits up to 10 seconds (100 × 100 ms) for the first copy to create lnk,
                ' which shows it is running.
                For i = 1 To 100
                    If Directory.Exists(Path.Combine(programDir, "lnk")) Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                Using second = Process.Start(info)
                    ' The second copy must end by itself within 30 seconds.
                    Assert.True(second.WaitForExit(30000))
                    ' The second copy leaves the stored bookmarks as they were.
                    Assert.Equal(TabXml("Work"), File.ReadAllText(Path.Combine(programDir, "ini", "tab.xml")))
                    Assert.Equal(DetailsXml(runtime), File.ReadAllText(Path.Combine(programDir, "ini", "details.xml")))
                    Assert.Equal(0, second.ExitCode)
                End Using
                Assert.False(first.HasExited)
            Finally
                ' The first copy is killed even when an assertion failed.
                first.Kill()
                first.WaitForExit()
            End Try
        End Using
    End Sub

    Private Sub Send(main As frmMain, message As Integer, command As Integer)
        ' The message goes to the form's handle with the command as wParam, and the protected
        ' WndProc is reached by reflection.
        Dim msg = Windows.Forms.Message.Create(main.Handle, message, New IntPtr(command), IntPtr.Zero)
        GetType(frmMain).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(main, {msg})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CleanUp()
        ' This also removes the folders the separate program run made beside the assembly.
        CleanUp(Path.GetDirectoryName(GetType(frmMain).Assembly.Location))
    End Sub
End Class
