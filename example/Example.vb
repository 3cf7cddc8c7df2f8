Imports System.Drawing
Imports System.Windows.Forms

' Opens one window with MwLabels showing the text given as the first argument.
Module Example

  ''' <summary>
  ''' The labels are stacked 34 pixels apart. Their top coordinates are 10, 44 and 78 for the three
  ''' alignments, then 112, 146 and 180, so the last label's 26-pixel height ends at 206, inside the
  ''' 220-pixel client height.
  ''' </summary>
  Sub Main(ByVal args As String())
    Dim text As String = If(args.Length > 0, args(0), "Dratalin")
    Dim form As New Form()
    form.Text = "MwLabel"
    form.ClientSize = New Size(260, 220)
    Dim y As Integer = 10

    ' Only the Top row of ContentAlignment is used here, so these three labels differ only in
    ' horizontal text placement.
    For Each align As ContentAlignment In New ContentAlignment() {ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight}
      Dim lbl As New MwLabel()
      lbl.TextAlign = align
      y = Place(form, lbl, text, y)
    Next

    Dim fixedSingle As New MwLabel()
    fixedSingle.BorderStyle = BorderStyle.FixedSingle
    fixedSingle.BorderColor = Color.DarkBlue
    fixedSingle.BorderSize = 2
    y = Place(form, fixedSingle, text, y)

    Dim fixed3D As New MwLabel()
    fixed3D.BorderStyle = BorderStyle.Fixed3D
    fixed3D.BorderColor = Color.White
    fixed3D.BorderShadowColor = Color.DimGray
    fixed3D.BorderSize = 2
    y = Place(form, fixed3D, text, y)

    Dim auto As New MwLabel()
    auto.BorderStyle = BorderStyle.FixedSingle
    ' The returned position is discarded because nothing is placed below this label. AutoSize is
    ' switched on after Place has set 240 by 26 bounds, and the tests expect AutoSize to then
    ' replace that size with one fitted to the text.
    Place(form, auto, text, y)
    auto.BackColor = Color.LightYellow
    auto.AutoSize = True

    Application.Run(form)
  End Sub

  ''' <summary>
  ''' Place returns y plus the 26-pixel height plus an 8-pixel gap.
  ''' </summary>
  Private Function Place(ByVal form As Form, ByVal lbl As MwLabel, ByVal text As String, ByVal y As Integer) As Integer
    lbl.Text = text
    lbl.BackColor = Color.Gainsboro
    lbl.SetBounds(10, y, 240, 26)
    form.Controls.Add(lbl)
    Return y + 34
  End Function

End Module
