Imports Microsoft.Win32

Public Class CustomiseTests
    Implements IDisposable

    ''' <summary>
    ''' The program writes the value named Product under this current-user key when start-up is
    ''' turned on.
    ''' </summary>
    Private Const RunKey As String = "Software\Microsoft\Windows\CurrentVersion\Run"
    ' The program's product name, as the program itself reads it.
    Private Const Product As String = "kibookmark"

    <Fact>
    Public Sub AddEditDialogRefusesEmptyAndAdminNamesAndDropsDigits()
        ' The dialog is tested on its own, and its NewName event collects each accepted name.
        Dim dialog As New frmAddEdit
        Dim names As New List(Of String)
        AddHandler dialog.NewName, Sub(name) names.Add(name)
        dialog.Show()
        ' Blank and "ADMIN" names get an error on txtName and leave the dialog open.
        For Each refused In {"  ", "ADMIN"}
            dialog.txtName.Text = refused
            dialog.btnOK.PerformClick()
            Assert.NotEqual("", dialog.errProvider.GetError(dialog.txtName))
            Assert.True(dialog.Visible)
        Next
        ' A digit key press is marked handled so it is kept out, while a letter passes through.
        Dim digit As New KeyPressEventArgs("7"c), letter As New KeyPressEventArgs("b"c)
        Raise(dialog.txtName, "OnKeyPress", digit)
        Raise(dialog.txtName, "OnKeyPress", letter)
        Assert.True(digit.Handled)
        Assert.False(letter.Handled)
        ' Surrounding spaces are trimmed before NewName is raised, and OK closes and disposes the
        ' dialog.
        dialog.txtName.Text = " Music "
        dialog.btnOK.PerformClick()
        Assert.Equal({"Music"}, names)
        Assert.True(dialog.IsDisposed)
    End Sub

    <Fact>
    Public Sub AddedTabIsListedThenCreatedByApply()
        Dim main = StartMain(TabXml("Work"))
        main.tbcMain.SelectedTab = main.tbpAdmin
        ' The answer must be set before the click, since Add shows the dialog modally and the
        ' click returns only after it closes.
        OnModal(Sub(dialog) EnterName(dialog, "Music"))
        main.btnAdd.PerformClick()
        ' Add changes only the pending list and turns Apply on, and the tabs wait for Apply.
        Assert.Equal({"Work", "Music"}, ListNames(main))
        Assert.True(main.btnApply.Enabled)
        ' A click leaves the focus on Apply, inside the settings tab that Apply rebuilds.
        main.ActiveControl = main.btnApply
        main.btnApply.PerformClick()
        Assert.Equal({"Work", "Music", "Customise"}, TabNames(main))
        ' Apply turns itself off again.
        Assert.False(main.btnApply.Enabled)
        main.mnuFileExit.PerformClick()
    End Sub

    <Fact>
    Public Sub RenamedAndMovedTabsKeepTheirBookmarksAfterApply()
        Dim files = NewFiles("notes.txt")
        Dim main = StartMain(TabXml("Work", "Games"), DetailsXml(files))
        main.tbcMain.SelectedTab = main.tbpAdmin
        Dim shown As String = Nothing
        OnModal(Sub(dialog)
                    ' The dialog's text is taken as Edit opens, to check it starts with the
                    ' current name.
                    shown = CType(dialog, frmAddEdit).txtName.Text
                    EnterName(dialog, "Office")
                End Sub)
        main.btnEdit.PerformClick()
        Assert.Equal("Work", shown)
        ' Down moves the renamed row below Games.
        main.btnDown.PerformClick()
        Assert.Equal({"Games", "Office"}, ListNames(main))
        main.btnUp.PerformClick()
        ' Up then Down brings back the same order.
        main.btnDown.PerformClick()
        main.btnApply.PerformClick()
        Assert.Equal({"Games", "Office", "Customise"}, TabNames(main))
        ' The bookmark saved on the first tab, Work, follows it to position 1 as Office.
        Assert.Equal(files, Harness.Labels(main.tbcMain.TabPages(1)).Select(Function(l) l.Tag.ToString))
        Assert.Empty(main.tbcMain.TabPages(0).Controls)
        main.mnuFileExit.PerformClick()
    End Sub

    <Fact>
    Public Sub RemoveRefusesATabWithBookmarksAndSelectsTheRowAbove()
        Dim files = NewFiles("notes.txt")
        Dim main = StartMain(TabXml("Work", "Games", "Music"), DetailsXml(files))
        main.tbcMain.SelectedTab = main.tbpAdmin
        Dim boxes = OnModal(Sub(box) box.Close())
        ' Work holds the only bookmark, since DetailsXml puts every path on tab index 0.
        main.lvwTabs.Items(0).Selected = True
        main.btnRemove.PerformClick()
        Assert.Equal({"The selected tab contains bookmarks. Please delete them before removing the tab"}, boxes)
        ' Removing the last row, Music, leaves the row above it, Games, selected.
        main.lvwTabs.Items(2).Selected = True
        main.btnRemove.PerformClick()
        Assert.Equal({"Work", "Games"}, ListNames(main))
        Assert.True(main.lvwTabs.Items(1).Selected)
        ' Focus is set on Apply as in the Add test, inside the tab Apply rebuilds.
        main.ActiveControl = main.btnApply
        main.btnApply.PerformClick()
        Assert.Equal({"Work", "Games", "Customise"}, TabNames(main))
        main.mnuFileExit.PerformClick()
    End Sub

    <Fact>
    Public Sub UndoRestoresTheListAndClosingAsksToApply()
        Dim main = StartMain(TabXml("Work", "Games"))
        main.tbcMain.SelectedTab = main.tbpAdmin
        main.btnDown.PerformClick()
        ' Reset restores the saved order and turns Apply off.
        main.btnReset.PerformClick()
        Assert.Equal({"Work", "Games"}, ListNames(main))
        Assert.False(main.btnApply.Enabled)
        ' On the first pass, No leaves the saved order, so after restart Down swaps Work and Games
        ' again; on the second pass, Yes saves Games, Work.
        For Each reply In {"No", "Yes"}
            main.btnDown.PerformClick()
            Dim boxes = OnModal(Sub(box) Click(box, reply))
            main.mnuFileExit.PerformClick()
            Assert.Equal({"Do you want to apply the changes you have made?"}, boxes)
            main = Restart()
            main.tbcMain.SelectedTab = main.tbpAdmin
        Next
        Assert.Equal({"Games", "Work", "Customise"}, TabNames(main))
        main.mnuFileExit.PerformClick()
    End Sub

    <Fact>
    Public Sub StartupSettingWritesAndRemovesTheRunEntry()
        ' The Run key is created first so the program has it to write into.
        Registry.CurrentUser.CreateSubKey(RunKey).Close()
        Dim main = StartMain(TabXml("Work"))
        main.tbcMain.SelectedTab = main.tbpAdmin
        main.chkStartup.Checked = True
        Assert.True(main.btnApply.Enabled)
        main.btnApply.PerformClick()
        ' The value is the host's executable path, because the form runs inside the test host.
        Assert.Equal(Application.ExecutablePath, Registry.CurrentUser.OpenSubKey(RunKey).GetValue(Product))
        main.mnuFileExit.PerformClick()
        ' Exit writes the start-up flag to tab.xml, and the next start restores the box from it.
        Assert.Contains("<Startup>True</Startup>", File.ReadAllText(Path.Combine(AppDir, "ini", "tab.xml")))
        main = Restart()
        main.tbcMain.SelectedTab = main.tbpAdmin
        Assert.True(main.chkStartup.Checked)
        main.chkStartup.Checked = False
        main.btnApply.PerformClick()
        ' Unchecking and applying deletes the value.
        Assert.Null(Registry.CurrentUser.OpenSubKey(RunKey).GetValue(Product))
        main.mnuFileExit.PerformClick()
    End Sub

    <Fact>
    Public Sub HelpAboutShowsTheAboutBox()
        Dim main = StartMain(TabXml("Work"))
        main.tbcMain.SelectedTab = main.tbpAdmin
        Dim shown As Form = Nothing
        OnModal(Sub(box)
                    shown = box
                    box.Close()
                End Sub)
        main.mnuHelpAbout.PerformClick()
        Assert.IsType(Of frmAbout)(shown)
        main.mnuFileExit.PerformClick()
    End Sub

    Private Function ListNames(main As frmMain) As String()
        ' This reads the pending list in lvwTabs, which can differ from the tabs until Apply.
        Return main.lvwTabs.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
    End Function

    ''' <summary>
    ''' Types the name into the Add/Edit dialog and presses OK.
    ''' </summary>
    Private Sub EnterName(dialog As Form, name As String)
        ' The helper is called from OnModal callbacks on the shown Add/Edit dialog.
        CType(dialog, frmAddEdit).txtName.Text = name
        CType(dialog, frmAddEdit).btnOK.PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CleanUp()
    End Sub
End Class
