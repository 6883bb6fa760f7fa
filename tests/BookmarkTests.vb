''' <summary>
''' Tests how frmMain places, starts, removes and saves bookmarks, checking the TextBox labels and
''' PictureBox icons it puts on each tab page. Each test writes the ini files or drops files onto a
''' tab page, starts the form, and then inspects the page's controls and the files beside the test
''' host. Drop raises the page's OnDragDrop with Copy effects, as a real drag would. Every test ends
''' with File &gt; Exit so the form is closed before the next one starts, and Dispose deletes the
''' ini and lnk folders.
''' </summary>
Public Class BookmarkTests
    Implements IDisposable

    <Fact>
    Public Sub StartPlacesSavedBookmarksInRowsWithShortenedNames()
        ' Eleven short names (a1.txt to a11.txt) and one long one make twelve bookmarks: enough to
        ' wrap onto a second row, with the long name last so it can be shortened.
        Dim files = NewFiles(Enumerable.Range(1, 11).Select(Function(n) "a" & n & ".txt").Concat({"a much longer name.txt"}).ToArray())
        Dim main = StartMain(TabXml("Work"), DetailsXml(files))
        Dim icons = main.tbcMain.TabPages(0).Controls.OfType(Of PictureBox).ToArray()
        Dim labels = Harness.Labels(main.tbcMain.TabPages(0))
        Assert.Equal(12, labels.Length)
        ' A row holds what fits in the settings tab's width less 20; the next bookmark starts a row.
        Dim perRow = icons.TakeWhile(Function(i) i.Top = 10).Count()
        ' Icons in a row step 60 pixels from x = 10, so they sit at 10, 70, 130 and so on.
        Assert.Equal(Enumerable.Range(0, perRow).Select(Function(n) 10 + 60 * n), icons.Take(perRow).Select(Function(i) i.Left))
        ' One more 32-pixel icon would cross the limit, which shows the row did not break early.
        Assert.True(10 + 60 * perRow + 32 > main.tbpAdmin.Width - 20)
        Assert.Equal(New Point(10, labels(0).Bottom + 10), icons(perRow).Location)
        ' The label sits 32 pixels below its icon's top of 10, which puts it at y = 42.
        Assert.Equal(New Point(10, 42), labels(0).Location)
        Assert.Equal("a1.txt", labels(0).Text)
        ' A name that fits gets no tooltip, while a cut-off name ends in "..." and keeps its full
        ' text in the tooltip.
        Assert.Equal("", main.ToolTip1.GetToolTip(labels(0)))
        Assert.EndsWith("...", labels(11).Text)
        ' TrimEnd drops the dots so the shown part must be the start of the full name.
        Assert.StartsWith(labels(11).Text.TrimEnd("."c), "a much longer name.txt")
        Assert.Equal("a much longer name.txt", main.ToolTip1.GetToolTip(labels(11)))
        main.mnuFileExit.PerformClick()
    End Sub

    <Fact>
    Public Sub DroppedFilesAreBookmarkedAndShortcutsCopied()
        Dim files = NewFiles("notes.txt", "Editor.lnk")
        Dim main = StartMain(TabXml("Work", "Games"))
        ' The drop goes onto the second tab, not the selected first one.
        Drop(main.tbcMain.TabPages(1), New DataObject(DataFormats.FileDrop, files))
        Dim labels = Harness.Labels(main.tbcMain.TabPages(1))
        ' A shortcut is labelled without its .lnk extension.
        Assert.Equal({"notes.txt", "Editor"}, labels.Select(Function(l) l.Text))
        Assert.Equal(files(0), labels(0).Tag)
        Dim copy = Directory.GetFiles(Path.Combine(AppDir, "lnk")).Single()
        ' The copy's name is 18 digits followed by the original file name.
        Assert.Matches("^[0-9]{18}Editor\.lnk$", Path.GetFileName(copy))
        ' Backslashes become slashes so Path.GetFileName splits the tag on Mono whichever
        ' separator it uses.
        Assert.Equal(Path.GetFileName(copy), Path.GetFileName(labels(1).Tag.ToString.Replace("\", "/")))
        main.mnuFileExit.PerformClick()
    End Sub

    <Fact>
    Public Sub DoubleClickStartsTheBookmarkAndTheIconAlsoHides()
        Dim files = NewFiles("backup.sh", "mail.sh")
        Dim main = StartMain(TabXml("Work"), DetailsXml(files))
        ' The .sh files append their own path to the start log when run, so Started shows what was
        ' launched.
        Raise(Harness.Labels(main.tbcMain.TabPages(0))(0), "OnDoubleClick", EventArgs.Empty)
        Assert.Equal({files(0)}, Started())
        Assert.True(main.Visible)
        ' Double-clicking the second bookmark's icon starts it as well; Started(2) waits for both
        ' log lines.
        Raise(main.tbcMain.TabPages(0).Controls.OfType(Of PictureBox)()(1), "OnDoubleClick", EventArgs.Empty)
        Assert.Equal(files, Started(2))
        Assert.False(main.Visible)
        main.mnuFileExit.PerformClick()
    End Sub

    <Fact>
    Public Sub DeleteKeyRemovesTheBookmarkItsShortcutCopyAndTheGap()
        Dim files = NewFiles("notes.txt", "Editor.lnk", "plan.txt")
        Dim main = StartMain(TabXml("Work"))
        Drop(main.tbcMain.TabPages(0), New DataObject(DataFormats.FileDrop, files))
        Dim shortcut = Harness.Labels(main.tbcMain.TabPages(0))(1)
        ' Delete is pressed on the middle bookmark, the shortcut.
        Raise(shortcut, "OnKeyDown", New KeyEventArgs(Keys.Delete))
        Dim labels = Harness.Labels(main.tbcMain.TabPages(0))
        Assert.Equal({"notes.txt", "plan.txt"}, labels.Select(Function(l) l.Text))
        ' plan.txt moves left into the gap, so the two labels sit 60 apart at 10 and 70.
        Assert.Equal({10, 70}, labels.Select(Function(l) l.Left))
        Assert.Empty(Directory.GetFiles(Path.Combine(AppDir, "lnk")))
        Assert.DoesNotContain("Editor", File.ReadAllText(Path.Combine(AppDir, "ini", "details.xml")))
        main.mnuFileExit.PerformClick()
    End Sub

    <Fact>
    Public Sub ClosingSavesTabsAndBookmarksForTheNextStart()
        Dim files = NewFiles("notes.txt", "plan.txt")
        Dim main = StartMain(TabXml("Work", "Games"))
        Drop(main.tbcMain.TabPages(1), New DataObject(DataFormats.FileDrop, files))
        main.mnuFileExit.PerformClick()
        ' Restart builds a new form from the files Exit wrote, without cleaning them first.
        main = Restart()
        Assert.Equal({"Work", "Games", "Customise"}, TabNames(main))
        Assert.Equal(files, Harness.Labels(main.tbcMain.TabPages(1)).Select(Function(l) l.Tag.ToString))
        main.mnuFileExit.PerformClick()
    End Sub

    <Fact>
    Public Sub MissingFileOrDropWithoutFilesShowsAnErrorAndPlacesNothing()
        Dim files = NewFiles()
        Dim missing = Path.Combine(Folder, "gone.txt")
        ' The handler is set before StartMain because the error box appears during start-up.
        Dim boxes = OnModal(Sub(box) box.Close())
        Dim main = StartMain(TabXml("Work"), DetailsXml(missing))
        Assert.Equal({"Error in placing bookmark <" & missing & ">. Possibly item deleted."}, boxes)
        boxes = OnModal(Sub(box) box.Close())
        ' Plain text carries no FileDrop list.
        Drop(main.tbcMain.TabPages(0), New DataObject(DataFormats.Text, "not a file"))
        Assert.Equal({"Error in performing drag drop"}, boxes)
        ' Neither an icon nor a label is placed.
        Assert.Empty(main.tbcMain.TabPages(0).Controls)
        main.mnuFileExit.PerformClick()
    End Sub

    Private Sub Drop(page As TabPage, data As DataObject)
        Raise(page, "OnDragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CleanUp()
    End Sub
End Class
