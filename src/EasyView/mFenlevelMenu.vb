' Custom-draws old-style WinForms menu items in one of two looks, using shared module-level
' settings for fonts, sizes and colours. SetupMenuVariablesXP and SetupMenuVariables97 overwrite
' those settings. MeasureMenuItem and DrawMenuItemXP then read them from a menu item's MeasureItem
' and DrawItem handlers, and both build the item's label through GetText. DrawMenuItemXP draws the
' background and side bar, then the selection, then an image variant made by one of the pixel
' filters, and finally the text. SetupMenuVariables97 leaves some settings untouched, so whichever
' setup runs last decides only the values it assigns.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Windows.Forms

Namespace EasyView
Module mFenlevelMenu
    Private MenuColor As Color
    Private HighlightColor As Color
    Private MenuFont As New Font("Arial", 8)
    ''' <summary>
    ''' Height of a normal item, which DrawMenuItemXP also uses as the width of the drop-down side
    ''' bar.
    ''' </summary>
    Private MenuItemHeight As Integer = 23
    Private MenuSeparatorHeight As Integer = 2



    ''' <summary>
    ''' Alpha 75 of 255 gives a translucent black until SetupMenuVariablesXP replaces it with an
    ''' opaque colour.
    ''' </summary>
    Private ShadowColor As Color = Color.FromArgb(75, 0, 0, 0)
    Private SideBarColor As Color = Lighten(MenuColor, 10)
    Private SeparatorColor As Color = Darken(MenuColor, 75)
    Private SelectionBorderColor As Color = SystemColors.Highlight
    Private SelectionTextColor As Color = SystemColors.MenuText
    Private DisableColor As Color = Darken(MenuColor, 75)


    Private TextColor As Color = Color.Black

    Public BackgroundColor As Color = Lighten(MenuColor, 100)
    ''' <summary>
    ''' Left and right start equal, so the selection gradient paints one flat translucent highlight
    ''' until a caller assigns different colours.
    ''' </summary>
    Public SelectionLeftColor As Color = Color.FromArgb(75, SystemColors.Highlight.R, SystemColors.Highlight.G, SystemColors.Highlight.B)
    Public SelectionRightColor As Color = Color.FromArgb(75, SystemColors.Highlight.R, SystemColors.Highlight.G, SystemColors.Highlight.B)
    Public ShowSelectionBorder As Boolean = True

    Public Sub SetupMenuVariablesXP()

        MenuFont = New Font("Arial", 8)

        MenuItemHeight = 23
        MenuSeparatorHeight = 2

        BackgroundColor = Color.FromArgb(249, 248, 247)

        ShadowColor = Color.FromArgb(136, 141, 157)
        SideBarColor = Color.FromArgb(219, 216, 209)
        SeparatorColor = Color.FromArgb(166, 166, 166)


        SelectionLeftColor = Color.FromArgb(182, 189, 210)
        SelectionRightColor = Color.FromArgb(182, 189, 210)
        SelectionBorderColor = Color.FromArgb(10, 36, 106)
        SelectionTextColor = Color.Black

        DisableColor = Color.FromArgb(166, 166, 166)
        TextColor = Color.Black

        ShowSelectionBorder = True

    End Sub

    ''' <summary>
    ''' Leaves SideBarColor, SeparatorColor, SelectionBorderColor and ShowSelectionBorder as they
    ''' were, so values from an earlier XP setup carry over.
    ''' </summary>
    Public Sub SetupMenuVariables97()

        MenuFont = New Font("Tahoma", 8.2F)

        MenuItemHeight = 19
        MenuSeparatorHeight = 10


        BackgroundColor = Nothing
        HighlightColor = SystemColors.ControlLightLight
        ShadowColor = SystemColors.ControlDark

        SelectionLeftColor = SystemColors.Highlight
        SelectionRightColor = SystemColors.Highlight
        SelectionTextColor = SystemColors.HighlightText

        DisableColor = SystemColors.GrayText
        TextColor = SystemColors.MenuText

    End Sub

    ''' <summary>
    ''' Subtracts iAmount from each channel and floors it at 0, for example R 100 minus 75 gives 25
    ''' while R 50 gives 0. The result is always opaque because the input alpha is dropped.
    ''' </summary>
    Public Function Darken(ByVal Clr As Color, ByVal iAmount As Integer) As Color
        Dim R As Integer = 0
        Dim G As Integer = 0
        Dim B As Integer = 0

        If Clr.R > iAmount Then R = Clr.R - iAmount
        If Clr.G > iAmount Then G = Clr.G - iAmount
        If Clr.B > iAmount Then B = Clr.B - iAmount

        Darken = Color.FromArgb(R, G, B)

    End Function

    ''' <summary>
    ''' Adds iAmount to each channel and caps it at 255, for example R 200 plus 10 gives 210 while R
    ''' 250 gives 255. Alpha is dropped here too.
    ''' </summary>
    Public Function Lighten(ByVal Clr As Color, ByVal iAmount As Integer) As Color

        Dim R As Integer = 255
        Dim G As Integer = 255
        Dim B As Integer = 255

        If Clr.R < 255 - iAmount Then R = Clr.R + iAmount
        If Clr.G < 255 - iAmount Then G = Clr.G + iAmount
        If Clr.B < 255 - iAmount Then B = Clr.B + iAmount

        Lighten = Color.FromArgb(R, G, B)

    End Function

    ''' <summary>
    ''' Separators, whose GetText is "-", get the short height and other items the full height. The
    ''' width is the measured label plus 25 for a drop-down item, or minus 2 for a menu bar item.
    ''' </summary>
    Public Sub MeasureMenuItem(ByVal M As MenuItem, ByVal e As MeasureItemEventArgs, Optional ByVal IsMenuBarItem As Boolean = False)

        Dim sf As New System.Drawing.StringFormat
        Dim iWithShortCutWidth As Integer

        If IsMenuBarItem Then
            iWithShortCutWidth = -2
        Else
            iWithShortCutWidth = 25
        End If

        sf.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
        ' Must match the StringFormat in DrawMenuItemXP so the tab before the shortcut lands in
        ' the same place in the measurement and in the drawing.
        sf.SetTabStops(60, New Single() {0})

        If GetText(M) <> "-" Then
            e.ItemHeight = MenuItemHeight
        Else
            e.ItemHeight = MenuSeparatorHeight
        End If

        ' The 10000 width keeps MeasureString from wrapping, so the label is measured on one line.
        e.ItemWidth = CInt(e.Graphics.MeasureString(GetText(M), MenuFont, 10000, sf).Width) + iWithShortCutWidth

        sf.Dispose()

    End Sub

    Public Sub DrawMenuItemXP(ByVal M As MenuItem, ByVal e As DrawItemEventArgs, ByVal Img As Image, Optional ByVal IsMenuBarItem As Boolean = False)

        Dim Rct As Rectangle = e.Bounds
        Dim SideBarWidth As Integer = 0
        Dim IsSelected As Boolean = (e.State And DrawItemState.Selected) = DrawItemState.Selected
        ' An item counts as disabled if either the MenuItem or the draw state says so, and
        ' disabled takes priority over selected everywhere below.
        Dim IsDisabled As Boolean = Not M.Enabled OrElse (e.State And DrawItemState.Disabled) = DrawItemState.Disabled

        ' A drop-down item has a side bar as wide as an item is high, where the image stands; a
        ' menu bar item has none, as MeasureMenuItem gave it no room for one.
        If Not IsMenuBarItem Then SideBarWidth = MenuItemHeight

        Using BackBrush As New SolidBrush(BackgroundColor)
            e.Graphics.FillRectangle(BackBrush, Rct)
        End Using
        Using SideBrush As New SolidBrush(SideBarColor)
            e.Graphics.FillRectangle(SideBrush, Rct.Left, Rct.Top, SideBarWidth, Rct.Height)
        End Using

        ' A separator gets a centred line that starts just right of the side bar, and nothing else
        ' is drawn.
        If GetText(M) = "-" Then
            Using SepPen As New Pen(SeparatorColor)
                e.Graphics.DrawLine(SepPen, Rct.Left + SideBarWidth + 2, Rct.Top + Rct.Height \ 2, Rct.Right, Rct.Top + Rct.Height \ 2)
            End Using
            Exit Sub
        End If

        If IsSelected And Not IsDisabled Then
            ' Fills the whole bounds, side bar included, so the selection covers the side bar
            ' drawn above.
            Using SelBrush As New Drawing2D.LinearGradientBrush(Rct, SelectionLeftColor, SelectionRightColor, Drawing2D.LinearGradientMode.Horizontal)
                e.Graphics.FillRectangle(SelBrush, Rct)
            End Using
            If ShowSelectionBorder Then
                Using BorderPen As New Pen(SelectionBorderColor)
                    e.Graphics.DrawRectangle(BorderPen, Rct.Left, Rct.Top, Rct.Width - 1, Rct.Height - 1)
                End Using
            End If
        End If

        If Not Img Is Nothing Then
            ' Centres the image in the side bar. For example, a 16x16 image in a 23-pixel-high
            ' item is offset (23-16)\2 = 3 pixels from both the left and the top.
            Dim ImgPos As New Point(Rct.Left + (SideBarWidth - Img.Width) \ 2, Rct.Top + (Rct.Height - Img.Height) \ 2)
            Dim DrawImg As Image
            If IsDisabled Then
                DrawImg = CreateDisabledImage(Img, DisableColor, BackgroundColor)
            ElseIf IsSelected Then
                DrawImg = CreateShadowedImage(Img, ShadowColor)
            Else
                DrawImg = CreateHazyImage(Img)
            End If
            e.Graphics.DrawImage(DrawImg, ImgPos)
            ' Each filter returns a new bitmap for a non-null image, so disposing it leaves the
            ' caller's Img intact.
            DrawImg.Dispose()
        End If

        Dim TextClr As Color = TextColor
        If IsDisabled Then
            TextClr = DisableColor
        ElseIf IsSelected Then
            TextClr = SelectionTextColor
        End If

        ' The same font, hotkey prefix and tab stop as MeasureMenuItem, so the text fits the
        ' measured width.
        Using sf As New System.Drawing.StringFormat, TextBrush As New SolidBrush(TextClr)
            sf.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
            sf.SetTabStops(60, New Single() {0})
            sf.LineAlignment = StringAlignment.Center
            e.Graphics.DrawString(GetText(M), MenuFont, TextBrush, New RectangleF(Rct.Left + SideBarWidth + 2, Rct.Top, Rct.Width - SideBarWidth - 2, Rct.Height), sf)
        End Using

    End Sub

    Public Function Draw1PixelBorder(ByRef img As Image) As Image
        If img Is Nothing Then Return img

        Dim ReturnImg As New Bitmap(img.Width + 2, img.Height + 2)
        ' Works on a Bitmap copy because GetPixel and SetPixel need a Bitmap, not a general Image.
        Dim origImg As New Bitmap(img)

        ' Copies every pixel of img. The result is two pixels larger, and its one-pixel frame is
        ' left as the new bitmap created it.
        For x As Integer = 0 To origImg.Width - 1
            For y As Integer = 0 To origImg.Height - 1
                ReturnImg.SetPixel(x + 1, y + 1, origImg.GetPixel(x, y))
            Next
        Next

        Draw1PixelBorder = ReturnImg

        origImg.Dispose()

    End Function

    Public Function CreateShadowedImage(ByRef Img As Image, ByVal Clr As Color) As Image
        If Img Is Nothing Then Return Img

        Dim OrigImg As New Bitmap(Img)
        Dim ReturnImg As Bitmap
        Dim Pix As Color

        ' Shifts the picture up and left by one pixel in place. The last row and column keep their
        ' old pixels.
        For x As Integer = 1 To OrigImg.Width - 1
            For y As Integer = 1 To OrigImg.Height - 1
                OrigImg.SetPixel(x - 1, y - 1, OrigImg.GetPixel(x, y))
            Next
        Next

        ' The copy receives the shadow while OrigImg stays the source. Shadow pixels therefore
        ' never cast further shadow.
        ReturnImg = New Bitmap(OrigImg)

        For x As Integer = 0 To OrigImg.Width - 3
            For y As Integer = 0 To OrigImg.Height - 3
                Pix = OrigImg.GetPixel(x, y)
                ' Each fully opaque pixel paints Clr two pixels down and right, but only onto
                ' fully transparent pixels. Partly transparent pixels neither cast nor receive
                ' shadow.
                If Pix.A = 255 Then
                    If ReturnImg.GetPixel(x + 2, y + 2).A = 0 Then
                        ReturnImg.SetPixel(x + 2, y + 2, Clr)
                    End If
                End If
            Next
        Next

        CreateShadowedImage = ReturnImg

        OrigImg.Dispose()

    End Function

    Public Function CreateDisabledImage(ByRef Img As Image, ByVal Clr As Color, ByVal EmbossClr As Color) As Image

        Dim DisabledImg As New Bitmap(Img)
        Dim Pix As Color

        ' Walks from the bottom-right corner toward the top-left. Emboss pixels written right of
        ' or below the current pixel are then in places already visited, so they are not turned
        ' into Clr.
        For x As Integer = DisabledImg.Width - 1 To 0 Step -1
            For y As Integer = DisabledImg.Height - 1 To 0 Step -1

                Pix = DisabledImg.GetPixel(x, y)

                If Pix.A = 255 Then

                    ' GetBrightness runs from 0 to 1. Opaque pixels darker than 0.75 become Clr,
                    ' and lighter ones become fully transparent. Pixels that are not fully opaque
                    ' are left unchanged.
                    If DisabledImg.GetPixel(x, y).GetBrightness < 0.75 Then

                        'EMBOSS EFFECT
                        If Clr.GetHue <> EmbossClr.GetHue Then

                            ' The comparison against Width - 1 also keeps the emboss out of the
                            ' last column. The row check below does the same for the last row.
                            If x + 1 < DisabledImg.Width - 1 Then
                                If DisabledImg.GetPixel(x + 1, y).A = 0 Then
                                    DisabledImg.SetPixel(x + 1, y, EmbossClr)
                                End If
                            End If

                            If y + 1 < DisabledImg.Height - 1 Then
                                If DisabledImg.GetPixel(x, y + 1).A = 0 Then
                                    DisabledImg.SetPixel(x, y + 1, EmbossClr)
                                End If
                            End If

                            If x + 1 < DisabledImg.Width - 1 And y + 1 < DisabledImg.Height - 1 Then
                                If DisabledImg.GetPixel(x + 1, y + 1).A = 0 Then
                                    DisabledImg.SetPixel(x + 1, y + 1, EmbossClr)
                                End If
                            End If
                        End If

                        DisabledImg.SetPixel(x, y, Clr)
                    Else
                        DisabledImg.SetPixel(x, y, Color.FromArgb(0, 0, 0, 0))
                    End If

                End If

            Next
        Next

        CreateDisabledImage = DisabledImg

    End Function

    Public Function CreateHazyImage(ByRef Img As Image) As Image

        Dim ReturnImg As New Bitmap(Img)
        Dim Pix As Color

        For x As Integer = ReturnImg.Width - 1 To 0 Step -1
            For y As Integer = ReturnImg.Height - 1 To 0 Step -1
                Pix = ReturnImg.GetPixel(x, y)
                If Pix.A = 255 Then
                    ' Turns fully opaque pixels into alpha 175 of 255, so the image looks faded
                    ' while the item is neither selected nor disabled.
                    ReturnImg.SetPixel(x, y, Color.FromArgb(175, Pix.R, Pix.G, Pix.B))
                End If
            Next
        Next

        CreateHazyImage = ReturnImg

    End Function

    Public Function GetText(ByVal M As MenuItem) As String
        GetText = M.Text

        ' Adds a tab and the shortcut's name from the Keys converter. For example, a Ctrl+S
        ' shortcut yields the menu text followed by a tab and "Ctrl+S". The cast works because
        ' Shortcut values are Keys combinations.
        If M.ShowShortcut And Not (M.Shortcut = Shortcut.None) Then
            Dim Key As Keys = CType(M.Shortcut, Keys)
            GetText &= ControlChars.Tab & TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(Key)

        End If

    End Function

End Module
End Namespace
