' A user control that hosts a late-bound viewer object in pal_View and keeps a numbered list of
' text remarks for the shown file beside it. Init docks the viewer, loads the file through it,
' then fills lvw_Remark from the viewer's LoadRemark. Each add, modify or delete from the context
' menu edits the list view and then calls SaveRemark. SaveRemark copies the rows into
' S_RemarkColl, keyed by row number, and hands them to the viewer. The toolbar's first button
' toggles the remark panel and the second raises ViewButtonClieck for the host.
Namespace EasyView
Public Class EasyPdmView

    '-------------------------------------------------------------------------------
    Public Event ViewButtonClieck()
    '-------------------------------------------------------------------------------
    Private S_FileInfoPanelWidth As Integer
    Private S_IsHidePanel As Boolean

    ''' <summary>
    ''' Typed Object, so parent, dock, Init, LoadRemark and SaveRemark are resolved at run time; a
    ''' viewer lacking one of them fails only when that member is reached.
    ''' </summary>
    Private S_ViewObject As Object

    Private S_FilePath As String
    Private S_FileName As String

    ''' <summary>
    ''' Cleared and refilled by SetList on each save; keys are row-number strings and values are
    ''' remark texts, and SortedList orders keys as strings, so "10" sorts before "2".
    ''' </summary>
    Private S_RemarkColl As New SortedList

    Private Sub EasyPdmView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.pal_FileInfo.Width = Me.tbr_FileInfo.ButtonSize.Width
        Me.lvw_Remark.Visible = False
        Me.S_IsHidePanel = True
    End Sub

    '-------------------------------------------------------------------------------
    Public Sub Init(ByVal FilePath As String, ByVal FileName As String, ByVal ViewObj As Object)

        Dim LoadError As Exception = Nothing
        S_FilePath = FilePath
        S_FileName = FileName

        ' When ViewObj is Nothing the viewer from an earlier Init is kept; on a first call it is
        ' still Nothing, and setting parent below then throws.
        If Not (ViewObj Is Nothing) Then

            Me.S_ViewObject = ViewObj
        End If

        S_ViewObject.parent = Me.pal_View

        S_ViewObject.dock = DockStyle.Fill

        ' Trailing backslashes are trimmed so joining with "\" gives one separator, e.g.
        ' "C:\Docs\" and "a.pdf" give "C:\Docs\a.pdf".
        S_FilePath = S_FilePath.TrimEnd("\")

        Try
            Try
                ' The viewer first gets an empty path with any error ignored; only errors from
                ' loading the real path are kept in LoadError.
                S_ViewObject.Init("")
            Catch ex As Exception
            End Try

            S_ViewObject.Init(S_FilePath & "\" & S_FileName)

        Catch ex As Exception
            LoadError = ex
        End Try

        ' Remarks are read even if loading the file failed; that failure is thrown to the caller
        ' once the control is set up.
        ReadRemark()
        SetXPMenu(True)
        If Not LoadError Is Nothing Then Throw LoadError
    End Sub

    Private Sub SetXPMenu(ByVal IsShowXPMenu As Boolean)

        Me.MenuItem_Add.OwnerDraw = IsShowXPMenu
        Me.MenuItem_Mod.OwnerDraw = IsShowXPMenu
        Me.MenuItem_Del.OwnerDraw = IsShowXPMenu

        If IsShowXPMenu Then
            SetupMenuVariablesXP()
        End If

    End Sub

    Private Sub MenuItem_MeasureItem(ByVal sender As Object, ByVal e As MeasureItemEventArgs) Handles MenuItem_Add.MeasureItem, MenuItem_Del.MeasureItem, MenuItem_Mod.MeasureItem
        MeasureMenuItem(CType(sender, MenuItem), e, False)
    End Sub

    Private Sub MenuItemNoIcon_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles MenuItem_Add.DrawItem, MenuItem_Del.DrawItem, MenuItem_Mod.DrawItem
        DrawMenuItemXP(CType(sender, MenuItem), e, Nothing, False)
    End Sub

    '-------------------------------------------------------------------------------
    Private Sub ReadRemark()
        Dim i As Integer
        Dim itm As ListViewItem
        Dim subitm As ListViewItem.ListViewSubItem
        Dim RemarkList As New Collection
        Dim RemarkSortList As SortedList

        ' A second Init shows another file, so the previous file's rows go first.
        Me.lvw_Remark.Items.Clear()
        RemarkSortList = Me.S_ViewObject.LoadRemark()
        If RemarkSortList Is Nothing Then Exit Sub

        ' Keys must run "1" to Count; IndexOfKey returns -1 for a missing key and GetByIndex(-1)
        ' throws, so keys "1" and "3" make this loop fail.
        For i = 1 To RemarkSortList.Count
            RemarkList.Add(RemarkSortList.GetByIndex(RemarkSortList.IndexOfKey(i.ToString)))
        Next i
        ' Collection is 1-based, so RemarkList(i) is the remark numbered i, and i becomes the
        ' row's first-column text.
        For i = 1 To RemarkList.Count

            itm = New ListViewItem()
            itm.Text = CStr(i)

            subitm = New ListViewItem.ListViewSubItem
            subitm.Text = CType(RemarkList(i), String)

            itm.SubItems.Add(subitm)
            Me.lvw_Remark.Items.Add(itm)
        Next i

    End Sub

    ''' <summary>
    ''' Returns False only when no viewer is set; otherwise returns True without checking what the
    ''' viewer's SaveRemark did.
    ''' </summary>
    Public Function SaveRemark() As Boolean
        If Me.S_ViewObject Is Nothing Then Return False
        SetList()
        Me.S_ViewObject.SaveRemark(S_RemarkColl)
        Return True
    End Function

    Private Sub SetList()

        S_RemarkColl.Clear()
        Dim i As Integer
        For i = 1 To Me.lvw_Remark.Items.Count
            ' Add throws on a duplicate key, so first-column numbers must stay unique; the
            ' renumbering in MenuItem_Del_Click keeps them as 1 to n.
            S_RemarkColl.Add(Me.lvw_Remark.Items.Item(i - 1).SubItems.Item(0).Text, Me.lvw_Remark.Items.Item(i - 1).SubItems.Item(1).Text)
        Next i
    End Sub

    Private Sub ShowPanel()

        Me.lvw_Remark.Visible = True
        ' The open panel takes two sevenths of the control width, e.g. 700 pixels give 200.
        Me.pal_FileInfo.Width = CInt(Me.Width / 7 * 2)
        Me.S_IsHidePanel = False

    End Sub

    Private Sub HidePanel()

        Me.pal_FileInfo.Width = Me.tbr_FileInfo.ButtonSize.Width
        Me.lvw_Remark.Visible = False
        Me.S_IsHidePanel = True
    End Sub

    Private Sub tbr_FileInfo_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbr_FileInfo.ButtonClick
        ' Chosen by button position: index 0 toggles the panel and index 1 raises the event; other
        ' buttons do nothing.
        Select Case Me.tbr_FileInfo.Buttons.IndexOf(e.Button)
            Case 0
                If S_IsHidePanel = False Then
                    Call HidePanel()
                Else
                    Call ShowPanel()
                End If
            Case 1
                RaiseEvent ViewButtonClieck()
        End Select
    End Sub

    '-------------------------------------------------------------------------------
    Private Sub MenuItem_Add_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_Add.Click

        Dim itm As New ListViewItem()
        Dim subitm As New ListViewItem.ListViewSubItem

        itm.Text = CStr(Me.lvw_Remark.Items.Count + 1)

        subitm.Text = InputBox("请输入新的备注", "EasyPdm")
        ' An empty result, which is also what Cancel returns, adds nothing.
        If subitm.Text.Length = 0 Then Exit Sub

        itm.SubItems.Add(subitm)
        Me.lvw_Remark.Items.Add(itm)

        SaveRemark()
    End Sub

    Private Sub MenuItem_Mod_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_Mod.Click

        Dim subitm As New ListViewItem.ListViewSubItem
        Dim NewRemark As String
        Dim itm As ListViewItem

        If Me.lvw_Remark.SelectedItems.Count <> 1 Then Exit Sub
        itm = Me.lvw_Remark.SelectedItems.Item(0)

        NewRemark = InputBox("请输入要修改的信息", "", itm.SubItems.Item(1).Text)

        ' Empty input, which Cancel also returns, keeps the old text, so a remark cannot be
        ' cleared here.
        If NewRemark.Length = 0 Then
            NewRemark = itm.SubItems.Item(1).Text
        End If

        ' The item has two subitems, so removing index 1 and adding puts the new remark back at
        ' index 1.
        itm.SubItems.RemoveAt(1)
        subitm.Text = NewRemark
        itm.SubItems.Add(subitm)

        SaveRemark()
    End Sub

    Private Sub MenuItem_Del_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_Del.Click

        Dim i, j As Integer

        If Me.lvw_Remark.SelectedItems.Count = 1 Then
            j = Me.lvw_Remark.SelectedItems.Item(0).Index

            Me.lvw_Remark.SelectedItems.Item(0).Remove()
        Else
            ' With no row selected nothing is deleted or renumbered.
            Exit Sub
        End If

        For i = 1 To Me.lvw_Remark.Items.Count
            ' Rows numbered above the deleted one shift down: deleting index 1 from numbers
            ' 1,2,3,4 leaves 1,3,4, which become 1,2,3. This relies on numbers matching positions.
            If CInt(Me.lvw_Remark.Items.Item(i - 1).SubItems.Item(0).Text) > j + 1 Then
                With Me.lvw_Remark.Items.Item(i - 1).SubItems.Item(0)
                    .Text = .Text - 1
                End With
            End If
        Next i

        SaveRemark()
    End Sub

    Private Sub lvw_Remark_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvw_Remark.MouseUp

        ' Modify and Delete are shown only with exactly one row selected, matching the checks in
        ' their handlers; Add stays visible.
        If e.Button <> MouseButtons.Right Then Exit Sub

        If Me.lvw_Remark.SelectedItems.Count = 1 Then
            Me.MenuItem_Mod.Visible = True
            Me.MenuItem_Del.Visible = True
        Else
            Me.MenuItem_Mod.Visible = False
            Me.MenuItem_Del.Visible = False
        End If
    End Sub

End Class

End Namespace
