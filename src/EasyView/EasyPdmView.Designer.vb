Namespace EasyView
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EasyPdmView
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pal_FileInfo As System.Windows.Forms.Panel
    Friend WithEvents pal_View As System.Windows.Forms.Panel
    Friend WithEvents tbr_FileInfo As System.Windows.Forms.ToolBar
    Friend WithEvents Img As System.Windows.Forms.ImageList
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents tbb_Lock As System.Windows.Forms.ToolBarButton
    Friend WithEvents lvw_Remark As System.Windows.Forms.ListView
    Friend WithEvents chd_ID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chd_Remark As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmu_Remark As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem_Add As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem_Mod As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem_Del As System.Windows.Forms.MenuItem
    Friend WithEvents tbb_View As System.Windows.Forms.ToolBarButton
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EasyPdmView))
        Me.pal_FileInfo = New System.Windows.Forms.Panel()
        Me.lvw_Remark = New System.Windows.Forms.ListView()
        Me.chd_ID = New System.Windows.Forms.ColumnHeader()
        Me.chd_Remark = New System.Windows.Forms.ColumnHeader()
        Me.cmu_Remark = New System.Windows.Forms.ContextMenu()
        Me.MenuItem_Add = New System.Windows.Forms.MenuItem()
        Me.MenuItem_Mod = New System.Windows.Forms.MenuItem()
        Me.MenuItem_Del = New System.Windows.Forms.MenuItem()
        Me.tbr_FileInfo = New System.Windows.Forms.ToolBar()
        Me.tbb_Lock = New System.Windows.Forms.ToolBarButton()
        Me.tbb_View = New System.Windows.Forms.ToolBarButton()
        Me.Img = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusBar1 = New System.Windows.Forms.StatusBar()
        Me.pal_View = New System.Windows.Forms.Panel()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.pal_FileInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'pal_FileInfo
        '
        Me.pal_FileInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pal_FileInfo.Controls.Add(Me.lvw_Remark)
        Me.pal_FileInfo.Controls.Add(Me.tbr_FileInfo)
        Me.pal_FileInfo.Controls.Add(Me.StatusBar1)
        Me.pal_FileInfo.Dock = System.Windows.Forms.DockStyle.Right
        Me.pal_FileInfo.Location = New System.Drawing.Point(519, 0)
        Me.pal_FileInfo.Name = "pal_FileInfo"
        Me.pal_FileInfo.Size = New System.Drawing.Size(176, 331)
        Me.pal_FileInfo.TabIndex = 0
        '
        'lvw_Remark
        '
        Me.lvw_Remark.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chd_ID, Me.chd_Remark})
        Me.lvw_Remark.ContextMenu = Me.cmu_Remark
        Me.lvw_Remark.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvw_Remark.FullRowSelect = True
        Me.lvw_Remark.GridLines = True
        Me.lvw_Remark.Location = New System.Drawing.Point(0, 28)
        Me.lvw_Remark.MultiSelect = False
        Me.lvw_Remark.Name = "lvw_Remark"
        Me.lvw_Remark.Size = New System.Drawing.Size(174, 277)
        Me.lvw_Remark.TabIndex = 4
        Me.lvw_Remark.UseCompatibleStateImageBehavior = False
        Me.lvw_Remark.View = System.Windows.Forms.View.Details
        '
        'chd_ID
        '
        Me.chd_ID.Text = "编号"
        Me.chd_ID.Width = 39
        '
        'chd_Remark
        '
        Me.chd_Remark.Text = "备注"
        Me.chd_Remark.Width = 115
        '
        'cmu_Remark
        '
        Me.cmu_Remark.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem_Add, Me.MenuItem_Mod, Me.MenuItem_Del})
        '
        'MenuItem_Add
        '
        Me.MenuItem_Add.Index = 0
        Me.MenuItem_Add.Text = "增加"
        '
        'MenuItem_Mod
        '
        Me.MenuItem_Mod.Index = 1
        Me.MenuItem_Mod.Text = "修改"
        '
        'MenuItem_Del
        '
        Me.MenuItem_Del.Index = 2
        Me.MenuItem_Del.Text = "删除"
        '
        'tbr_FileInfo
        '
        Me.tbr_FileInfo.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbb_Lock, Me.tbb_View})
        Me.tbr_FileInfo.DropDownArrows = True
        Me.tbr_FileInfo.ImageList = Me.Img
        Me.tbr_FileInfo.Location = New System.Drawing.Point(0, 0)
        Me.tbr_FileInfo.Name = "tbr_FileInfo"
        Me.tbr_FileInfo.ShowToolTips = True
        Me.tbr_FileInfo.Size = New System.Drawing.Size(174, 28)
        Me.tbr_FileInfo.TabIndex = 1
        '
        'tbb_Lock
        '
        Me.tbb_Lock.ImageIndex = 1
        Me.tbb_Lock.Name = "tbb_Lock"
        '
        'tbb_View
        '
        Me.tbb_View.ImageIndex = 2
        Me.tbb_View.Name = "tbb_View"
        '
        'Img
        '
        Me.Img.ImageStream = CType(resources.GetObject("Img.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Img.TransparentColor = System.Drawing.Color.Transparent
        Me.Img.Images.SetKeyName(0, "")
        Me.Img.Images.SetKeyName(1, "")
        Me.Img.Images.SetKeyName(2, "BACKTRAC.ICO")
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 305)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Size = New System.Drawing.Size(174, 24)
        Me.StatusBar1.TabIndex = 5
        '
        'pal_View
        '
        Me.pal_View.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pal_View.Location = New System.Drawing.Point(0, 0)
        Me.pal_View.Name = "pal_View"
        Me.pal_View.Size = New System.Drawing.Size(519, 331)
        Me.pal_View.TabIndex = 1
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Splitter1.Location = New System.Drawing.Point(516, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 331)
        Me.Splitter1.TabIndex = 2
        Me.Splitter1.TabStop = False
        '
        'EasyPdmView
        '
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.pal_View)
        Me.Controls.Add(Me.pal_FileInfo)
        Me.Name = "EasyPdmView"
        Me.Size = New System.Drawing.Size(695, 331)
        Me.pal_FileInfo.ResumeLayout(False)
        Me.pal_FileInfo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
