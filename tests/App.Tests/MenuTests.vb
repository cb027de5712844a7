''' <summary>
''' Tests the XP menu helpers: item measuring and painting, colour shading, item text and icon
''' effects. Measure and Draw wrap MeasureMenuItem and DrawMenuItemXP with throwaway graphics, so
''' results are read back as sizes and pixels. MeasureAndDrawItemsXP calls SetupMenuVariablesXP
''' before any measuring or drawing.
''' </summary>
Public Class MenuTests

    ''' <summary>
    ''' Measures against a 1 by 1 bitmap's graphics with item index 0; callers read only ItemHeight
    ''' and ItemWidth.
    ''' </summary>
    Private Shared Function Measure(ByVal Item As MenuItem, ByVal IsMenuBarItem As Boolean) As MeasureItemEventArgs
        Dim e As New MeasureItemEventArgs(Graphics.FromImage(New Bitmap(1, 1)), 0)
        MeasureMenuItem(Item, e, IsMenuBarItem)
        Return e
    End Function

    ''' <summary>
    ''' Paints into a 120-wide bitmap whose whole area is the item bounds, so pixel positions in the
    ''' asserts count from the item's top left.
    ''' </summary>
    Private Shared Function Draw(ByVal Item As MenuItem, ByVal Height As Integer, ByVal State As DrawItemState, ByVal Img As Image) As Bitmap
        Dim Bmp As New Bitmap(120, Height)
        Using g As Graphics = Graphics.FromImage(Bmp)
            DrawMenuItemXP(Item, New DrawItemEventArgs(g, SystemFonts.MenuFont, New Rectangle(0, 0, 120, Height), 0, State), Img, False)
        End Using
        Return Bmp
    End Function

    <Fact>
    Public Sub MeasureAndDrawItemsXP()
        SetupMenuVariablesXP()
        Assert.Equal(23, Measure(New MenuItem("Add"), False).ItemHeight)
        Assert.Equal(2, Measure(New MenuItem("-"), False).ItemHeight)
        ' The same item measures 27 pixels wider in a drop-down than on the menu bar.
        Assert.Equal(27, Measure(New MenuItem("Add"), False).ItemWidth - Measure(New MenuItem("Add"), True).ItemWidth)

        Dim Plain As Bitmap = Draw(New MenuItem("Add"), 23, DrawItemState.None, Nothing)
        ' The strip at x 3 and the area at x 110 get different fills.
        Assert.Equal(Color.FromArgb(219, 216, 209), Plain.GetPixel(3, 2))
        Assert.Equal(Color.FromArgb(249, 248, 247), Plain.GetPixel(110, 2))

        Dim Icon As New Bitmap(16, 16)
        Using g As Graphics = Graphics.FromImage(Icon)
            g.Clear(Color.Red)
        End Using
        Dim Selected As Bitmap = Draw(New MenuItem("Add"), 23, DrawItemState.Selected, Icon)
        Assert.Equal(Color.FromArgb(10, 36, 106), Selected.GetPixel(0, 0))
        Assert.Equal(Color.FromArgb(182, 189, 210), Selected.GetPixel(110, 2))
        Assert.Equal(Color.FromArgb(255, 0, 0), Selected.GetPixel(8, 8))

        Dim Separator As Bitmap = Draw(New MenuItem("-"), 2, DrawItemState.None, Nothing)
        Assert.Equal(Color.FromArgb(166, 166, 166), Separator.GetPixel(60, 1))
        Assert.Equal(Color.FromArgb(219, 216, 209), Separator.GetPixel(3, 1))
    End Sub

    <Fact>
    Public Sub DarkenAndLightenClampChannels()
        ' Darken subtracts from each channel, stopping at 0: 100-75=25, 50-75 gives 0, 200-75=125;
        ' Lighten adds, stopping at 255: 250+10 gives 255.
        Assert.Equal(Color.FromArgb(25, 0, 125), Darken(Color.FromArgb(100, 50, 200), 75))
        Assert.Equal(Color.FromArgb(210, 110, 255), Lighten(Color.FromArgb(200, 100, 250), 10))
    End Sub

    <Fact>
    Public Sub GetTextAppendsShortcutAfterTab()
        Assert.Equal("Open", GetText(New MenuItem("Open")))
        Assert.Equal("Open" & vbTab & "Ctrl+O", GetText(New MenuItem("Open", Nothing, Shortcut.CtrlO)))
    End Sub

    <Fact>
    Public Sub ImageEffectsFollowTheirRules()
        Dim Red As Color = Color.FromArgb(255, 200, 0, 0)
        Dim Src As New Bitmap(16, 16)
        Src.SetPixel(2, 2, Red)
        Src.SetPixel(5, 5, Color.White)
        Src.SetPixel(9, 9, Color.FromArgb(100, 0, 0, 200))

        Dim Framed As Bitmap = CType(Draw1PixelBorder(CType(Src, Image)), Bitmap)
        ' The border adds one pixel on each side, so 16 becomes 18, the red pixel moves from (2,
        ' 2) to (3, 3) and the corner stays transparent.
        Assert.Equal(New Size(18, 18), Framed.Size)
        Assert.Equal(Red, Framed.GetPixel(3, 3))
        Assert.Equal(0, Framed.GetPixel(0, 0).A)

        Dim Shadowed As Bitmap = CType(CreateShadowedImage(CType(Src, Image), Color.Gray), Bitmap)
        ' The image moves up-left by one, to (1, 1), while the shadow colour lands at (3, 3),
        ' leaving (2, 2) clear.
        Assert.Equal(Red, Shadowed.GetPixel(1, 1))
        Assert.Equal(0, Shadowed.GetPixel(2, 2).A)
        Assert.Equal(Color.Gray.ToArgb(), Shadowed.GetPixel(3, 3).ToArgb())

        Dim Disabled As Bitmap = CType(CreateDisabledImage(CType(Src, Image), Color.DimGray, Color.Blue), Bitmap)
        ' The red pixel takes the first colour and its right and lower-right neighbours the
        ' second; white turns transparent and alpha 100 is kept.
        Assert.Equal(Color.DimGray.ToArgb(), Disabled.GetPixel(2, 2).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), Disabled.GetPixel(3, 2).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), Disabled.GetPixel(3, 3).ToArgb())
        Assert.Equal(0, Disabled.GetPixel(5, 5).A)
        Assert.Equal(100, Disabled.GetPixel(9, 9).A)

        Dim Hazy As Bitmap = CType(CreateHazyImage(CType(Src, Image)), Bitmap)
        ' Opaque alpha drops to 175, while the alpha-100 pixel is unchanged.
        Assert.Equal(175, Hazy.GetPixel(2, 2).A)
        Assert.Equal(100, Hazy.GetPixel(9, 9).A)
    End Sub

End Class
