' Stand-in for Elegant.Ui (the ribbon control library, which can't be had): the status bar with its areas and
' panes, built on System.Windows.Forms. Only what FTPSiteManager3 uses.
Imports System.Drawing
Imports WF = System.Windows.Forms

''' <summary>A bar along the bottom: the notifications area on the left, the controls area on the right.</summary>
Public Class StatusBar
    Inherits WF.Panel

    Public Sub New()
        SetStyle(WF.ControlStyles.ResizeRedraw, True)
        Dock = WF.DockStyle.Bottom
        Height = 22
    End Sub

    Public Property ControlsArea As StatusBarControlsArea
    Public Property NotificationsArea As StatusBarNotificationsArea
    Public Property IntegrateWithForm As Boolean = True

    Protected Overrides Sub OnPaint(e As WF.PaintEventArgs)
        MyBase.OnPaint(e)
        e.Graphics.DrawLine(SystemPens.ControlDark, 0, 0, Width, 0)
    End Sub
End Class

''' <summary>Puts its children side by side, each centred in its height; widens itself to fit them unless docked Fill.</summary>
Public MustInherit Class StatusBarRow
    Inherits WF.Panel

    Protected Overrides Sub OnLayout(e As WF.LayoutEventArgs)
        Dim x = Padding.Left
        For Each c As WF.Control In Controls
            If TypeOf c Is StatusBarRow Then c.SetBounds(x, 0, c.Width, Height) Else c.Location = New Point(x, (Height - c.Height) \ 2)
            x += c.Width + Padding.Right
        Next
        If Dock <> WF.DockStyle.Fill AndAlso Width <> x Then Width = x
    End Sub
End Class

Public Class StatusBarNotificationsArea
    Inherits StatusBarRow

    Public Sub New()
        Dock = WF.DockStyle.Fill
    End Sub
End Class

Public Class StatusBarControlsArea
    Inherits StatusBarRow

    Public Sub New()
        Dock = WF.DockStyle.Right
    End Sub
End Class

''' <summary>A pane showing its label, with a line at its right.</summary>
Public Class StatusBarPane
    Inherits StatusBarRow

    Public Sub New()
        SetStyle(WF.ControlStyles.ResizeRedraw, True)
        Padding = New WF.Padding(6, 0, 6, 0)
    End Sub

    Protected Overrides Sub OnPaint(e As WF.PaintEventArgs)
        MyBase.OnPaint(e)
        e.Graphics.DrawLine(SystemPens.ControlDark, Width - 1, 4, Width - 1, Height - 4)
    End Sub
End Class
