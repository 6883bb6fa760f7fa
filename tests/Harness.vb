Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's forms inside the test host. The program keeps ini/ and lnk/ beside the
''' running executable, which here is the test host.
''' </summary>
Friend Module Harness
    Friend ReadOnly AppDir As String = Application.StartupPath

    ''' <summary>
    ''' Starts frmMain as the program does, on a clean folder holding only the given ini files.
    ''' </summary>
    Friend Function StartMain(Optional tabXml As String = Nothing, Optional detailsXml As String = Nothing) As frmMain
        CleanUp()
        Directory.CreateDirectory(Path.Combine(AppDir, "ini"))
        If tabXml IsNot Nothing Then File.WriteAllText(Path.Combine(AppDir, "ini", "tab.xml"), tabXml)
        If detailsXml IsNot Nothing Then File.WriteAllText(Path.Combine(AppDir, "ini", "details.xml"), detailsXml)
        Return Restart()
    End Function

    ''' <summary>
    ''' Starts frmMain again on what the last run left.
    ''' </summary>
    Friend Function Restart() As frmMain
        Dim main As New frmMain
        main.Show()
        Return main
    End Function

    Friend Function TabXml(ParamArray names() As String) As String
        Return "<Tab>" & String.Concat(names.Select(Function(n) "<TabName>" & n & "</TabName>")) & "<Startup>False</Startup></Tab>"
    End Function

    Friend Function DetailsXml(ParamArray paths() As String) As String
        Return "<Programs>" & String.Concat(paths.Select(Function(p) "<Path TabIndex=""0"">" & p & "</Path>")) & "</Programs>"
    End Function

    Friend Sub CleanUp(Optional programDir As String = Nothing)
        For Each name In {"ini", "lnk"}
            Dim made = Path.Combine(If(programDir, AppDir), name)
            If Directory.Exists(made) Then Directory.Delete(made, True)
        Next
    End Sub

    Friend Function TabNames(main As frmMain) As String()
        Return main.tbcMain.TabPages.Cast(Of TabPage).Select(Function(t) t.Text).ToArray()
    End Function

    Friend Function Labels(page As TabPage) As TextBox()
        Return page.Controls.OfType(Of TextBox).ToArray()
    End Function

    ''' <summary>
    ''' Raises a control's event as Windows Forms would, e.g. Raise(label, "OnDoubleClick", EventArgs.Empty).
    ''' </summary>
    Friend Sub Raise(target As Control, method As String, args As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, {args})
    End Sub

    ''' <summary>
    ''' Answers the next modal window (a message box or a dialog) once it shows: answer acts on it.
    ''' The returned list collects each message box's text.
    ''' </summary>
    Friend Function OnModal(answer As Action(Of Form)) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim modal = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal)
                                   If modal Is Nothing Then Return
                                   timer.Dispose()
                                   Dim text = modal.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                   If text IsNot Nothing Then texts.Add(CStr(text.GetValue(modal)))
                                   answer(modal)
                               End Sub
        timer.Start()
        Return texts
    End Function

    ''' <summary>
    ''' Clicks the button of that text (without its access key) on a message box or dialog.
    ''' </summary>
    Friend Sub Click(box As Form, text As String)
        box.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = text).PerformClick()
    End Sub
End Module

''' <summary>
''' Files for bookmarks in a fresh folder. A name ending in .sh is a program: started, it appends
''' its path to the log, one line each.
''' </summary>
Friend Module Desktop
    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "kibookmark-tests")
    Friend ReadOnly StartLog As String = Path.Combine(Folder, "started.log")

    Friend Function NewFiles(ParamArray names() As String) As String()
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Directory.CreateDirectory(Folder)
        Dim files = names.Select(Function(n) Path.Combine(Folder, n)).ToArray()
        For Each name In files
            File.WriteAllText(name, "#!/bin/sh" & vbLf & "echo ""$0"" >> '" & StartLog & "'" & vbLf)
            If name.EndsWith(".sh") Then Process.Start("chmod", "+x """ & name & """").WaitForExit()
        Next
        Return files
    End Function

    ''' <summary>
    ''' The programs started so far, waiting a little for them to run.
    ''' </summary>
    Friend Function Started(Optional count As Integer = 1) As String()
        For i = 1 To 50
            If File.Exists(StartLog) AndAlso File.ReadAllLines(StartLog).Length >= count Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return If(File.Exists(StartLog), File.ReadAllLines(StartLog), {})
    End Function
End Module
