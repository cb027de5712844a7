' An example host of the EasyPdmView control: a form that shows the file named on the command
' line, with its remarks kept in "<file>.remarks.txt" beside it, one remark a line.

' The viewer that EasyPdmView binds late: Init(path), LoadRemark() and SaveRemark(list).
Public Class TextFileViewer
    Inherits TextBox

    Private RemarkPath As String

    Public Sub New()
        Me.Multiline = True
        Me.ReadOnly = True
        Me.ScrollBars = ScrollBars.Both
    End Sub

    Public Sub Init(ByVal FilePath As String)
        ' EasyPdmView joins folder and file with "\".
        FilePath = FilePath.Replace("\"c, Path.DirectorySeparatorChar)
        RemarkPath = FilePath & ".remarks.txt"
        Me.Text = File.ReadAllText(FilePath)
    End Sub

    Public Function LoadRemark() As SortedList
        Dim Remarks As New SortedList
        If Not File.Exists(RemarkPath) Then Return Remarks
        Dim Lines() As String = File.ReadAllLines(RemarkPath)
        For i As Integer = 1 To Lines.Length
            Remarks.Add(CStr(i), Lines(i - 1))
        Next
        Return Remarks
    End Function

    Public Sub SaveRemark(ByVal Remarks As SortedList)
        Dim Lines(Remarks.Count - 1) As String
        For i As Integer = 1 To Remarks.Count
            Lines(i - 1) = CStr(Remarks(CStr(i)))
        Next
        File.WriteAllLines(RemarkPath, Lines)
    End Sub
End Class

Module Program
    Sub Main(ByVal Args() As String)
        Application.EnableVisualStyles()
        Dim FullPath As String = Path.GetFullPath(Args(0))
        Dim Host As New Form With {.Text = "EasyPdmView - " & FullPath, .Width = 800, .Height = 450}
        Dim View As New EasyView.EasyPdmView With {.Dock = DockStyle.Fill}
        Host.Controls.Add(View)
        View.Init(Path.GetDirectoryName(FullPath), Path.GetFileName(FullPath), New TextFileViewer)
        Application.Run(Host)
    End Sub
End Module
