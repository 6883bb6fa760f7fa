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

    Friend Sub CleanUp()
        For Each folder In {"ini", "lnk"}
            If Directory.Exists(Path.Combine(AppDir, folder)) Then Directory.Delete(Path.Combine(AppDir, folder), True)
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
