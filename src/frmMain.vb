' Runs a tray-resident bookmark window in which each user tab page holds file and shortcut icons
' dropped onto it. A settings page, always kept last, lets the user add, rename, reorder and
' remove tabs and turn start-up launching on or off. At load the tabs and icons are rebuilt from
' storage through XmlReadWrite and laid out by PlaceIcon, which keeps a layout cursor for each
' page in that page's TabTagContents tag. Each icon is a PictureBox paired with a read-only
' TextBox: the picture's Tag holds the text box's Name and the text box's Tag holds the target
' path, and the click, launch and delete handlers find one from the other through this link.
' Settings edits stay in the list view until ApplyChanges, which matches pages to list items by a
' name-plus-position key; a close from the window's close button only hides the form.
Option Explicit On 

Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports Microsoft.Win32
Imports system.IO
Imports Microsoft.VisualBasic.FileIO

Public Class frmMain
    ''' <summary>
    ''' Tray icon image, read from a resource embedded in this assembly; Initializenotifyicon
    ''' assigns it to NotifyIcon1.
    ''' </summary>
    Private mIcon As New System.Drawing.Icon(GetType(frmMain).Assembly.GetManifestResourceStream("ki_bookmark.ki-bookmark.ico"))
    Private mLeftMargin As Integer = SEPARATOR
    Private mTopMargin As Integer = SEPARATOR
    ''' <summary>
    ''' Right-hand limit for icon placement, set in InitMain to the settings page's width less 20;
    ''' PlaceIcon wraps to a new row when an icon would pass it.
    ''' </summary>
    Private mAvailableWidth As Integer
    'Variables to store the last top and left for the tab plus height
    Private mCurrentLeft As Integer
    Private mCurrentTop As Integer
    ''' <summary>
    ''' Height here is not a row height but the y coordinate where the next row starts: the bottom
    ''' of the lowest caption placed so far plus SEPARATOR. These three are scratch copies; the
    ''' lasting values live in each page's TabTagContents.
    ''' </summary>
    Private mCurrentHeight As Integer
    ''' <summary>
    ''' Gap in pixels, used as the page margin, as the space below each caption and as the starting
    ''' layout cursor for new and re-laid pages.
    ''' </summary>
    Private Const SEPARATOR As Integer = 10
    ''' <summary>
    ''' Caption box width and height under each icon; the horizontal step between icons is a fixed
    ''' 60 in PlaceIcon, so neighbouring captions have 10 pixels between them.
    ''' </summary>
    Private Const ICONWIDTH As Integer = 50
    Private Const LABELHEIGHT As Integer = 28
    ''' <summary>
    ''' Counter that makes each icon's pairing name unique ("txtFile1", "txtFile2", ...); it grows
    ''' across all pages and is never reset, so names stay distinct after re-layouts.
    ''' </summary>
    Private mIconCount As Integer = 1
    ''' <summary>
    ''' Filled by ChangedName when the add/edit dialog raises NewName; the callers read it after the
    ''' dialog closes and reset it to an empty string.
    ''' </summary>
    Private mstrNewTabName As String
    ''' <summary>
    ''' The start-up setting currently in effect: InitMain sets chkStartup from it, ToggleApplyBtn
    ''' compares against it, UndoChanges restores from it and ApplyChanges updates it.
    ''' </summary>
    Private blnStartup As Boolean = False
    ''' <summary>
    ''' Set by WndProc when a system close command arrives, so the Closing handler hides the form
    ''' instead of ending; the Exit menu path leaves it False.
    ''' </summary>
    Private _closeClick As Boolean
    ''' <summary>
    ''' Standard Windows message values: WM_SYSCOMMAND carries system-menu and title-bar commands,
    ''' and SC_CLOSE in its WParam is the close command.
    ''' </summary>
    Public Const SC_CLOSE As Integer = &HF060
    Public Const WM_SYSCOMMAND As Integer = &H112
    ''' <summary>
    ''' The add/edit name dialog; btnAdd and btnEdit each create a fresh instance before showing it.
    ''' </summary>
    Private WithEvents frmAdd As frmAddEdit

    ''' <summary>
    ''' Builds the designer controls, then shows the tray icon with its menu, so the tray is up
    ''' before the Load handler runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        _closeClick = False

        'Add any initialization after the InitializeComponent() call

        Initializenotifyicon()

    End Sub

    ''' <summary>
    ''' Rebuilds the tab pages and icons from storage. The settings page is taken out first and
    ''' re-added after the stored tabs, which keeps it last; much of the form counts on that and
    ''' uses TabCount - 2 as the last user tab. Each page gets the key name plus position, e.g.
    ''' "Work" at index 2 gives "Work2", which ApplyChanges and CheckForItems use to recognise a
    ''' page after reordering. Icons are placed by their stored page index, so stored indexes must
    ''' match page positions.
    ''' </summary>
    Public Sub InitMain()
        Dim tmpIconDetails() As Common.IconDetails
        Dim intCtr As Integer
        Dim objRW As New XmlReadWrite
        Dim arrTabs() As String
        'Remove previously added admin tab
        tbcMain.TabPages.RemoveAt(0)
        objRW.ReadTabs(arrTabs, blnStartup)
        For intCtr = 0 To UBound(arrTabs)
            tbcMain.TabPages.Add(CreateTab(arrTabs(intCtr)))
            CType(tbcMain.TabPages(intCtr).Tag, TabTagContents).TIndex = arrTabs(intCtr).Trim & intCtr
        Next
        'Add Admin tab to the collection
        tbcMain.TabPages.Add(tbpAdmin)

        chkStartup.Checked = blnStartup
        ' Taken after the settings page is back in the control and used as the wrapping limit for
        ' every page.
        mAvailableWidth = tbpAdmin.Width - 20

        objRW.ReadIconDetails(tmpIconDetails)
        If Not tmpIconDetails Is Nothing Then
            For intCtr = 0 To UBound(tmpIconDetails)
                PlaceIcon(tmpIconDetails(intCtr).Path.Trim, tmpIconDetails(intCtr).TabIndex)
            Next
        End If
        objRW = Nothing
    End Sub

    ''' <summary>
    ''' Accepts every drag as a copy; tbpDragDrop then reads only the file-drop format.
    ''' </summary>
    Private Sub tbpDragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        e.Effect = DragDropEffects.Copy
    End Sub

    ''' <summary>
    ''' Adds one icon per dropped file on the page that received the drop. A shortcut (.lnk) is
    ''' first copied into Common.lnkPath under a new name with an 18-character timestamp prefix, and
    ''' the icon points at the copy; any other file is bookmarked at its own path. An error ends the
    ''' loop, so files after the failing one are not added, while those already placed stay. Nothing
    ''' is saved here; the Closing handler writes the new icons.
    ''' </summary>
    Private Sub tbpDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim filearray() As String
        Dim strSingleFilePath As String
        Dim strExtension As String
        Dim blnIsLink As Boolean
        Dim strNewFilePath As String
        Dim strLinkFileName As String

        Try
            Me.Cursor = Cursors.WaitCursor
            filearray = e.Data.GetData("FileDrop", False)
            For Each strSingleFilePath In filearray
                blnIsLink = True

                ' Paths of three characters or fewer have no room for a four-character extension
                ' and skip the shortcut check.
                If strSingleFilePath.Trim.Length > 3 Then
                    strExtension = strSingleFilePath.Trim.Substring(strSingleFilePath.Trim.Length - 4)
                    'Copy the LINK to SPECIAL folder
                    If strExtension.ToLower = ".lnk" Then
                        ' InStrRev is 1-based and Substring is 0-based, so this keeps the part
                        ' after the last backslash. For "C:\a\b.lnk", InStrRev gives 5 and
                        ' Substring(5) gives "b.lnk". Mono hands dropped paths over with slashes,
                        ' which count as backslashes here.
                        strLinkFileName = strSingleFilePath.Trim.Substring(InStrRev(strSingleFilePath.Trim.Replace("/", "\"), BACKSLASH))
                        ' The prefix "ddMMyyyyhhmmssffff" is 18 characters (2+2+4+2+2+2+4), which
                        ' PlaceIcon strips again from a shortcut's display name; it gives each
                        ' copy a time-based name in the shortcut folder.
                        strNewFilePath = Common.lnkPath & BACKSLASH & Format(Now, "ddMMyyyyhhmmssffff") & strLinkFileName
                        FileCopy(strSingleFilePath, strNewFilePath)
                        strSingleFilePath = strNewFilePath
                    End If
                End If
                ' The page is found by its TabIndex, which ApplyChanges keeps equal to its
                ' position.
                PlaceIcon(strSingleFilePath, CType(sender, Windows.Forms.TabPage).TabIndex)

            Next
        Catch ex As Exception
            MessageBox.Show("Error in performing drag drop", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Adds one bookmark to a page: a PictureBox with the file's icon and, below it, a read-only
    ''' caption TextBox. Position comes from the page's TabTagContents cursor; after placing, the
    ''' cursor moves right by 60 and is stored back so the next call continues from it. Called from
    ''' InitMain, tbpDragDrop and RepopulateIcons. On any failure a message names the path.
    ''' </summary>
    Public Sub PlaceIcon(ByVal strFilePath As String, ByVal intTabIndex As Integer)
        Dim bmpAppIcon As Bitmap
        Dim gfxGraphics As Graphics
        Dim strCtrlName As String
        Dim objIcon As ExtractIcon
        Dim ctrlIcon As New PictureBox
        Dim ctrlText As New TextBox

        Dim sbTextBuilder As New System.Text.StringBuilder
        Dim sngCumulative As Single = 0
        Dim sngCharWidth As Single = 0
        Dim strExtension As String
        'Get the current left and top
        Dim objTagContents As TabTagContents

        Try
            objTagContents = CType(tbcMain.TabPages(intTabIndex).Tag, TabTagContents)
            mCurrentLeft = objTagContents.Left
            mCurrentTop = objTagContents.Top
            mCurrentHeight = objTagContents.Height

            objIcon = New ExtractIcon
            bmpAppIcon = Bitmap.FromHicon(objIcon.GetIcon(strFilePath, False))


            ctrlIcon.Image = bmpAppIcon
            ctrlIcon.Width = bmpAppIcon.Width
            ctrlIcon.Height = bmpAppIcon.Height
            'Check for Available width
            If mCurrentLeft + bmpAppIcon.Width > mAvailableWidth Then
                mCurrentLeft = mLeftMargin
                mCurrentTop = mCurrentHeight
            End If

            'Add PictureBox first
            tbcMain.TabPages(intTabIndex).AutoScroll = False
            ctrlIcon.Location = New Point(mCurrentLeft, mCurrentTop)
            tbcMain.TabPages(intTabIndex).AutoScroll = True

            ' The pairing link: the picture's Tag and the caption's Name both get this name, and
            ' the caption's Tag gets the path. IconClick, IconDoubleClick and lblKeyDown find the
            ' partner control through it.
            strCtrlName = "txtFile" & mIconCount
            ctrlIcon.Tag = strCtrlName
            tbcMain.TabPages(intTabIndex).Controls.Add(ctrlIcon)

            'Add the TextBox next
            ctrlText.Name = strCtrlName
            ctrlText.Tag = strFilePath
            ctrlText.Cursor = Cursors.Arrow

            Dim strDisplayName As String = objIcon.displayname(strFilePath)
            If strFilePath.Trim.Length > 3 Then
                strExtension = strFilePath.Trim.Substring(strFilePath.Trim.Length - 4)
                If strExtension.ToLower = ".lnk" Then
                    ' Drops the 18-character timestamp prefix that tbpDragDrop puts on copied
                    ' shortcuts, so the caption shows the shortcut's own name; a display name
                    ' shorter than 18 characters throws here and ends in the error message.
                    strDisplayName = strDisplayName.Trim.Substring(18)
                End If
            End If

            Dim sizChar As SizeF

            gfxGraphics = ctrlText.CreateGraphics()
            ' Builds the caption one character at a time, summing measured widths; once the next
            ' character would pass 60 pixels it adds "..." and gives both controls a tooltip with
            ' the full name. Example: at 7 pixels a character, eight characters make 56 and a
            ' ninth would make 63, so the caption is eight characters plus "..."; names that fit
            ' get no tooltip.
            For intCtr As Integer = 0 To strDisplayName.Length - 1
                'Calculate width of each character in the current font
                sizChar = gfxGraphics.MeasureString(strDisplayName.Substring(intCtr, 1), ctrlText.Font)
                sngCharWidth = sizChar.Width
                If sngCumulative + sngCharWidth > 60 Then
                    sbTextBuilder.Append("...")
                    ToolTip1.SetToolTip(ctrlText, strDisplayName)
                    ToolTip1.SetToolTip(ctrlIcon, strDisplayName)
                    Exit For
                Else
                    sbTextBuilder.Append(strDisplayName.Substring(intCtr, 1))
                    sngCumulative = sngCumulative + sngCharWidth
                End If
            Next
            gfxGraphics.Dispose()
            ctrlText.Text = sbTextBuilder.ToString

            ctrlText.Location = New Point(mCurrentLeft, ctrlIcon.Top + ctrlIcon.Height)
            ctrlText.Width = ICONWIDTH
            ctrlText.Height = LABELHEIGHT
            ctrlText.BorderStyle = BorderStyle.None
            ctrlText.ReadOnly = True
            ctrlText.BackColor = System.Drawing.SystemColors.Control
            tbcMain.TabPages(intTabIndex).Controls.Add(ctrlText)
            ' Fixed horizontal step: the 50-pixel caption plus 10 pixels of space, whatever the
            ' icon's width.
            mCurrentLeft = mCurrentLeft + 60
            ' Keeps Height at the lowest caption bottom plus SEPARATOR. Example: an icon at top 10
            ' and 32 high puts the caption at 42; 42 + 28 + 10 = 80, so the next row starts at 80.
            If mCurrentHeight < ctrlText.Top + ctrlText.Height + SEPARATOR Then
                mCurrentHeight = ctrlText.Top + ctrlText.Height + SEPARATOR
            End If
            mIconCount += 1

            ' Enter uses the same highlight as Click, so focus by keyboard or by IconClick
            ' highlights the caption; Delete on a focused caption removes the bookmark.
            AddHandler ctrlText.Click, AddressOf LabelClick
            AddHandler ctrlText.Leave, AddressOf LabelLeave
            AddHandler ctrlText.Enter, AddressOf LabelClick
            AddHandler ctrlIcon.Click, AddressOf IconClick
            AddHandler ctrlText.DoubleClick, AddressOf lblDoubleClick
            AddHandler ctrlIcon.DoubleClick, AddressOf IconDoubleClick
            AddHandler ctrlText.KeyDown, AddressOf lblKeyDown

            ' Stores the advanced cursor on the page for the next PlaceIcon on it.
            objTagContents.Left = mCurrentLeft
            objTagContents.Top = mCurrentTop
            objTagContents.Height = mCurrentHeight
            tbcMain.TabPages(intTabIndex).Tag = objTagContents

        Catch ex As Exception
            MessageBox.Show("Error in placing bookmark <" & strFilePath & ">. Possibly item deleted.", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Finally
            objIcon = Nothing
            ctrlIcon = Nothing
            ctrlText = Nothing
            objTagContents = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Shows the caption as selected; LabelLeave undoes it.
    ''' </summary>
    Private Sub LabelClick(ByVal sender As Object, ByVal e As System.EventArgs)
        CType(sender, System.Windows.Forms.TextBox).BackColor = System.Drawing.SystemColors.Highlight
        CType(sender, System.Windows.Forms.TextBox).ForeColor = System.Drawing.SystemColors.HighlightText
    End Sub

    'Change due to focus loss
    Private Sub LabelLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        CType(sender, System.Windows.Forms.TextBox).BackColor = System.Drawing.SystemColors.Control
        CType(sender, System.Windows.Forms.TextBox).ForeColor = System.Drawing.SystemColors.ControlText
    End Sub

    ''' <summary>
    ''' Moves focus to the caption paired with the clicked picture, searching only the visible page;
    ''' the Enter handler then highlights it and the Delete key can act on it. Errors are ignored.
    ''' </summary>
    Private Sub IconClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objtab As TabPage
        Dim objControl As Windows.Forms.Control
        'set focus to corresponding textbox
        Dim strCtrlName As String

        Try
            For Each objtab In tbcMain.TabPages
                If objtab.Visible Then
                    strCtrlName = CType(sender, System.Windows.Forms.PictureBox).Tag.ToString
                    For Each objControl In objtab.Controls
                        If TypeOf objControl Is TextBox Then
                            If objControl.Name = strCtrlName Then
                                objControl.Focus()
                                Exit Sub
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Launches the path stored in the caption's Tag; unlike IconDoubleClick, the form stays shown.
    ''' </summary>
    Private Sub lblDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strName As String
        strName = CType(sender, System.Windows.Forms.TextBox).Tag.ToString
        Try
            Me.Cursor = Cursors.AppStarting
            Process.Start(strName)
        Catch ex As Exception
            MessageBox.Show("Error in starting the process", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Finds the caption paired with the double-clicked picture on the visible page, launches the
    ''' path in its Tag and hides the form back to the tray.
    ''' </summary>
    Private Sub IconDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objtab As TabPage
        Dim objControl As Windows.Forms.Control
        Dim strCtrlName As String

        Try
            Me.Cursor = Cursors.AppStarting
            For Each objtab In tbcMain.TabPages
                If objtab.Visible Then
                    strCtrlName = CType(sender, System.Windows.Forms.PictureBox).Tag.ToString
                    For Each objControl In objtab.Controls
                        If TypeOf objControl Is TextBox Then
                            If objControl.Name = strCtrlName Then
                                Process.Start(objControl.Tag.ToString)
                                Me.Cursor = Cursors.Default
                                Me.Hide()
                                Exit Sub
                            End If
                        End If
                    Next
                End If
            Next
        Catch
            MessageBox.Show("Error in launching the selected bookmark <" & objControl.Tag.ToString & ">", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' On Delete, removes the focused caption and its paired picture, deletes the shortcut file if
    ''' it lies in the shortcut folder, then saves and re-lays the page. SaveDetails must come
    ''' before RepopulateIcons, which rebuilds the page from the stored list and would otherwise
    ''' bring the deleted item back. The method leaves right after, because the control collection
    ''' being walked has just changed.
    ''' </summary>
    Private Sub lblKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim objtab As TabPage
        Dim objControl As Windows.Forms.Control
        Dim strCtrlName As String

        If e.KeyValue = Windows.Forms.Keys.Delete Then
            Try
                Me.Cursor = Cursors.WaitCursor
                strCtrlName = CType(sender, System.Windows.Forms.TextBox).Name
                For Each objtab In tbcMain.TabPages
                    If objtab.Visible Then
                        For Each objControl In objtab.Controls
                            If TypeOf objControl Is PictureBox Then
                                If objControl.Tag.ToString = strCtrlName Then
                                    objtab.Controls.Remove(objControl)
                                    objtab.Controls.Remove(CType(sender, System.Windows.Forms.TextBox))
                                    ' The shortcut will get removed from the special folder only if it is in the special folder
                                    DeleteLink(CType(sender, System.Windows.Forms.TextBox).Tag.ToString.Trim)
                                    objControl.Dispose()
                                    CType(sender, System.Windows.Forms.TextBox).Dispose()
                                    SaveDetails()
                                    RepopulateIcons(objtab.TabIndex)
                                    Exit Sub
                                End If
                            End If
                        Next
                    End If
                Next
            Catch
                MessageBox.Show("Error in deleting selected item", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs for every close. Pending settings edits (Apply enabled) are applied or undone on the
    ''' user's answer, and tabs and icons are saved either way. A close from the title bar or system
    ''' menu is cancelled and the form only hides, keeping the program in the tray; the flag is
    ''' cleared so a later Exit really closes.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim dlgResult As DialogResult
        Try
            Me.Cursor = Cursors.WaitCursor

            If btnApply.Enabled Then
                dlgResult = MessageBox.Show("Do you want to apply the changes you have made?", "Melberen-BookMark", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If dlgResult = Windows.Forms.DialogResult.Yes Then
                    ApplyChanges()
                Else
                    UndoChanges()
                End If
            End If

            SaveDetails()
            If _closeClick Then
                Me.Hide()
                e.Cancel = True
                _closeClick = False
            Else
                ' The tray icon goes with the program; left to its finalizer, it keeps Mono from ending.
                NotifyIcon1.Dispose()
            End If

        Catch ex As Exception
            MessageBox.Show("Error in applying changes", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    'When a link is deleted
    Private Sub SaveDetails()
        ' Writes tabs and then icon details, both taken from the form as it is now; used on close
        ' and after each deletion.
        Dim objRW As New XmlReadWrite
        objRW.WriteTabs(Me)
        objRW.WriteIconDetails(Me)
        objRW = Nothing
    End Sub

    ''' <summary>
    ''' Clears one page and places again, from the stored list, only the icons whose stored page
    ''' index is this page, starting from a fresh cursor at the margins; this closes the gap a
    ''' deleted icon leaves. The key is rebuilt from the page's current name and position. When
    ''' nothing is stored, only the cursor is reset and the page's controls stay.
    ''' </summary>
    Public Sub RepopulateIcons(ByVal intTabIndex As Integer)
        Dim tmpIconDetails() As Common.IconDetails
        Dim intCtr As Integer
        Dim objRW As New XmlReadWrite
        Dim objTagContents As New TabTagContents

        Try
            objRW.ReadIconDetails(tmpIconDetails)
            'New tag
            objTagContents.Left = SEPARATOR
            objTagContents.Top = SEPARATOR
            objTagContents.Height = 0
            'Because textbox does not accept - character
            objTagContents.TIndex = tbcMain.TabPages(intTabIndex).Text.Trim & intTabIndex

            If Not tmpIconDetails Is Nothing Then
                ' Disposing each control also takes it off the page.
                Do While tbcMain.TabPages(intTabIndex).Controls.Count > 0
                    tbcMain.TabPages(intTabIndex).Controls(0).Dispose()
                Loop
                ' The fresh cursor goes on before placing, since PlaceIcon starts from the page's
                ' stored cursor.
                tbcMain.TabPages(intTabIndex).Tag = objTagContents
                For intCtr = 0 To UBound(tmpIconDetails)
                    If tmpIconDetails(intCtr).TabIndex = intTabIndex Then
                        PlaceIcon(tmpIconDetails(intCtr).Path.Trim, tmpIconDetails(intCtr).TabIndex)
                    End If
                Next
            Else
                tbcMain.TabPages(intTabIndex).Tag = objTagContents
            End If
        Catch ex As Exception
            MessageBox.Show("Error in populating the icons after deletion. Please restart the application", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Finally
            objRW = Nothing
            objTagContents = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs once at start; a second running copy ends at once. InitMain must come before
    ''' PopulateAdminSettings, which lists the pages InitMain creates. The form then hides, so the
    ''' program starts in the tray, and if setup fails the program exits.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If PrevInstance() Then
                ' The running copy keeps the tray; this one ends at once, before anything is loaded.
                NotifyIcon1.Dispose()
                End
            End If
            Common.InitApp()
            InitMain()
            PopulateAdminSettings()
            Me.Hide()
        Catch ex As Exception
            MessageBox.Show("Error in initializing application. Quitting", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Application.Exit()
        Finally
        End Try
    End Sub

#Region "Admin"
    ''' <summary>
    ''' Swaps the selected list item's text and key with the one above it and selects the moved
    ''' item; pages change only on Apply. Example: items Home ("Home0") and Work ("Work1"); moving
    ''' Work up gives Work ("Work1") then Home ("Home0"), so each key still names its original page.
    ''' The top item does not move.
    ''' </summary>
    Private Sub btnUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUp.Click
        If lvwTabs.SelectedItems.Count > 0 Then
            Dim intIndex As Integer = lvwTabs.SelectedItems(0).Index
            If intIndex <> 0 Then
                Dim strText As String = lvwTabs.Items(intIndex - 1).Text
                Dim strTag As String = lvwTabs.Items(intIndex - 1).Tag.ToString
                lvwTabs.Items(intIndex - 1).Text = lvwTabs.SelectedItems(0).Text
                lvwTabs.Items(intIndex - 1).Tag = lvwTabs.SelectedItems(0).Tag
                lvwTabs.Items(intIndex).Tag = strTag
                lvwTabs.Items(intIndex).Text = strText
                lvwTabs.Items(intIndex - 1).Selected = True
                ToggleApplyBtn()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same swap as btnUp_Click but with the item below; the last item does not move.
    ''' </summary>
    Private Sub btnDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDown.Click
        If lvwTabs.SelectedItems.Count > 0 Then
            Dim intIndex As Integer = lvwTabs.SelectedItems(0).Index
            If intIndex <> lvwTabs.Items.Count - 1 Then
                Dim strText As String = lvwTabs.Items(intIndex + 1).Text
                Dim strTag As String = lvwTabs.Items(intIndex + 1).Tag.ToString
                lvwTabs.Items(intIndex + 1).Text = lvwTabs.SelectedItems(0).Text
                lvwTabs.Items(intIndex + 1).Tag = lvwTabs.SelectedItems(0).Tag
                lvwTabs.Items(intIndex).Tag = strTag
                lvwTabs.Items(intIndex).Text = strText
                lvwTabs.Items(intIndex + 1).Selected = True
                ToggleApplyBtn()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the name dialog with the main form no longer topmost and restores that afterwards. A
    ''' returned name becomes a new list item tagged -1, the mark ApplyChanges reads as a tab to
    ''' create; an empty name adds nothing.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Try
            Me.TopMost = False
            frmAdd = New frmAddEdit
            AddHandler frmAdd.NewName, AddressOf ChangedName
            frmAdd.ShowDialog()
            Me.TopMost = True
            'Case empty stirng
            If mstrNewTabName <> "" Then
                lvwTabs.Items.Add(mstrNewTabName)
                lvwTabs.Items(lvwTabs.Items.Count - 1).Tag = -1
                mstrNewTabName = ""
            End If
            ToggleApplyBtn()
        Catch ex As Exception
            MessageBox.Show("Unable call add record", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Re-checks Apply only while the settings page is selected, so changes to chkStartup made
    ''' while another page is showing leave the button alone.
    ''' </summary>
    Private Sub chkStartup_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkStartup.CheckedChanged
        If tbcMain.SelectedTab Is tbpAdmin Then
            ToggleApplyBtn()
        End If
    End Sub


    ''' <summary>
    ''' Drops the selected tab from the list only; the page itself goes on Apply. A tab that still
    ''' holds icons is refused, found through its key by CheckForItems; new items tagged -1 match no
    ''' page and can always be removed. Afterwards the item above is selected, or the new first item
    ''' when the first was removed.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Try
            If lvwTabs.SelectedItems.Count > 0 Then
                Dim tmpTabIndex As Integer = lvwTabs.SelectedItems(0).Index
                If CheckForItems(lvwTabs.SelectedItems(0).Tag.ToString) Then
                    MessageBox.Show("The selected tab contains bookmarks. Please delete them before removing the tab", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub
                End If
                lvwTabs.Items.RemoveAt(lvwTabs.SelectedItems(0).Index)
                If tmpTabIndex = 0 Then
                    If lvwTabs.Items.Count > 0 Then
                        lvwTabs.Items(tmpTabIndex).Selected = True
                    End If
                Else
                    lvwTabs.Items(tmpTabIndex - 1).Selected = True
                End If
            End If
            ToggleApplyBtn()
        Catch ex As Exception
            MessageBox.Show("Error in deleting selected item", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Enables Apply when the list differs from the pages: in the start-up setting, the tab count
    ''' (TabCount - 1 leaves out the settings page), a name at a position, or the order. Order is
    ''' checked by comparing each item's key with the current page name plus position. Example:
    ''' pages Home, Work; after moving Work up, item 0 has key "Work1" but page 0 gives "Home0", so
    ''' Apply turns on; moving it back turns it off again.
    ''' </summary>
    Private Sub ToggleApplyBtn()
        Dim blnActivate As Boolean = False
        Dim intCtr As Integer

        If blnStartup <> chkStartup.Checked Then
            blnActivate = True
        Else
            If tbcMain.TabCount - 1 <> lvwTabs.Items.Count Then
                blnActivate = True
            Else
                'Check for change in Name; tbcMain contains extra Admin tab in the end
                For intCtr = 0 To tbcMain.TabCount - 2
                    If tbcMain.TabPages(intCtr).Text <> lvwTabs.Items(intCtr).Text Then 'If the name has changed
                        blnActivate = True
                        Exit For
                    End If
                Next
                If blnActivate = False Then
                    'Check for the change in order; tbcMain contains extra Admin tab in the end
                    For intCtr = 0 To tbcMain.TabCount - 2
                        If tbcMain.TabPages(intCtr).Text & intCtr <> lvwTabs.Items(intCtr).Tag.ToString Then
                            blnActivate = True
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
        btnApply.Enabled = blnActivate
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the user pages and gives each item and its page the same fresh key,
    ''' name plus current position, so keys are back in step after every Apply or Undo. The first
    ''' item is selected.
    ''' </summary>
    Private Sub PopulateAdminSettings()
        Dim intCount As Integer
        Try
            'Restricting the width in case the number of columns exeed current limit

            If tbcMain.TabCount - 2 > 14 Then
                lvwTabs.Columns(0).Width = lvwTabs.Width - 22
            Else
                lvwTabs.Columns(0).Width = lvwTabs.Width - 5
            End If


            'tbcMain contains extra Admin tab
            lvwTabs.Items.Clear()
            For intCount = 0 To tbcMain.TabCount - 2
                lvwTabs.Items.Add(tbcMain.TabPages(intCount).Text)
                lvwTabs.Items(intCount).Tag = tbcMain.TabPages(intCount).Text.Trim & intCount
                CType(tbcMain.TabPages(intCount).Tag, TabTagContents).TIndex = tbcMain.TabPages(intCount).Text.Trim & intCount
            Next
            If lvwTabs.Items.Count > 0 Then
                lvwTabs.Items(0).Selected = True
            End If
        Catch ex As Exception
            MessageBox.Show("Error in populating Admin tag", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Handler for the dialog's NewName event; its value is read after ShowDialog returns.
    ''' </summary>
    Private Sub ChangedName(ByVal strName As String)
        mstrNewTabName = strName
    End Sub

    ''' <summary>
    ''' Opens the dialog pre-filled with the selected name. A returned name replaces only the item's
    ''' text and its key stays, so Apply renames the matching page instead of making a new one.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        Try
            If lvwTabs.SelectedItems.Count > 0 Then
                Me.TopMost = False
                frmAdd = New frmAddEdit
                AddHandler frmAdd.NewName, AddressOf ChangedName
                frmAdd.txtName.Text = lvwTabs.SelectedItems(0).Text
                frmAdd.ShowDialog()
                Me.TopMost = True
                If mstrNewTabName <> "" Then
                    lvwTabs.SelectedItems(0).Text = mstrNewTabName
                    mstrNewTabName = ""
                End If
            End If
            ToggleApplyBtn()
        Catch ex As Exception
            MessageBox.Show("Error in calling edit record", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        UndoChanges()
    End Sub

    ''' <summary>
    ''' Restores the list and check box from the pages and the saved setting. Apply is disabled
    ''' last, because setting chkStartup may have re-evaluated it through its change handler.
    ''' </summary>
    Private Sub UndoChanges()
        Me.Cursor = Cursors.WaitCursor
        PopulateAdminSettings()
        chkStartup.Checked = blnStartup
        btnApply.Enabled = False
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Me.Cursor = Cursors.WaitCursor
        ApplyChanges()
        Me.Cursor = Cursors.Default
    End Sub


    ''' <summary>
    ''' Turns the list into the page set in stages: start-up setting, then renames and removals,
    ''' then a rebuild of page order when any item is new or out of place, then renumbering and
    ''' fresh keys. Pages are matched to list items by key and never by position alone, since
    ''' positions change during editing.
    ''' </summary>
    Private Sub ApplyChanges()
        Try
            'Step 1: Write the startup entries
            If blnStartup <> chkStartup.Checked Then
                Common.RunOnStartup(chkStartup.Checked)
                blnStartup = chkStartup.Checked
            End If

            'Step 2: Rename tabs based on listview
            'rearrange and/or delete tabs
            'Delete scan
            Dim blnDeleted As Boolean
            Dim intIcount As Integer 'iterate through list view
            Dim intCtr As Integer  'iterate through tab control

            'tbcMain contains extra Admin tab 
            For intCtr = tbcMain.TabCount - 2 To 0 Step -1
                blnDeleted = False
                For intIcount = 0 To lvwTabs.Items.Count - 1
                    'The original tab name and index should match with the item in the listview
                    If tbcMain.TabPages(intCtr).Text & intCtr = lvwTabs.Items(intIcount).Tag.ToString Then
                        'Check for the THREE cases
                        If tbcMain.TabPages(intCtr).Text <> lvwTabs.Items(intIcount).Text Then 'case 1: The name has been changed
                            tbcMain.TabPages(intCtr).Text = lvwTabs.Items(intIcount).Text
                            tbcMain.TabPages(intCtr).Name = lvwTabs.Items(intIcount).Text
                        End If
                        blnDeleted = True
                        Exit For
                    End If
                Next
                If Not blnDeleted Then

                    RemoveAllLinks(intCtr) 'For each tab - remove all links for deleted tabs
                    tbcMain.TabPages.RemoveAt(intCtr)
                End If
            Next

            'Step 2A; Different amount of tabs now
            Dim blnChange As Boolean = False
            Dim intCtr1 As Integer
            Dim intCtr2 As Integer
            ' A rebuild is needed when any item is new (-1) or its key differs from the key of the
            ' page now at its position. Example: pages Home0, Work1, Play2 with Work removed leave
            ' Home and Play, whose keys match the list Home0, Play2, so no rebuild happens.
            For intCtr1 = 0 To lvwTabs.Items.Count - 1
                If lvwTabs.Items(intCtr1).Tag.ToString = "-1" Then
                    blnChange = True
                    Exit For
                ElseIf lvwTabs.Items(intCtr1).Tag.ToString.Trim <> CType(tbcMain.TabPages(intCtr1).Tag, TabTagContents).TIndex.Trim Then
                    blnChange = True
                    Exit For
                End If
            Next

            'Rearrange - If there is a change or addition
            If blnChange Then
                ' The upper bound equals the item count, which gives one slot more than the list
                ' for the settings page at the end.
                Dim objTmpTab(lvwTabs.Items.Count) As TabPage
                'Step 3: Add tabs based on listview
                'Rearrange; if necessary
                For intCtr1 = 0 To lvwTabs.Items.Count - 1
                    If lvwTabs.Items(intCtr1).Tag.ToString = "-1" Then 'case 3: It is a new tab
                        objTmpTab(intCtr1) = CreateTab(lvwTabs.Items(intCtr1).Text)
                    Else
                        ' Existing items find their page by the stored key, which the renaming in
                        ' step 2 does not change.
                        For intCtr2 = 0 To tbcMain.TabCount - 2
                            If lvwTabs.Items(intCtr1).Tag.ToString.Trim = CType(tbcMain.TabPages(intCtr2).Tag, TabTagContents).TIndex.Trim Then
                                objTmpTab(intCtr1) = tbcMain.TabPages(intCtr2)
                                Exit For
                            End If
                        Next
                    End If
                Next
                objTmpTab(lvwTabs.Items.Count) = tbpAdmin
                ' Every page is removed, the settings tab included, before the new order is added
                ' back in one AddRange. Focus leaves the pages first: Mono fails to move it away
                ' from a page while the page is being removed.
                tbcMain.Focus()
                For intCtr1 = tbcMain.TabCount - 1 To 0 Step -1
                    tbcMain.TabPages.RemoveAt(intCtr1)
                Next
                tbcMain.TabPages.AddRange(objTmpTab)
            End If

            ' Keeps each page's TabIndex equal to its position; the drop and delete handlers pass
            ' TabIndex as the page index for PlaceIcon and RepopulateIcons.
            For intCtr1 = 0 To tbcMain.TabCount - 1
                tbcMain.TabPages(intCtr1).TabIndex = intCtr1
            Next

            btnApply.Enabled = False

            ' Refreshes the keys to the new positions so the next edit starts in step.
            PopulateAdminSettings()
            tbcMain.SelectedTab = tbpAdmin
        Catch ex As Exception
            MessageBox.Show("Error in applying changes", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Makes an empty, drop-enabled, scrolling page with its layout cursor at the margins and zero
    ''' height; the caller sets the key. The Name keeps the given text while the visible Text is
    ''' trimmed. On failure a message shows and Nothing is returned.
    ''' </summary>
    Private Function CreateTab(ByVal strTabName As String) As TabPage
        Dim tmpTab As New TabPage
        Dim objTagContents As New TabTagContents


        Try
            tmpTab.Name = strTabName
            tmpTab.Text = strTabName.Trim
            tmpTab.AutoScroll = True
            tmpTab.AllowDrop = True
            objTagContents.Left = mLeftMargin
            objTagContents.Top = mTopMargin
            objTagContents.Height = 0
            tmpTab.Tag = objTagContents


            'Add Event Handler for drag&drop
            AddHandler tmpTab.DragEnter, AddressOf tbpDragEnter
            AddHandler tmpTab.DragDrop, AddressOf tbpDragDrop
            Return tmpTab
        Catch ex As Exception
            MessageBox.Show("Error in creating new tab", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Finally
            ' Return has already taken the page, so clearing the local here does not change what
            ' the caller gets.
            tmpTab = Nothing
            objTagContents = Nothing
        End Try
    End Function
#End Region

#Region "Help"
    Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click
        Dim objAbout As New frmAbout
        objAbout.ShowDialog()
        objAbout = Nothing
    End Sub
    ''' <summary>
    ''' Shows the tray icon with Open as the default item and Exit. Exit goes through Me.Close with
    ''' _closeClick False, so the program really ends.
    ''' </summary>
    Private Sub Initializenotifyicon()
        Dim contextMenu As Windows.Forms.ContextMenu
        Try
            NotifyIcon1.Icon = mIcon
            NotifyIcon1.Text = "Melberen-BookMark"
            NotifyIcon1.Visible = True
            contextMenu = New Windows.Forms.ContextMenu(New Windows.Forms.MenuItem() {New Windows.Forms.MenuItem("Open", New System.EventHandler(AddressOf ShowFormDialog)) With {.DefaultItem = True}, New Windows.Forms.MenuItem("-"), New Windows.Forms.MenuItem("Exit", New System.EventHandler(AddressOf mnuFileExit_Click))})
            NotifyIcon1.ContextMenu = contextMenu
        Catch ex As Exception
            MessageBox.Show("Error in initializing application. Quitting.", "Melberen-BookMark", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ShowFormDialog(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Show()
        ' Mono shows the form minimized, as the designer starts it; once that has taken effect,
        ' the form is restored.
        Application.DoEvents()
        Me.WindowState = FormWindowState.Normal
    End Sub

    Private Sub mnuFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
        Me.Close()
    End Sub

    Private Sub NotifyIcon1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.DoubleClick
        ShowFormDialog(sender, e)
    End Sub

    ''' <summary>
    ''' The process list by name includes this process, so an upper bound above 0 means at least two
    ''' copies are running. With only this copy the function falls through and returns False.
    ''' </summary>
    Public Function PrevInstance() As Boolean
        'Check if process is already running
        If UBound(System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName)) > 0 Then
            Return True
        End If
    End Function


    ''' <summary>
    ''' Deletes the shortcut copies behind every caption on a page that ApplyChanges is about to
    ''' remove; errors are ignored.
    ''' </summary>
    Private Sub RemoveAllLinks(ByVal intTabIndex As Integer)
        Dim objControl As Control
        Try
            For Each objControl In tbcMain.TabPages(intTabIndex).Controls
                If TypeOf objControl Is TextBox Then
                    DeleteLink(objControl.Tag.ToString.Trim)
                End If
            Next
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Deletes a .lnk file only when it exists and lies directly in Common.lnkPath, compared
    ''' without regard to case; other bookmarks and shortcuts elsewhere are left alone. Example:
    ''' with lnkPath C:\L, C:\L\x.lnk rebuilds to itself and is deleted, while D:\y\x.lnk rebuilds
    ''' to C:\L\x.lnk and is kept. Paths under four characters throw and are ignored.
    ''' </summary>
    Private Sub DeleteLink(ByVal strFilePath As String)
        Dim strExtension As String
        Dim strFileName As String
        Try
            strExtension = strFilePath.Substring(strFilePath.Length - 4)
            If strExtension.ToLower = ".lnk" Then
                If File.Exists(strFilePath) Then
                    strFileName = strFilePath.Substring(InStrRev(strFilePath, BACKSLASH))
                    If (Common.lnkPath & BACKSLASH & strFileName).ToLower = strFilePath.ToLower Then
                        File.Delete(strFilePath)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the help page in a help folder under the program's start-up folder through a file:
    ''' URL, then hides the form.
    ''' </summary>
    Private Sub mnuHelpFAQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpFAQ.Click
        Dim strCompletePath As String
        strCompletePath = "file:\\" & Application.StartupPath
        strCompletePath &= "\help\ki-bmfaq.htm"
        Process.Start(strCompletePath)
        Me.Hide()
    End Sub

    ''' <summary>
    ''' True when the user page whose key equals strTag has at least one icon picture. No matching
    ''' page, as for a new item tagged -1, gives False, and so does an error, since the function
    ''' then returns its default.
    ''' </summary>
    Private Function CheckForItems(ByVal strTag As String) As Boolean
        Dim intCtr As Integer
        Dim objControl As Control
        'Loop through tabs
        Try
            For intCtr = 0 To tbcMain.TabPages.Count - 2
                'Find the Tab with the corresponding TAG value
                If CType(tbcMain.TabPages(intCtr).Tag, TabTagContents).TIndex = strTag Then
                    'Loop through contents
                    For Each objControl In tbcMain.TabPages(intCtr).Controls
                        'Check for pictureboxes
                        If TypeOf objControl Is PictureBox Then
                            Return True
                        End If
                    Next
                End If
            Next
            Return False
        Catch

        Finally

        End Try
    End Function
#End Region

    ''' <summary>
    ''' Notes a system close command before the base handler turns it into a close, so
    ''' frmMain_Closing already sees _closeClick set. Every message still goes on to the base
    ''' handler.
    ''' </summary>
    Protected Overloads Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_SYSCOMMAND Then

            If m.WParam.ToInt32 = SC_CLOSE Then
                _closeClick = True
            End If
        End If
        MyBase.WndProc(m)
    End Sub

End Class
