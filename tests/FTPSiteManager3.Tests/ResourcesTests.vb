Imports System.Reflection

' The resources the program reads: each form's layout and texts (its .resx, applied by InitializeComponent), the
' messages (strings.resx, through ResMan) and the images (register.resx).
Public Class ResourcesTests

    ''' <summary>
    ''' Assertions run through OnUi on the form's UI, and the Finally runs StopProgram even when one
    ''' of them fails, so a failed check does not leave the program running for later tests.
    ''' </summary>
    <Fact>
    Public Sub MainWindowOpensWithItsLayoutAndTexts()
        Dim form As FormMain = TestSupport.StartProgram()
        Try
            TestSupport.OnUi(form, Sub()
                                       Assert.Equal("Connect", form.boutonConnect.Text)
                                       Assert.Equal({"Large icons", "Small icons", "Details", "List"}, form.localViewStyle.Items.Cast(Of String)())
                                       Assert.Equal("Details", form.localViewStyle.Text)
                                       Assert.Equal(ResMan.GetString("Ready"), form.LabelLocal.Text)
                                       ' The ribbon on top, the local pane left of the server pane below it.
                                       Dim ribbon As Rectangle = form.RectangleToClient(form.RibbonFile.RectangleToScreen(form.RibbonFile.ClientRectangle))
                                       ' Each rectangle goes from the control to screen
                                       ' coordinates and back into the form's client space, so all
                                       ' three share one origin whatever panels hold them.
                                       Dim local As Rectangle = form.RectangleToClient(form.listLocal.RectangleToScreen(form.listLocal.ClientRectangle))
                                       Dim server As Rectangle = form.RectangleToClient(form.listServer.RectangleToScreen(form.listServer.ClientRectangle))
                                       Assert.True(ribbon.Height > 0 AndAlso local.Top >= ribbon.Bottom AndAlso server.Top >= ribbon.Bottom)
                                       ' The 100-pixel floor catches a pane collapsed to nothing;
                                       ' local.Right <= server.Left puts the local pane wholly to
                                       ' the left of the server pane, without overlap.
                                       Assert.True(local.Width > 100 AndAlso server.Width > 100 AndAlso local.Right <= server.Left)
                                   End Sub)
        Finally
            TestSupport.StopProgram(form)
        End Try
    End Sub

    ''' <summary>
    ''' In each dialog every control its layout places (the docked ones aside) lies wholly inside its container and
    ''' clear of its siblings; only FormProgress's Abort and Close share a place, shown one at a time.
    ''' </summary>
    <Fact>
    Public Sub EveryDialogPlacesItsControls()
        ' The dialogs are built but never shown, so what is checked is the layout their
        ' constructors set up; Nothing or minimal arguments are enough for that.
        Dim dialogs As Form() = {New FormConnection(New DALSATIXHostingServer()), New FormConfig(Nothing), New FormProgress(Nothing),
            New FormDeleteProgress(Nothing), New FormFileAlreadyExists(Nothing), New FormTextPopup(Nothing), New FormUploadSite(Nothing),
            New FormOlderThan(Nothing), New FormTransferLog(Nothing), New FormImportedConnections(New ArrayList()), New FormSubDomain(),
            New FormRegLogin(), New FormWait(), New FormUnhandledException(New Exception("x"))}
        Dim faults As New List(Of String)
        For Each dialog As Form In dialogs
            If String.IsNullOrEmpty(dialog.Text) Then faults.Add(dialog.Name & " has no caption")
            ' The dialog and each nested control act as a container in turn, so controls inside
            ' panels or group boxes are measured against their own parent's client size.
            For Each parent As Control In New Control() {dialog}.Concat(Descendants(dialog))
                ' Docked controls are left out because their bounds follow the parent; siblings
                ' are only compared within the same parent.
                Dim placed = parent.Controls.Cast(Of Control)().Where(Function(c) c.Dock = DockStyle.None).ToList()
                For Each c In placed
                    If c.Width <= 0 OrElse c.Height <= 0 OrElse c.Left < 0 OrElse c.Top < 0 OrElse
                       c.Right > parent.ClientSize.Width OrElse c.Bottom > parent.ClientSize.Height Then faults.Add(dialog.Name & "." & c.Name & " outside")
                    ' An overlapping pair is met twice, once from each side, so one overlap adds
                    ' two faults.
                    For Each other In placed.Where(Function(o) o IsNot c AndAlso c.Bounds.IntersectsWith(o.Bounds))
                        ' An overlap passes only when both names are butAbort or ButClose;
                        ' butAbort lying over a label is still a fault.
                        If Not {c.Name, other.Name}.All(Function(n) n = "butAbort" OrElse n = "ButClose") Then faults.Add(dialog.Name & "." & c.Name & " over " & other.Name)
                    Next
                Next
            Next
            ' Each form is disposed inside the loop, releasing its handles before the next dialog
            ' is checked.
            dialog.Dispose()
        Next
        ' Faults are gathered across all dialogs first, so one failing run lists every misplaced
        ' control.
        Assert.Empty(faults)
    End Sub

    ''' <summary>
    ''' Depth-first walk that yields each child before its own descendants; a control without
    ''' children yields nothing.
    ''' </summary>
    Private Shared Function Descendants(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    <Fact>
    Public Sub EveryMessageAndImageTheCodeNamesExists()
        ' ResMan is set here from the program's own assembly, so this test does not rely on
        ' another having set it.
        ResMan = New Resources.ResourceManager("FTPSiteManager3.strings", GetType(FormMain).Assembly)
        Dim flags As BindingFlags = BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public
        ' Every static String property of strings is read through reflection; a null or empty
        ' value is a message the code names but the resource lacks.
        Dim missing = GetType(strings).GetProperties(flags).Where(Function(p) p.PropertyType Is GetType(String)).
            Where(Function(p) String.IsNullOrEmpty(CStr(p.GetValue(Nothing)))).Select(Function(p) p.Name).ToList()
        Assert.Empty(missing)
        ' register's Bitmap properties returning Nothing are missing images; properties of other
        ' types are not checked.
        Assert.Empty(GetType(register).GetProperties(flags).Where(Function(p) p.PropertyType Is GetType(Bitmap) AndAlso p.GetValue(Nothing) Is Nothing))
    End Sub
End Class
