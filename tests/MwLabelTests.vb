Imports System.Drawing
Imports System.Windows.Forms
Imports Xunit

Public Class MwLabelTests

  ''' <summary>
  ''' The bitmap has the label's own size, so pixel coordinates equal label coordinates.
  ''' </summary>
  Private Shared Function Render(ByVal lbl As MwLabel) As Bitmap
    Dim bmp As New Bitmap(lbl.Width, lbl.Height)
    lbl.DrawToBitmap(bmp, New Rectangle(0, 0, lbl.Width, lbl.Height))
    Return bmp
  End Function

  ' Middle of the box around the pixels that differ from BackColor.
  Private Shared Function InkCenter(ByVal lbl As MwLabel) As PointF
    ' Every pixel whose ARGB differs from BackColor counts as ink.
    Dim bmp As Bitmap = Render(lbl)
    Dim box As Rectangle = Rectangle.Empty
    For x As Integer = 0 To bmp.Width - 1
      For y As Integer = 0 To bmp.Height - 1
        If bmp.GetPixel(x, y).ToArgb() <> lbl.BackColor.ToArgb() Then
          ' The first hit seeds the box, because Rectangle.Union with Empty would stretch the box
          ' to reach (0,0).
          box = If(box.IsEmpty, New Rectangle(x, y, 1, 1), Rectangle.Union(box, New Rectangle(x, y, 1, 1)))
        End If
      Next
    Next
    Assert.False(box.IsEmpty, "no text drawn")
    ' Single division keeps half pixels; for example, a box at X 3 with width 31 gives 18.5.
    Return New PointF(box.X + box.Width / 2.0F, box.Y + box.Height / 2.0F)
  End Function

  Private Shared Sub AssertPixel(ByVal bmp As Bitmap, ByVal x As Integer, ByVal y As Integer, ByVal expected As Color)
    ' ARGB integers are compared rather than Color values, because a named Color such as Red does
    ' not equal an unnamed Color with the same channels.
    Assert.Equal(expected.ToArgb(), bmp.GetPixel(x, y).ToArgb())
  End Sub

  ''' <summary>
  ''' The border and shadow colors are distinct, so each edge of a border can be identified by its
  ''' color.
  ''' </summary>
  Private Shared Function NewLabel() As MwLabel
    Dim lbl As New MwLabel()
    lbl.Size = New Size(200, 24)
    lbl.BackColor = Color.White
    lbl.ForeColor = Color.Black
    lbl.BorderColor = Color.Red
    lbl.BorderShadowColor = Color.Blue
    lbl.BorderSize = 2
    Return lbl
  End Function

  <Fact>
  Public Sub TextAlignDrawsAtLeftCenterAndRight()
    Dim lbl As MwLabel = NewLabel()
    Dim changes As Integer = 0
    ' Setting Text should raise TextChanged exactly once.
    AddHandler lbl.TextChanged, Sub(sender, e) changes += 1
    lbl.Text = "Hello"
    Assert.Equal(1, changes)
    Dim left As Single = InkCenter(lbl).X
    lbl.TextAlign = ContentAlignment.TopCenter
    Dim center As Single = InkCenter(lbl).X
    lbl.TextAlign = ContentAlignment.TopRight
    Dim right As Single = InkCenter(lbl).X

    ' These ranges split the 200-pixel width into left, centre (around 100) and right bands.
    Assert.InRange(left, 0, 40)
    Assert.InRange(center, 90, 110)
    Assert.InRange(right, 160, 199)

    ' The height is raised to 60 to leave vertical room; middle text is expected near 30 and
    ' bottom text between 45 and 59.
    lbl.Height = 60
    lbl.TextAlign = ContentAlignment.MiddleCenter
    Dim middle As PointF = InkCenter(lbl)
    Assert.InRange(middle.X, 90, 110)
    Assert.InRange(middle.Y, 25, 35)
    lbl.TextAlign = ContentAlignment.BottomRight
    Dim bottom As PointF = InkCenter(lbl)
    Assert.InRange(bottom.X, 160, 199)
    Assert.InRange(bottom.Y, 45, 59)
  End Sub

  <Fact>
  Public Sub FixedSingleDrawsRingInBorderColor()
    Dim lbl As MwLabel = NewLabel()
    lbl.BorderStyle = BorderStyle.FixedSingle
    Dim bmp As Bitmap = Render(lbl)
    ' With BorderSize 2, the two outermost pixel rows and columns are red on every side, and the
    ' pixels at depth 2 stay white.
    AssertPixel(bmp, 0, 0, Color.Red)
    AssertPixel(bmp, 1, 12, Color.Red)
    AssertPixel(bmp, 198, 22, Color.Red)
    AssertPixel(bmp, 100, 23, Color.Red)
    AssertPixel(bmp, 2, 2, Color.White)
    AssertPixel(bmp, 197, 21, Color.White)
  End Sub

  <Fact>
  Public Sub Fixed3DDrawsBorderAndShadowEdges()
    Dim lbl As MwLabel = NewLabel()
    lbl.BorderStyle = BorderStyle.Fixed3D
    Dim bmp As Bitmap = Render(lbl)
    ' Top and left edges use BorderColor, while bottom and right edges use BorderShadowColor.
    AssertPixel(bmp, 100, 1, Color.Red)
    AssertPixel(bmp, 1, 12, Color.Red)
    AssertPixel(bmp, 100, 22, Color.Blue)
    AssertPixel(bmp, 198, 12, Color.Blue)
    AssertPixel(bmp, 100, 2, Color.White)
    AssertPixel(bmp, 197, 12, Color.White)
  End Sub

  <Fact>
  Public Sub AutoSizeFitsTextAndBorder()
    Dim lbl As MwLabel = NewLabel()
    lbl.Text = "Hello"
    lbl.BorderStyle = BorderStyle.FixedSingle
    lbl.AutoSize = True
    Dim sz As SizeF = lbl.CreateGraphics().MeasureString("Hello", lbl.Font)
    ' The expected width is text width plus 4 for two 2-pixel borders plus 8; the expected height
    ' adds 4 plus 4. CInt rounds, so a width of 31.6 becomes CInt(43.6), which is 44.
    Assert.Equal(CInt(sz.Width + 4 + 8), lbl.Width)
    Assert.Equal(CInt(sz.Height + 4 + 4), lbl.Height)

    Dim shortWidth As Integer = lbl.Width
    lbl.Text = "Hello World"
    Assert.True(lbl.Width > shortWidth)
  End Sub

  <Fact>
  Public Sub AutoSizeKeepsTextSizeWhenResized()
    Dim lbl As MwLabel = NewLabel()
    lbl.Text = "Hello World"
    lbl.AutoSize = True
    Dim fitted As Size = lbl.Size
    ' While AutoSize is on, setting Width or Height keeps the fitted size; once AutoSize is off,
    ' the new width sticks.
    lbl.Width = 400
    lbl.Height = 100
    Assert.Equal(fitted, lbl.Size)

    lbl.AutoSize = False
    lbl.Width = 400
    Assert.Equal(400, lbl.Width)
  End Sub

End Class
