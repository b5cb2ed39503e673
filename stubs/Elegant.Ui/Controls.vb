' Stand-in for Elegant.Ui (the ribbon control library, which can't be had): the ribbon buttons, separator, label,
' text box and panel, built on System.Windows.Forms. Only what FTPSiteManager3 uses.
Imports System.Drawing
Imports WF = System.Windows.Forms

''' <summary>Base of the ribbon's own controls. They never take the focus, so clicking one leaves the lists' selection alone.</summary>
Public Class Control
    Inherits WF.Control

    Public Sub New()
        SetStyle(WF.ControlStyles.Selectable, False)
        SetStyle(WF.ControlStyles.SupportsTransparentBackColor Or WF.ControlStyles.OptimizedDoubleBuffer Or WF.ControlStyles.ResizeRedraw, True)
        TabStop = False
    End Sub

    Public Property Id As String
End Class

''' <summary>A ribbon button: its large image above its caption. A click raises Click, then the Command named CommandName.</summary>
Public Class Button
    Inherits Control

    Private _hot, _down As Boolean

    Public Property CommandName As String
    Public Property TextAlign As ContentAlignment = ContentAlignment.MiddleCenter
    ''' <summary>
    ''' This stub only holds the informativeness levels and never reads SmallImages: it always draws
    ''' the large image above the caption. In Elegant.Ui, the ribbon uses these levels to shrink a
    ''' button as it narrows, for example to its small image.
    ''' </summary>
    Public Property InformativenessFixedLevel As String
    Public Property InformativenessMinimumLevel As String
    Public ReadOnly Property LargeImages As New ControlImageSet()
    Public ReadOnly Property SmallImages As New ControlImageSet()
    Public ReadOnly Property ScreenTip As ScreenTipInfo

    Public Sub New()
        ScreenTip = New ScreenTipInfo(Me)
    End Sub

    Protected Overrides ReadOnly Property DefaultSize As Size
        Get
            Return New Size(75, 23)
        End Get
    End Property

    Protected Overridable ReadOnly Property Lit As Boolean
        Get
            Return _down
        End Get
    End Property

    ''' <summary>Long captions go on two lines, split at the space nearest the middle.</summary>
    Private Function Caption() As String
        Dim t = If(Text, "")
        If t.Length < 12 OrElse t.Contains(vbLf) OrElse LargeImages.Find() Is Nothing Then Return t
        Dim best = -1
        For i = 0 To t.Length - 1
            If t(i) = " "c AndAlso (best < 0 OrElse Math.Abs(i - t.Length \ 2) < Math.Abs(best - t.Length \ 2)) Then best = i
        Next
        Return If(best < 0, t, t.Substring(0, best) & vbLf & t.Substring(best + 1))
    End Function

    Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
        Dim img = LargeImages.Find()
        Dim t = WF.TextRenderer.MeasureText(Caption(), Font)
        Return New Size(Math.Max(If(img Is Nothing, 0, 32) + 12, t.Width + 10), Height)
    End Function

    Protected Overrides Sub OnPaint(e As WF.PaintEventArgs)
        Dim g = e.Graphics
        Dim box As New Rectangle(0, 0, Width - 1, Height - 1)
        Dim img = LargeImages.Find()
        Dim hot = Lit OrElse (Enabled AndAlso _hot)
        If hot Then
            Using b As New SolidBrush(If(Lit, Color.FromArgb(255, 214, 140), Color.FromArgb(255, 240, 200)))
                g.FillRectangle(b, box)
            End Using
        End If
        If img Is Nothing OrElse hot Then g.DrawRectangle(SystemPens.ControlDark, box)
        Dim textBox = ClientRectangle
        Dim flags = WF.TextFormatFlags.HorizontalCenter Or WF.TextFormatFlags.VerticalCenter
        If img IsNot Nothing Then
            Dim x = (Width - 32) \ 2
            If Enabled Then
                g.DrawImage(img, New Rectangle(x, 4, 32, 32))
            Else
                Using small As New Bitmap(img, 32, 32)
                    WF.ControlPaint.DrawImageDisabled(g, small, x, 4, BackColor)
                End Using
            End If
            textBox = New Rectangle(0, 38, Width, Height - 38)
            flags = WF.TextFormatFlags.HorizontalCenter Or WF.TextFormatFlags.Top
        End If
        WF.TextRenderer.DrawText(g, Caption(), Font, textBox, If(Enabled, ForeColor, SystemColors.GrayText), flags)
    End Sub

    Protected Overrides Sub OnClick(e As EventArgs)
        MyBase.OnClick(e)
        Command.Execute(CommandName, Me)
    End Sub

    Protected Overrides Sub OnTextChanged(e As EventArgs)
        MyBase.OnTextChanged(e)
        If Parent IsNot Nothing Then Parent.PerformLayout()
        Invalidate()
    End Sub

    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
        MyBase.OnEnabledChanged(e)
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        _hot = True : Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        _hot = False : _down = False : Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(e As WF.MouseEventArgs)
        If e.Button = WF.MouseButtons.Left Then _down = True : Invalidate()
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As WF.MouseEventArgs)
        _down = False : Invalidate()
        MyBase.OnMouseUp(e)
    End Sub
End Class

''' <summary>A button that stays down: a click flips Pressed. PressedChanged is raised only when Pressed really changes.</summary>
Public Class ToggleButton
    Inherits Button

    Private _pressed As Boolean

    Public Event PressedChanged As EventHandler

    Public Property Pressed As Boolean
        Get
            Return _pressed
        End Get
        Set(value As Boolean)
            If value = _pressed Then Return
            _pressed = value
            Invalidate()
            RaiseEvent PressedChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Protected Overrides ReadOnly Property Lit As Boolean
        Get
            Return _pressed OrElse MyBase.Lit
        End Get
    End Property

    Protected Overrides Sub OnClick(e As EventArgs)
        Pressed = Not Pressed
        MyBase.OnClick(e)
    End Sub
End Class

''' <summary>A thin vertical line between ribbon buttons.</summary>
Public Class Separator
    Inherits Control

    Protected Overrides Sub OnPaint(e As WF.PaintEventArgs)
        e.Graphics.DrawLine(SystemPens.ControlDark, Width \ 2, 4, Width \ 2, Height - 4)
    End Sub
End Class

Public Class Label
    Inherits WF.Label

    Public Sub New()
        AutoSize = True
    End Sub
End Class

Public Class TextBox
    Inherits WF.TextBox

    Public Sub New()
        ScreenTip = New ScreenTipInfo(Me)
    End Sub

    Public Property CommandName As String
    Public Property Id As String
    Public ReadOnly Property ScreenTip As ScreenTipInfo

    Public Property TextEditorWidth As Integer
        Get
            Return Width
        End Get
        Set(value As Integer)
            Width = value
        End Set
    End Property
End Class

Public Class Panel
    Inherits WF.Panel
End Class

''' <summary>An image for one state ("Normal", "Default") of a button.</summary>
Public Class ControlImage
    Public Sub New(state As String, image As Image)
        Me.State = state
        Me.Image = image
    End Sub

    Public ReadOnly Property State As String
    Public ReadOnly Property Image As Image
End Class

Public Class ControlImageSet
    Public ReadOnly Property Images As New List(Of ControlImage)()

    ''' <summary>The "Normal" image, else the "Default" one, else any; Nothing when there is none.</summary>
    Friend Function Find() As Image
        For Each state In {"Normal", "Default"}
            For Each i In Images
                If i.State = state AndAlso i.Image IsNot Nothing Then Return i.Image
            Next
        Next
        Return Images.Select(Function(i) i.Image).FirstOrDefault(Function(i) i IsNot Nothing)
    End Function
End Class

''' <summary>A control's screen tip: shown on hover as a tool tip with Caption as its title.</summary>
Public Class ScreenTipInfo
    Private ReadOnly _owner As WF.Control
    Private _tip As WF.ToolTip
    Private _caption, _text As String

    Friend Sub New(owner As WF.Control)
        _owner = owner
    End Sub

    Public Property Caption As String
        Get
            Return _caption
        End Get
        Set(value As String)
            _caption = value
            Apply()
        End Set
    End Property

    Public Property Text As String
        Get
            Return _text
        End Get
        Set(value As String)
            _text = value
            Apply()
        End Set
    End Property

    Private Sub Apply()
        If _tip Is Nothing Then _tip = New WF.ToolTip() With {.ShowAlways = True}
        _tip.ToolTipTitle = If(_caption, "")
        _tip.SetToolTip(_owner, If(String.IsNullOrEmpty(_text), _caption, _text))
    End Sub
End Class
