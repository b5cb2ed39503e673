' Stand-in for Elegant.Ui (the ribbon control library, which can't be had): the backstage view the File button
' opens, and the tab control used in it, built on System.Windows.Forms. Only what FTPSiteManager3 uses.
Imports System.ComponentModel
Imports System.Drawing
Imports WF = System.Windows.Forms

''' <summary>
''' Hidden until the ribbon's File button shows it. A navigation bar on the left lists its Items under a back
''' arrow that hides it again; the current page fills the rest.
''' </summary>
Public Class BackstageView
    Inherits WF.Control
    Implements ISupportInitialize

    Private Const BackHeight As Integer = 40
    Private Const ItemHeight As Integer = 34
    Private _current As BackstageViewPage

    Public Sub New()
        SetStyle(WF.ControlStyles.Selectable, False)
        SetStyle(WF.ControlStyles.OptimizedDoubleBuffer Or WF.ControlStyles.ResizeRedraw, True)
        BackColor = Color.White
        Dock = WF.DockStyle.Fill
        Visible = False
    End Sub

    Public Property Id As String
    Public Property NavigationBarMaximumWidth As Integer = 150
    Public Property NavigationBarMinimumWidth As Integer = 150
    Public Property Style As BackstageViewStyle

    Public ReadOnly Property Items As WF.Control.ControlCollection
        Get
            Return Controls
        End Get
    End Property

    ''' <summary>May be set before the page is in Items; it is shown once it is.</summary>
    Public Property CurrentPage As BackstageViewPage
        Get
            Return _current
        End Get
        Set(value As BackstageViewPage)
            _current = value
            ShowCurrent()
        End Set
    End Property

    Private Sub ShowCurrent()
        For Each c As WF.Control In Controls
            c.Visible = c Is _current
        Next
        PerformLayout()
        Invalidate()
    End Sub

    Private Function ItemBounds(i As Integer) As Rectangle
        Return New Rectangle(0, BackHeight + 8 + i * ItemHeight, NavigationBarMaximumWidth, ItemHeight)
    End Function

    Protected Overrides Sub OnControlAdded(e As WF.ControlEventArgs)
        MyBase.OnControlAdded(e)
        If _current Is Nothing Then _current = TryCast(e.Control, BackstageViewPage)
        AddHandler e.Control.TextChanged, Sub() Invalidate()
        ShowCurrent()
    End Sub

    Protected Overrides Sub OnLayout(e As WF.LayoutEventArgs)
        If _current IsNot Nothing Then
            _current.SetBounds(NavigationBarMaximumWidth, 0, Math.Max(0, Width - NavigationBarMaximumWidth), Height)
        End If
    End Sub

    Protected Overrides Sub OnPaint(e As WF.PaintEventArgs)
        Dim g = e.Graphics
        Using b As New SolidBrush(Ribbon.Accent)
            g.FillRectangle(b, 0, 0, NavigationBarMaximumWidth, Height)
        End Using
        ' The back arrow.
        Dim y = BackHeight \ 2
        g.FillPolygon(Brushes.White, {New Point(14, y), New Point(24, y - 8), New Point(24, y + 8)})
        g.FillRectangle(Brushes.White, 24, y - 2, 12, 5)
        For i = 0 To Controls.Count - 1
            Dim r = ItemBounds(i)
            If TypeOf Controls(i) Is BackstageViewSeparator Then
                g.DrawLine(Pens.White, r.Left + 10, r.Top + r.Height \ 2, r.Right - 10, r.Top + r.Height \ 2)
                Continue For
            End If
            If Controls(i) Is _current Then
                Using b As New SolidBrush(Color.FromArgb(25, 60, 115))
                    g.FillRectangle(b, r)
                End Using
            End If
            WF.TextRenderer.DrawText(g, Controls(i).Text, Font, New Rectangle(r.Left + 16, r.Top, r.Width - 16, r.Height), Color.White,
                                     WF.TextFormatFlags.VerticalCenter Or WF.TextFormatFlags.Left)
        Next
    End Sub

    Protected Overrides Sub OnMouseDown(e As WF.MouseEventArgs)
        MyBase.OnMouseDown(e)
        If e.Button <> WF.MouseButtons.Left OrElse e.X >= NavigationBarMaximumWidth Then Return
        If e.Y < BackHeight Then
            Hide()
            Return
        End If
        For i = 0 To Controls.Count - 1
            If ItemBounds(i).Contains(e.Location) AndAlso TypeOf Controls(i) Is BackstageViewPage Then CurrentPage = CType(Controls(i), BackstageViewPage)
        Next
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
End Class

''' <summary>A page of the backstage view; its Text is its entry in the navigation bar.</summary>
Public Class BackstageViewPage
    Inherits WF.Panel
End Class

Public Class BackstageViewSeparator
    Inherits WF.Control

    Public Property Id As String
End Class

''' <summary>A WinForms tab control whose selected page may be named before it is added.</summary>
Public Class TabControl
    Inherits WF.TabControl
    Implements ISupportInitialize

    Private _pending, _raised As TabPage

    Public Event SelectedTabPageChanged As EventHandler(Of TabPageChangedEventArgs)

    Public Property TabImageDisplayMode As TabImageDisplayMode
    Public Property TabMeasureMode As TabMeasureMode

    Public Property SelectedTabPage As TabPage
        Get
            Return If(_pending, TryCast(SelectedTab, TabPage))
        End Get
        Set(value As TabPage)
            If value IsNot Nothing AndAlso TabPages.Contains(value) Then
                _pending = Nothing
                SelectedTab = value
            Else
                _pending = value
            End If
        End Set
    End Property

    Protected Overrides Sub OnControlAdded(e As WF.ControlEventArgs)
        MyBase.OnControlAdded(e)
        If e.Control Is _pending Then SelectedTabPage = _pending
        RaiseIfChanged()
    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
        MyBase.OnSelectedIndexChanged(e)
        RaiseIfChanged()
    End Sub

    ''' <summary>SelectedTabPageChanged, once per real change of the selected page (also the first one).</summary>
    Private Sub RaiseIfChanged()
        If _pending IsNot Nothing OrElse SelectedTab Is _raised Then Return
        _raised = TryCast(SelectedTab, TabPage)
        RaiseEvent SelectedTabPageChanged(Me, New TabPageChangedEventArgs())
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
End Class

Public Class TabPage
    Inherits WF.TabPage

    Public Property ActiveControl As WF.Control
    Public Property KeyTip As String
End Class

Public Class TabPageChangedEventArgs
    Inherits EventArgs
End Class
