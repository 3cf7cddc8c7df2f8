' Implements a label control that paints its own border, background and text instead of relying on
' a built-in label. OnPaint draws an optional single or 3D border, shrinks the drawing area to fit
' inside it, then places the text by the nine ContentAlignment values using sizes measured with
' GetLabelSize. When AutoSize is on, SizeControl sets Height and Width from the measured text plus
' border and padding. Text, Font, border and AutoSize changes call SizeControl first if AutoSize
' is on, then Invalidate, so the next paint uses the new size.
Option Explicit On

Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms

Public Enum MwBorderStyle
  None
  FixedSingle
  Fixed3D
  Underline
End Enum

Public Class MwLabel
  Inherits System.Windows.Forms.Control

  '** Private vars
  Private components As System.ComponentModel.IContainer

  Private m_TextAlign As Drawing.ContentAlignment = Drawing.ContentAlignment.TopLeft
  ''' <summary>
  ''' Only FixedSingle and Fixed3D draw a border; None leaves the whole client area for background
  ''' and text.
  ''' </summary>
  Private m_BorderStyle As System.Windows.Forms.BorderStyle = System.Windows.Forms.BorderStyle.None
  Private m_BorderColor As Color = Color.Black
  Private m_BorderShadowColor As Color = Color.LightGray
  ''' <summary>
  ''' Border thickness in pixels. It sets the frame width for FixedSingle and the band width for
  ''' Fixed3D, and SizeControl adds it twice to each dimension.
  ''' </summary>
  Private m_BorderSize As Short = 1
  Private m_AutoSize As Boolean = False
  Private m_MinLimit As Double = 0
  Private m_MaxLimit As Double = 0
  Private m_Tag As Object = ""
  '** End Private vars

  '** Constructor
  Public Sub New()
    InitializeComponent()
  End Sub

  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    ' The base class is disposed after the owned container, whatever the value of disposing.
    MyBase.Dispose(disposing)
  End Sub

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    components = New System.ComponentModel.Container
  End Sub

  ''' <summary>
  ''' With AutoSize on, the control is resized before the repaint is requested, so the new text is
  ''' drawn at the new size.
  ''' </summary>
  Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
    If m_AutoSize Then
      SizeControl()
    End If
    Invalidate()
    MyBase.OnTextChanged(e)
  End Sub

  '** For text alignment
  Protected Overloads Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
    ' rect shrinks as borders are drawn, so later fills stay inside the frame.
    Dim rect As Rectangle = ClientRectangle
    Dim g As Graphics = e.Graphics
    Dim brush As SolidBrush

    '** Do border first then space for it
    If m_BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle Then
      brush = New SolidBrush(m_BorderColor)
      g.FillRectangle(brush, rect)
      brush.Dispose()
      rect.Inflate(-m_BorderSize, -m_BorderSize)
    End If

    '** Background for the control and drawn text
    brush = New SolidBrush(BackColor)
    g.FillRectangle(brush, rect)
    brush.Dispose()

    '** Do space for 3D border
    Dim rectRun As Rectangle = New Rectangle(rect.X + 2, rect.Y + 2, rect.Width - 2, rect.Height - 2)

    If m_BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D Then
      brush = New SolidBrush(m_BorderColor)
      ' For Fixed3D, rect is still at the origin, so the width and height arguments give
      ' full-length bands along the top and left.
      g.FillRectangle(brush, rect.Left, rect.Top, rect.Right, rect.Top + m_BorderSize)
      g.FillRectangle(brush, rect.Left, rect.Top, rect.Left + m_BorderSize, rect.Bottom)
      brush.Dispose()

      brush = New SolidBrush(m_BorderShadowColor)
      ' The shadow bands along the bottom and right reach past the control edge, and the paint
      ' surface clips that part.
      g.FillRectangle(brush, rect.Left, rect.Bottom - m_BorderSize, rect.Right, rect.Bottom)
      g.FillRectangle(brush, rect.Right - m_BorderSize, rect.Top + m_BorderSize, rect.Right, rect.Bottom)
      brush.Dispose()
      ' The text area is inset by the border size inside the 2-pixel padding.
      rectRun.Inflate(-m_BorderSize, -m_BorderSize)
    End If

    brush = New SolidBrush(ForeColor)

    ' Middle and bottom alignments move the text down within the text area.
    Select Case m_TextAlign
      Case Drawing.ContentAlignment.MiddleLeft, Drawing.ContentAlignment.MiddleCenter, Drawing.ContentAlignment.MiddleRight
        ' Centres the text vertically. With a text area 18 high and text 14 high, Y moves down by
        ' 2; the Single result is converted to a whole pixel.
        rectRun.Y += (rectRun.Height - GetLabelSize(g, Text, Me.Font).Height) / 2
      Case Drawing.ContentAlignment.BottomLeft, Drawing.ContentAlignment.BottomCenter, Drawing.ContentAlignment.BottomRight
        ' Places the bottom of the measured text at the bottom of the text area.
        rectRun.Y += rectRun.Height - GetLabelSize(g, Text, Me.Font).Height
    End Select

    ' The horizontal position is chosen separately from the vertical offset above, so each of the
    ' nine alignments maps to one draw call.
    Select Case m_TextAlign
      Case Drawing.ContentAlignment.TopLeft, Drawing.ContentAlignment.MiddleLeft, Drawing.ContentAlignment.BottomLeft
        DrawStringLeft(g, brush, rectRun, Text, Me.Font)
      Case Drawing.ContentAlignment.TopCenter, Drawing.ContentAlignment.MiddleCenter, Drawing.ContentAlignment.BottomCenter
        DrawStringCenter(g, brush, rectRun, Text, Me.Font)
      Case Drawing.ContentAlignment.TopRight, Drawing.ContentAlignment.MiddleRight, Drawing.ContentAlignment.BottomRight
        DrawStringRight(g, brush, rectRun, Text, Me.Font)
    End Select

    brush.Dispose()
    ' The base call raises Paint after the custom drawing, so handlers draw on top of it.
    MyBase.OnPaint(e)
  End Sub

  ''' <summary>
  ''' With AutoSize on, the base OnResize is skipped, so Resize handlers are not raised. SizeControl
  ''' sets Height and then Width; each change re-enters here until the computed size equals the
  ''' current one and the bounds stop changing.
  ''' </summary>
  Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
    '** Autosize: Do not allow resizing from the face of the control
    If m_AutoSize Then
      SizeControl()
    Else
      MyBase.OnResize(e)
    End If

    Invalidate()
  End Sub

  Public Property TextAlign() As Drawing.ContentAlignment
    Get
      Return m_TextAlign
    End Get
    Set(ByVal Value As Drawing.ContentAlignment)
      m_TextAlign = Value
      Invalidate()
    End Set
  End Property

  Public Property BorderStyle() As System.Windows.Forms.BorderStyle
    Get
      Return m_BorderStyle
    End Get
    Set(ByVal Value As System.Windows.Forms.BorderStyle)
      m_BorderStyle = Value
      ' The border style decides whether SizeControl adds border thickness, so the size is
      ' recomputed.
      If m_AutoSize Then SizeControl()
      Invalidate()
    End Set
  End Property

  Public Property BorderColor() As Color
    Get
      Return m_BorderColor
    End Get
    Set(ByVal Value As Color)
      m_BorderColor = Value
      Invalidate()
    End Set
  End Property

  Public Property BorderShadowColor() As Color
    Get
      Return m_BorderShadowColor
    End Get
    Set(ByVal Value As Color)
      m_BorderShadowColor = Value
      Invalidate()
    End Set
  End Property

  Public Property BorderSize() As Short
    Get
      Return m_BorderSize
    End Get
    Set(ByVal Value As Short)
      m_BorderSize = Value
      If m_AutoSize Then
        SizeControl()
      End If
      Invalidate()
    End Set
  End Property

  Public Property AutoSize() As Boolean
    Get
      Return m_AutoSize
    End Get
    Set(ByVal Value As Boolean)
      m_AutoSize = Value
      ' Turning AutoSize off keeps the current size and does not restore the earlier one.
      If m_AutoSize = True Then SizeControl()
      Invalidate()
    End Set
  End Property

  Public Property Tag() As Object
    Get
      Return m_Tag
    End Get
    Set(ByVal Value As Object)
      m_Tag = Value
    End Set
  End Property

  Public Property MaxLimit() As Double
    Get
      Return m_MaxLimit
    End Get
    Set(ByVal Value As Double)
      m_MaxLimit = Value
    End Set
  End Property

  Public Property MinLimit() As Double
    Get
      Return m_MinLimit
    End Get
    Set(ByVal Value As Double)
      m_MinLimit = Value
    End Set
  End Property

  Public Overrides Property Font() As Drawing.Font
    Get
      Return MyBase.Font
    End Get
    Set(ByVal Value As Drawing.Font)
      MyBase.Font = Value
      If m_AutoSize Then
        SizeControl()
      End If
      Invalidate()
    End Set
  End Property

  '************************************************************************
  Protected Sub SizeControl()
    ' ***************************************************************
    ' * Purpose: Size control based on text and border size
    ' ***************************************************************
    Dim g As Graphics = CreateGraphics()
    ' No paint Graphics is available here, so a temporary one from CreateGraphics is used for
    ' measuring and disposed at once.
    Dim sz As SizeF = GetLabelSize(g, Text, Font)
    g.Dispose()

    '** Add in border size
    If m_BorderStyle <> System.Windows.Forms.BorderStyle.None Then
      sz.Height += 2 * m_BorderSize
      sz.Width += 2 * m_BorderSize
    End If

    ' Adds 4 pixels of vertical and 8 of horizontal padding. For example, text measuring 60x13
    ' with a FixedSingle border of 1 becomes 62x15, giving Height 19 and Width 70.
    Height = sz.Height + 4
    Width = sz.Width + 8
  End Sub

  ''' <summary>
  ''' Uses MeasureString with the default format, which returns a slightly padded size. Every
  ''' alignment and sizing calculation depends on this value.
  ''' </summary>
  Protected Function GetLabelSize(ByVal g As Graphics, ByVal str As String, ByVal font As Font) As SizeF
    '********************************************************************************
    '* Purpose: Returns the size of str drawn in font
    '********************************************************************************
    Return g.MeasureString(str, font)
  End Function

  '************************************************************************
  Protected Sub DrawStringLeft(ByVal g As Graphics, ByVal brush As SolidBrush, ByVal rect As Rectangle, ByVal str As String, ByVal font As Font)
    ' ***************************************************************
    ' * Purpose: Draw string anchored left, top
    ' ***************************************************************
    g.DrawString(str, font, brush, rect.X, rect.Y)
  End Sub

  ''' <summary>
  ''' Right-aligns by placing the end of the measured width at the right edge. With X 2, width 98
  ''' and text 40 wide, x is 60, so the text ends at 100.
  ''' </summary>
  Protected Sub DrawStringRight(ByVal g As Graphics, ByVal brush As SolidBrush, ByVal rect As Rectangle, ByVal str As String, ByVal font As Font)
    ' ***************************************************************
    ' * Purpose: Draw string anchored right, top
    ' ***************************************************************
    Dim x As Single = rect.X + (rect.Width - GetLabelSize(g, str, font).Width)
    g.DrawString(str, font, brush, x, rect.Y)
  End Sub

  ''' <summary>
  ''' Centres with the same arithmetic at half the free space: (98 - 40) / 2 = 29, so x is 31.
  ''' </summary>
  Protected Sub DrawStringCenter(ByVal g As Graphics, ByVal brush As SolidBrush, ByVal rect As Rectangle, ByVal str As String, ByVal font As Font)
    ' ***************************************************************
    ' * Purpose: Draw string anchored center, top
    ' ***************************************************************
    Dim x As Single = rect.X + (rect.Width - GetLabelSize(g, str, font).Width) / 2
    g.DrawString(str, font, brush, x, rect.Y)
  End Sub

End Class
