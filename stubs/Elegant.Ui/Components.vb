' Stand-in for Elegant.Ui (the ribbon control library, which can't be had): commands, the message box, the
' components that draw nothing of their own, and the enums, built on System.Windows.Forms. Only what
' FTPSiteManager3 uses.
Imports System.ComponentModel
Imports System.Drawing
Imports WF = System.Windows.Forms

''' <summary>A named command. A button whose CommandName is this name raises Executed when clicked.</summary>
Public Class Command
    Private Shared ReadOnly _byName As New Dictionary(Of String, Command)()
    Private ReadOnly _name As String

    Public Event Executed As EventHandler

    Public Sub New(name As String)
        _name = name
        SyncLock _byName
            _byName(name) = Me
        End SyncLock
    End Sub

    ''' <summary>While False, Executed is not raised.</summary>
    Public Property Enabled As Boolean = True

    ''' <summary>Looked up when the button is clicked, since buttons name their command before it exists.</summary>
    Friend Shared Sub Execute(name As String, sender As Object)
        If String.IsNullOrEmpty(name) Then Return
        Dim c As Command = Nothing
        SyncLock _byName
            If Not _byName.TryGetValue(name, c) Then Return
        End SyncLock
        If c.Enabled Then c.OnExecuted(sender)
    End Sub

    Private Sub OnExecuted(sender As Object)
        RaiseEvent Executed(sender, EventArgs.Empty)
    End Sub
End Class

''' <summary>Shows a WinForms message box and returns its result.</summary>
Public NotInheritable Class MessageBox
    Private Sub New()
    End Sub

    Public Shared Function Show(owner As WF.IWin32Window, text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As WF.DialogResult
        Return WF.MessageBox.Show(owner, text, caption, CType(buttons, WF.MessageBoxButtons), CType(icon, WF.MessageBoxIcon))
    End Function
End Class

''' <summary>Values as in System.Windows.Forms.MessageBoxButtons.</summary>
Public Enum MessageBoxButtons
    OK = 0
End Enum

''' <summary>Values as in System.Windows.Forms.MessageBoxIcon.</summary>
Public Enum MessageBoxIcon
    Exclamation = 48
End Enum

''' <summary>Themes: the stand-in draws in one plain look, so loading one changes nothing.</summary>
Public NotInheritable Class SkinManager
    Private Sub New()
    End Sub

    Public Shared Sub LoadEmbeddedTheme(theme As EmbeddedTheme, product As Product)
    End Sub
End Class

''' <summary>Holds the key the program sets; the stand-in has nothing to unlock with it.</summary>
Public NotInheritable Class RibbonLicenser
    Private Sub New()
    End Sub

    Public Shared Property LicenseKey As String
End Class

''' <summary>Screen tips for other controls: each is shown on hover as a tool tip.</summary>
Public Class ScreenTip
    Inherits Component

    Private ReadOnly _tips As New Dictionary(Of WF.Control, ScreenTipInfo)()

    Public Sub New(container As IContainer)
        container.Add(Me)
    End Sub

    Public Function GetScreenTip(control As WF.Control) As ScreenTipInfo
        If Not _tips.ContainsKey(control) Then _tips(control) = New ScreenTipInfo(control)
        Return _tips(control)
    End Function
End Class

''' <summary>Extends nothing: the program shows its context menus itself.</summary>
Public Class ContextMenuExtenderProvider
    Inherits Component

    Public Sub New(container As IContainer)
        container.Add(Me)
    End Sub
End Class

''' <summary>Holds its settings; the program attaches it to nothing.</summary>
Public Class ApplicationMenu
    Inherits Component
    Implements ISupportInitialize

    Public Sub New(container As IContainer)
        container.Add(Me)
    End Sub

    Public Property ContentMinimumHeight As Integer
    Public Property KeepPopupsWithOffsetPlacementWithinPlacementArea As Boolean = True
    Public Property PlacementMode As PopupPlacementMode
    Public Property Size As Size

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
End Class

''' <summary>Leaves the window frame as WinForms draws it.</summary>
Public Class FormFrameSkinner
    Inherits Component

    Public Property Form As WF.Form
End Class

' Enums the program only sets from numbers; their one member is a placeholder.
Public Enum EmbeddedTheme
    Unspecified = 0
End Enum

Public Enum Product
    Unspecified = 0
End Enum

Public Enum PopupPlacementMode
    Unspecified = 0
End Enum

Public Enum RibbonApplicationButtonStyle
    Unspecified = 0
End Enum

Public Enum BackstageViewStyle
    Unspecified = 0
End Enum

Public Enum TabImageDisplayMode
    Unspecified = 0
End Enum

Public Enum TabMeasureMode
    Unspecified = 0
End Enum
