Imports System.IO
Imports System.Threading

' One program at a time: FormMain, Globals and the registry are shared by the whole process.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The shared minimum for tests that drive the program: it is started as its exe starts it
''' (My.Application, splash, FormMain), on an STA thread with its own message loop, and the tests
''' reach its controls through OnUi.
''' </summary>
Public NotInheritable Class TestSupport

    ''' <summary>
    ''' FormMain reads FTPSiteManager3.INI, and Help opens FTPSiteManager3.htm, beside the running
    ''' exe; under the test host that is the host's folder, so the copies the build puts beside the
    ''' tests go there too.
    ''' </summary>
    Public Shared Sub PlaceProgramFiles()
        For Each name As String In {"FTPSiteManager3.INI", "FTPSiteManager3.htm"}
            Dim target As String = Path.Combine(Application.StartupPath, name)
            If Not File.Exists(target) Then
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), target)
            End If
        Next
    End Sub

    ' Mono's WinForms posts every Await continuation (WindowsFormsSynchronizationContext) to one
    ' control made on the first UI thread of the process, so all the programs a test run starts
    ' run one after another on that same thread.
    Private Shared ReadOnly runs As New Concurrent.BlockingCollection(Of Action)
    Private Shared uiThread As Thread
    Private Shared runCount As Integer

    ''' <summary>
    ''' Starts the program and returns its main window once it is shown.
    ''' </summary>
    Public Shared Function StartProgram(Optional timeoutMs As Integer = 60000) As FormMain
        PlaceProgramFiles()
        ' A new process starts with no sites loaded, no server operation counted and ribbon commands
        ' that no earlier window handles.
        g_connections = New Collection
        g_ftpOperationInProgress = 0
        ApplicationCommands.Connect = New Elegant.Ui.Command("Connect")
        ApplicationCommands.Disconnect = New Elegant.Ui.Command("Disconnect")
        ApplicationCommands.Upload = New Elegant.Ui.Command("Upload")
        ApplicationCommands.Download = New Elegant.Ui.Command("Download")
        ApplicationCommands.ServerList = New Elegant.Ui.Command("ServerList")
        If uiThread Is Nothing Then
            uiThread = New Thread(Sub()
                                      For Each run As Action In runs.GetConsumingEnumerable()
                                          run()
                                      Next
                                  End Sub)
            uiThread.SetApartmentState(ApartmentState.STA)
            uiThread.IsBackground = True
            uiThread.Start()
        End If
        Dim failure As Exception = Nothing
        runs.Add(Sub()
                     Try
                         ' The framework shows the splash on the thread's first run only; FormMain's
                         ' Load closes it on every run.
                         Dim app = Global.FTPSiteManager3.My.MyProject.Application
                         If runCount > 0 Then app.SplashScreen = New FormLoad()
                         runCount += 1
                         app.Run(New String() {})
                     Catch ex As Exception
                         failure = ex
                     End Try
                 End Sub)
        Dim deadline As Date = Now.AddMilliseconds(timeoutMs)
        Do
            Dim form As FormMain = MainWindow()
            If form IsNot Nothing AndAlso form.IsHandleCreated AndAlso OnUi(form, Function() form.Visible) AndAlso FindForm(Of FormLoad)() Is Nothing Then
                ' Returned once the window has the focus: a focus arriving later would end the first
                ' selection a test makes (the lists clear it when they lose the focus).
                OnUi(form, Sub() form.Activate())
                WaitUntil(Function() OnUi(form, Function() form.ContainsFocus), 5000)
                Return form
            End If
            If failure IsNot Nothing Then Throw New Exception("The program did not start", failure)
            Thread.Sleep(100)
        Loop While Now < deadline
        Throw New TimeoutException("The main window was not shown")
    End Function

    Public Shared Function MainWindow() As FormMain
        Return FindForm(Of FormMain)()
    End Function

    ''' <summary>
    ''' The first open form of the type (a dialog the program opened, say), or Nothing.
    ''' </summary>
    Public Shared Function FindForm(Of T As Form)() As T
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If TypeOf f Is T Then Return CType(f, T)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Waits for a form of the type to be open and visible.
    ''' </summary>
    Public Shared Function WaitForForm(Of T As Form)(Optional timeoutMs As Integer = 30000) As T
        Dim found As T = Nothing
        If Not WaitUntil(Function()
                             found = FindForm(Of T)()
                             Return found IsNot Nothing AndAlso found.IsHandleCreated AndAlso OnUi(found, Function() found.Visible)
                         End Function, timeoutMs) Then
            Throw New TimeoutException(GetType(T).Name & " was not shown; open: " & OpenForms())
        End If
        Return found
    End Function

    ''' <summary>
    ''' Runs f on the thread that owns the control and returns its result.
    ''' </summary>
    Public Shared Function OnUi(Of T)(c As Control, f As Func(Of T)) As T
        Return CType(c.Invoke(f), T)
    End Function

    Public Shared Sub OnUi(c As Control, a As Action)
        c.Invoke(a)
    End Sub

    ''' <summary>
    ''' Starts a on the control's thread without waiting: for steps that open a modal dialog.
    ''' </summary>
    Public Shared Sub Post(c As Control, a As Action)
        c.BeginInvoke(a)
    End Sub

    ''' <summary>
    ''' Clicks a control as the mouse does (the ribbon's buttons have no PerformClick), without
    ''' waiting: the click may open a modal dialog.
    ''' </summary>
    Public Shared Sub Click(c As Control)
        Dim onClick As Reflection.MethodInfo = GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Post(c, Sub() onClick.Invoke(c, New Object() {EventArgs.Empty}))
    End Sub

    ''' <summary>
    ''' Clicks a button with the mouse's own messages, posted to its window: what its handler throws then reaches
    ''' the program's handler of unexpected errors as from a user's click (Click and Post keep it).
    ''' </summary>
    Public Shared Sub MouseClick(c As Control)
        Dim xplat As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI")
        Dim msg As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.Msg")
        Dim postMessage As Reflection.MethodInfo = xplat.GetMethod("PostMessage", Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic, Nothing, {GetType(IntPtr), msg, GetType(IntPtr), GetType(IntPtr)}, Nothing)
        Dim handle As IntPtr = OnUi(c, Function() c.Handle)
        Dim at As New IntPtr((c.Height \ 2) << 16 Or (c.Width \ 2))
        ' WM_LBUTTONDOWN with the left button down (MK_LBUTTON), then WM_LBUTTONUP.
        postMessage.Invoke(Nothing, {handle, [Enum].ToObject(msg, &H201), New IntPtr(1), at})
        postMessage.Invoke(Nothing, {handle, [Enum].ToObject(msg, &H202), IntPtr.Zero, at})
    End Sub

    ''' <summary>
    ''' Waits for a message box (MsgBox, MessageBox.Show), answers it and returns its text.
    ''' </summary>
    Public Shared Function AnswerMessageBox(answer As DialogResult, Optional timeoutMs As Integer = 30000) As String
        Dim box As Form = Nothing
        If Not WaitUntil(Function()
                             box = Application.OpenForms.Cast(Of Form)().ToArray().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                             Return box IsNot Nothing AndAlso box.IsHandleCreated
                         End Function, timeoutMs) Then
            Throw New TimeoutException("No message box was shown")
        End If
        Dim text As String = If(MessageBoxText(box), box.Text)
        OnUi(box, Sub() box.DialogResult = answer)
        WaitUntil(Function() Not Application.OpenForms.Cast(Of Form)().ToArray().Contains(box), timeoutMs)
        Return text
    End Function

    ''' <summary>
    ''' The text of a message box (MsgBox, MessageBox.Show), or Nothing for another form.
    ''' </summary>
    Private Shared Function MessageBoxText(f As Form) As String
        Dim textField As Reflection.FieldInfo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Return If(f.GetType().Name = "MessageBoxForm" AndAlso textField IsNot Nothing, CStr(textField.GetValue(f)), Nothing)
    End Function

    ''' <summary>
    ''' The open forms, with a message box's text, for a failure message.
    ''' </summary>
    Public Shared Function OpenForms() As String
        Return String.Join(", ", Application.OpenForms.Cast(Of Form)().ToArray().Select(
            Function(f)
                Dim text As String = MessageBoxText(f)
                Return f.GetType().Name & If(f.Visible, "", " (hidden)") & If(text Is Nothing, "", ": " & text)
            End Function))
    End Function

    ''' <summary>
    ''' Puts a desktop opener in the folder, first on the PATH, as xdg-open is called: it writes what it
    ''' is asked to open to the file whose name it returns.
    ''' </summary>
    Public Shared Function Opener(folder As String) As String
        Dim opened As String = Path.Combine(folder, "opened")
        File.WriteAllText(Path.Combine(folder, "xdg-open"), "#!/bin/sh" & vbLf & "printf '%s' ""$1"" > '" & opened & "'" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(folder, "xdg-open")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", folder & ":" & Environment.GetEnvironmentVariable("PATH"))
        Return opened
    End Function

    Public Shared Function WaitUntil(condition As Func(Of Boolean), Optional timeoutMs As Integer = 30000) As Boolean
        Dim deadline As Date = Now.AddMilliseconds(timeoutMs)
        Do
            If condition() Then Return True
            Thread.Sleep(100)
        Loop While Now < deadline
        Return condition()
    End Function

    ''' <summary>
    ''' Closes the main window as its close box does and waits until it is gone.
    ''' </summary>
    Public Shared Sub StopProgram(form As FormMain)
        If form Is Nothing OrElse form.IsDisposed Then Return
        Post(form, Sub() form.Close())
        If Not WaitUntil(Function() MainWindow() Is Nothing, 30000) Then
            Dim crash As FormUnhandledException = FindForm(Of FormUnhandledException)()
            Throw New TimeoutException("The main window did not close; open: " & OpenForms() &
                                       If(crash Is Nothing, "", vbLf & OnUi(crash, Function() crash.TextBoxStack.Text)))
        End If
    End Sub
End Class
