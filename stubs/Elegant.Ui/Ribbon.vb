' Stand-in for Elegant.Ui (the ribbon control library, which can't be had): the ribbon, its tab pages and groups,
' built on System.Windows.Forms. Only what FTPSiteManager3 uses.
Imports System.ComponentModel
Imports System.Drawing
Imports WF = System.Windows.Forms

''' <summary>
''' A row of tabs (after a File button, captioned with Text, that opens the BackstageView) over the current tab page. Only the current
''' page is a child control.
''' </summary>
Public Class Ribbon
    Inherits WF.Control
    Implements ISupportInitialize

    Private Const TabRowHeight As Integer = 24
    Private Const FileButtonWidth As Integer = 54
    Friend Shared ReadOnly Accent As Color = Color.FromArgb(43, 87, 154)
    Friend Shared ReadOnly PageColor As Color = Color.FromArgb(248, 249, 250)
    Private _current As RibbonTabPage

    Public Event CurrentTabPageChanged As EventHandler

    Public Sub New()
        SetStyle(WF.ControlStyles.Selectable, False)
        SetStyle(WF.ControlStyles.OptimizedDoubleBuffer Or WF.ControlStyles.ResizeRedraw, True)
        TabPages = New RibbonTabPageCollection(Me)
        Dock = WF.DockStyle.Top
        Height = TabRowHeight + RibbonGroup.GroupHeight + 1
    End Sub

    Public Property AllowRibbonContextMenu As Boolean = True
    Public Property ApplicationButtonKeyTip As String
    Public Property ApplicationButtonStyle As RibbonApplicationButtonStyle
    Public Property BackstageView As BackstageView
    ''' <summary>Kept only: the ribbon itself executes no command.</summary>
    Public Property CommandName As String
    Public Property Id As String
    Public Property QuickAccessToolbarCustomizationDialogEnabled As Boolean = True
    Public Property QuickAccessToolbarCustomizationEnabled As Boolean = True
    Public Property QuickAccessToolbarDropDownVisible As Boolean = True
    Public ReadOnly Property FrequentlyAddedToQuickAccessToolbarControls As New List(Of Control)()
    Public ReadOnly Property TabPages As RibbonTabPageCollection

    ''' <summary>May be set before the page is in TabPages; it is shown once it is.</summary>
    Public Property CurrentTabPage As RibbonTabPage
        Get
            Return _current
        End Get
        Set(value As RibbonTabPage)
            If value Is _current Then Return
            _current = value
            ShowCurrent()
            RaiseEvent CurrentTabPageChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Friend Sub ShowCurrent()
        For Each page In Controls.OfType(Of RibbonTabPage)().ToList()
            If page IsNot _current Then Controls.Remove(page)
        Next
        If _current IsNot Nothing AndAlso TabPages.Contains(_current) AndAlso _current.Parent IsNot Me Then Controls.Add(_current)
        PerformLayout()
        Invalidate()
    End Sub

    ''' <summary>Element 0 is the File button, then one per tab page.</summary>
    Private Function TabBounds() As List(Of Rectangle)
        Dim r As New List(Of Rectangle) From {New Rectangle(0, 0, FileButtonWidth, TabRowHeight)}
        Dim x = FileButtonWidth + 4
        For Each page In TabPages
            Dim w = WF.TextRenderer.MeasureText(If(page.Text, ""), Font).Width + 18
            r.Add(New Rectangle(x, 2, w, TabRowHeight - 2))
            x += w
        Next
        Return r
    End Function

    Protected Overrides Sub OnLayout(e As WF.LayoutEventArgs)
        If _current IsNot Nothing AndAlso _current.Parent Is Me Then
            _current.SetBounds(0, TabRowHeight, Width, Math.Max(0, Height - TabRowHeight - 1))
        End If
    End Sub

    Protected Overrides Sub OnPaint(e As WF.PaintEventArgs)
        Dim g = e.Graphics
        Dim r = TabBounds()
        Dim centre = WF.TextFormatFlags.HorizontalCenter Or WF.TextFormatFlags.VerticalCenter
        Using b As New SolidBrush(Accent)
            g.FillRectangle(b, r(0))
        End Using
        WF.TextRenderer.DrawText(g, If(String.IsNullOrEmpty(Text), "File", Text), Font, r(0), Color.White, centre)
        g.DrawLine(SystemPens.ControlDark, 0, TabRowHeight - 1, Width, TabRowHeight - 1)
        g.DrawLine(SystemPens.ControlDark, 0, Height - 1, Width, Height - 1)
        For i = 0 To TabPages.Count - 1
            Dim t = r(i + 1)
            If TabPages(i) Is _current Then
                Using b As New SolidBrush(PageColor)
                    g.FillRectangle(b, t)
                End Using
                g.DrawLines(SystemPens.ControlDark, {New Point(t.Left, t.Bottom), New Point(t.Left, t.Top), New Point(t.Right, t.Top), New Point(t.Right, t.Bottom)})
            End If
            WF.TextRenderer.DrawText(g, TabPages(i).Text, Font, t, If(Enabled AndAlso TabPages(i).Enabled, ForeColor, SystemColors.GrayText), centre)
        Next
    End Sub

    Protected Overrides Sub OnMouseDown(e As WF.MouseEventArgs)
        MyBase.OnMouseDown(e)
        If e.Button <> WF.MouseButtons.Left Then Return
        Dim r = TabBounds()
        If r(0).Contains(e.Location) Then
            If BackstageView Is Nothing Then Return
            If BackstageView.Visible Then
                BackstageView.Hide()
            Else
                BackstageView.Show()
                BackstageView.BringToFront()
            End If
            Return
        End If
        For i = 0 To TabPages.Count - 1
            If r(i + 1).Contains(e.Location) AndAlso TabPages(i).Enabled Then
                If BackstageView IsNot Nothing Then BackstageView.Hide()
                CurrentTabPage = TabPages(i)
            End If
        Next
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
        ShowCurrent()
    End Sub
End Class

Public Class RibbonTabPageCollection
    Inherits System.Collections.ObjectModel.Collection(Of RibbonTabPage)

    Private ReadOnly _ribbon As Ribbon

    Friend Sub New(ribbon As Ribbon)
        _ribbon = ribbon
    End Sub

    Public Sub AddRange(pages As RibbonTabPage())
        For Each p In pages
            Add(p)
        Next
    End Sub

    Protected Overrides Sub InsertItem(index As Integer, item As RibbonTabPage)
        MyBase.InsertItem(index, item)
        item.Owner = _ribbon
        AddHandler item.TextChanged, Sub() _ribbon.Invalidate()
        If _ribbon.CurrentTabPage Is Nothing Then _ribbon.CurrentTabPage = item Else _ribbon.ShowCurrent()
    End Sub
End Class

''' <summary>One tab of the ribbon: its groups side by side, in the order they were added.</summary>
Public Class RibbonTabPage
    Inherits WF.Panel
    Implements ISupportInitialize

    Public Sub New()
        BackColor = Ribbon.PageColor
    End Sub

    Public Property KeyTip As String
    Friend Owner As Ribbon

    ''' <summary>Showing a page (Visible = True) makes it the ribbon's current page.</summary>
    Public Shadows Property Visible As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(value As Boolean)
            MyBase.Visible = value
            If value AndAlso Owner IsNot Nothing Then Owner.CurrentTabPage = Me
        End Set
    End Property

    Protected Overrides Sub OnLayout(e As WF.LayoutEventArgs)
        Dim x = 2
        For Each c As WF.Control In Controls
            Dim w = If(TypeOf c Is RibbonGroup, c.GetPreferredSize(Size.Empty).Width, c.Width)
            c.SetBounds(x, 0, w, Height)
            x += w
        Next
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
End Class

''' <summary>A group of a tab page: its controls left to right, its caption at the bottom, a line at its right.</summary>
Public Class RibbonGroup
    Inherits WF.Panel
    Implements ISupportInitialize

    Friend Const ButtonHeight As Integer = 70
    Friend Const GroupHeight As Integer = ButtonHeight + 24

    Public Sub New()
        SetStyle(WF.ControlStyles.ResizeRedraw, True)
        Size = New Size(100, GroupHeight)
    End Sub

    Private Shared Function ChildWidth(c As WF.Control) As Integer
        If TypeOf c Is Separator Then Return 6
        If TypeOf c Is Button Then Return c.GetPreferredSize(Size.Empty).Width
        Return c.Width
    End Function

    Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
        Dim x = 4
        For Each c As WF.Control In Controls
            x += ChildWidth(c) + 2
        Next
        Return New Size(Math.Max(x + 4, WF.TextRenderer.MeasureText(If(Text, ""), Font).Width + 16), GroupHeight)
    End Function

    Protected Overrides Sub OnLayout(e As WF.LayoutEventArgs)
        Dim x = 4
        For Each c As WF.Control In Controls
            Dim w = ChildWidth(c)
            c.SetBounds(x, 2, w, If(TypeOf c Is Control, ButtonHeight, Math.Min(c.Height, ButtonHeight)))
            x += w + 2
        Next
        If TypeOf Parent Is RibbonTabPage AndAlso GetPreferredSize(Size.Empty).Width <> Width Then Parent.PerformLayout()
    End Sub

    Protected Overrides Sub OnTextChanged(e As EventArgs)
        MyBase.OnTextChanged(e)
        If Parent IsNot Nothing Then Parent.PerformLayout()
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As WF.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim caption As New Rectangle(0, Height - 22, Width - 1, 20)
        WF.TextRenderer.DrawText(e.Graphics, Text, Font, caption, SystemColors.GrayText,
                                 WF.TextFormatFlags.HorizontalCenter Or WF.TextFormatFlags.VerticalCenter)
        e.Graphics.DrawLine(SystemPens.ControlDark, Width - 1, 4, Width - 1, Height - 4)
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
End Class
