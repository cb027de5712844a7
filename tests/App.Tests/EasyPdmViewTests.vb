<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The caller's viewer, as EasyPdmView binds it late.
Public Class ListViewer
    Inherits Control

    ''' <summary>
    ''' Returned as is by LoadRemark; Open fills it with keys "1" to Count before Init reads it.
    ''' </summary>
    Public Remarks As New SortedList
    ''' <summary>
    ''' Holds a clone of the last list passed to SaveRemark, so later edits the view makes to its
    ''' own list don't change what a test asserts; it stays Nothing until a save.
    ''' </summary>
    Public Saved As SortedList
    Public Path As String

    Public Sub Init(ByVal FilePath As String)
        Path = FilePath
    End Sub

    Public Function LoadRemark() As SortedList
        Return Remarks
    End Function

    Public Sub SaveRemark(ByVal List As SortedList)
        Saved = CType(List.Clone(), SortedList)
    End Sub
End Class

Public Class EasyPdmViewTests

    ''' <summary>
    ''' Builds a viewer with Count remarks, puts a new view in a shown form and binds the two; each
    ''' test disposes that form through FindForm when done.
    ''' </summary>
    Private Shared Function Open(ByVal Count As Integer, ByRef Viewer As ListViewer) As EasyPdmView
        Viewer = New ListViewer
        For i As Integer = 1 To Count
            Viewer.Remarks.Add(CStr(i), "remark " & i)
        Next
        Dim Host As New Form
        Dim View As New EasyPdmView
        Host.Controls.Add(View)
        Host.Show()
        View.Init("C:\Docs\", "a.pdf", Viewer)
        Return View
    End Function

    ''' <summary>
    ''' Calls a non-public handler such as OnButtonClick or OnMouseUp by reflection, in place of
    ''' real toolbar or mouse input.
    ''' </summary>
    Private Shared Sub Raise(ByVal Target As Object, ByVal Method As String, ByVal Args As EventArgs)
        Target.GetType().GetMethod(Method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, New Object() {Args})
    End Sub

    <Fact>
    Public Sub InitListsRemarksInNumericOrder()
        Dim Viewer As ListViewer = Nothing
        ' Eleven remarks test numeric order: the SortedList orders its string keys as "1", "10",
        ' "11", "2" and so on, yet the rows must read 1 to 11.
        Dim View As EasyPdmView = Open(11, Viewer)
        ' The view joins "C:\Docs\" and "a.pdf" into the path it passes to the viewer's Init.
        Assert.Equal("C:\Docs\a.pdf", Viewer.Path)
        Assert.Same(View.pal_View, Viewer.Parent)
        Assert.Equal(11, View.lvw_Remark.Items.Count)
        For i As Integer = 1 To 11
            Assert.Equal(CStr(i), View.lvw_Remark.Items(i - 1).Text)
            Assert.Equal("remark " & i, View.lvw_Remark.Items(i - 1).SubItems(1).Text)
        Next
        View.FindForm().Dispose()
    End Sub

    <Fact>
    Public Sub DeleteRenumbersAndSaves()
        Dim Viewer As ListViewer = Nothing
        Dim View As EasyPdmView = Open(3, Viewer)
        ' Deleting the middle one of three rows must close the gap: "remark 3" is saved under key
        ' "2" and its row is renumbered.
        View.lvw_Remark.Items(1).Selected = True
        View.MenuItem_Del.PerformClick()
        Assert.Equal(2, Viewer.Saved.Count)
        Assert.Equal("remark 1", Viewer.Saved("1"))
        Assert.Equal("remark 3", Viewer.Saved("2"))
        Assert.Equal("2", View.lvw_Remark.Items(1).Text)
        ' With no row selected, Delete renumbers nothing.
        View.MenuItem_Del.PerformClick()
        Assert.Equal(2, View.lvw_Remark.Items.Count)
        Assert.Equal("2", View.lvw_Remark.Items(1).Text)
        View.FindForm().Dispose()
    End Sub

    <Fact>
    Public Sub ToolBarTogglesPanelAndRaisesViewEvent()
        Dim Viewer As ListViewer = Nothing
        Dim View As EasyPdmView = Open(1, Viewer)
        Dim Raised As Integer = 0
        AddHandler View.ViewButtonClieck, Sub() Raised += 1
        ' Width before any toggle; a second click on the lock button must restore it exactly.
        Dim Narrow As Integer = View.pal_FileInfo.Width
        Assert.False(View.lvw_Remark.Visible)
        Raise(View.tbr_FileInfo, "OnButtonClick", New ToolBarButtonClickEventArgs(View.tbb_Lock))
        Assert.True(View.lvw_Remark.Visible)
        Assert.True(View.pal_FileInfo.Width > Narrow)
        Raise(View.tbr_FileInfo, "OnButtonClick", New ToolBarButtonClickEventArgs(View.tbb_Lock))
        Assert.False(View.lvw_Remark.Visible)
        Assert.Equal(Narrow, View.pal_FileInfo.Width)
        ' The lock button raises no ViewButtonClieck; the view button raises it once.
        Assert.Equal(0, Raised)
        Raise(View.tbr_FileInfo, "OnButtonClick", New ToolBarButtonClickEventArgs(View.tbb_View))
        Assert.Equal(1, Raised)
        View.FindForm().Dispose()
    End Sub

    <Fact>
    Public Sub RightMouseUpShowsModifyAndDeleteForOneRow()
        Dim Viewer As ListViewer = Nothing
        Dim View As EasyPdmView = Open(2, Viewer)
        ' Right button, one click, at (5, 5); the same event is raised with one row selected and
        ' then with none, so only the selection differs.
        Dim RightUp As New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)
        View.lvw_Remark.Items(0).Selected = True
        Raise(View.lvw_Remark, "OnMouseUp", RightUp)
        Assert.True(View.MenuItem_Mod.Visible)
        Assert.True(View.MenuItem_Del.Visible)
        View.lvw_Remark.Items(0).Selected = False
        Raise(View.lvw_Remark, "OnMouseUp", RightUp)
        Assert.False(View.MenuItem_Mod.Visible)
        Assert.False(View.MenuItem_Del.Visible)
        View.FindForm().Dispose()
    End Sub

End Class
