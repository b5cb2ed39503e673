' A list view that hosts progress bars as child controls over chosen cells, tracked in a
' dictionary keyed by name and column. Resizing or reordering columns re-runs the horizontal
' layout. Vertical scroll messages re-place each bar from the row number parsed out of its name.
' Value updates may come from any thread and are marshalled onto the bar's UI thread.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms


Public Class nListView : Inherits ListView

    ''' <summary>
    ''' Maps each bar's name and column to its control, and AddProgressBar keeps the names unique.
    ''' </summary>
    Private Pbar As New Dictionary(Of PbarData, ProgressBar)

    Protected Overrides Sub OnColumnWidthChanged(e As ColumnWidthChangedEventArgs)
        MyBase.OnColumnWidthChanged(e)
        PbarSize_changed()
    End Sub

    Protected Overrides Sub OnColumnWidthChanging(e As ColumnWidthChangingEventArgs)
        MyBase.OnColumnWidthChanging(e)
        PbarSize_changed()
    End Sub

    Protected Overrides Sub OnColumnReordered(e As ColumnReorderedEventArgs)
        MyBase.OnColumnReordered(e)
        PbarSize_changed()
    End Sub

    Private Structure PbarData
        Public Tag As String
        Public Column As Integer
    End Structure

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Const WM_VSCROLL As Integer = &H115
        Dim firstItem As ListViewItem

        MyBase.WndProc(m)
        If m.Msg = WM_VSCROLL Then
            firstItem = Me.TopItem()
            For Each pb As PbarData In Pbar.Keys
                ' The characters after the first eleven of the name are read as the row index.
                ' With row 5, top item 2 and row height 17, v is (5-2)*17+7 = 58, so the bar shows
                ' at 58. Rows scrolled above the top give values under 24, and those bars are
                ' hidden.
                Dim v As Integer = (CInt(pb.Tag.Remove(0, 11)) - firstItem.Index) * firstItem.Bounds.Height + 7
                If v < 24 Then
                    Pbar(pb).Visible = False
                Else
                    Pbar(pb).Visible = True
                    Pbar(pb).Top = v
                End If
            Next
        End If
    End Sub


    Public Sub New()
        DoubleBuffered = True ' changement de propriétés pour éviter le clignotement à la mise à jour
    End Sub


#Region "ProgressBar"

    Public Sub AddProgressBar(ByVal ProgressBarName As String, ByVal Row As Integer, ByVal Column As Integer)
        For Each Pb As PbarData In Pbar.Keys
            If Pb.Tag = ProgressBarName Then
                ' Names must be unique because lookups, updates and removals all match on the name
                ' alone.
                Throw New DuplicateNameException
            End If
        Next
        Dim P As New ProgressBar
        P.Top = Items(Row).Bounds.Top
        P.Left = Items(Row).SubItems(Column).Bounds.Left
        P.Width = Columns(Column).Width
        P.Height = Items(Row).SubItems(Column).Bounds.Height
        P.Tag = ProgressBarName
        Dim temp As PbarData
        temp.Tag = ProgressBarName
        temp.Column = Column
        Controls.Add(P)
        Pbar.Add(temp, P)
    End Sub

    Public Sub removeAllBars()
        ' Clears every child control of the list, not only the progress bars.
        Controls.Clear()
        Pbar.Clear()
    End Sub

    Public Function getPB(ByVal name As String) As ProgressBar
        For Each pbd As PbarData In Pbar.Keys
            If (name = pbd.Tag) Then Return Pbar.Item(pbd)
        Next
        Return Nothing
    End Function

    Public Sub RemoveProgressBar(ByVal ProgressBarName As String)
        For Each Tmp In Controls
            Dim TmpPbar As Control = CType(Tmp, Control)
            If TmpPbar.Tag = ProgressBarName Then
                Controls.Remove(TmpPbar)
                For Each Pb As PbarData In Pbar.Keys
                    If Pb.Tag = ProgressBarName Then
                        Pbar.Remove(Pb)
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub
    Delegate Sub SetProgressBarValueDelegate(ByVal ProgressBarObject As ProgressBar, ByVal Value As Integer)

    Public Sub SetProgressBarValue(ByVal ProgressBarObject As ProgressBar, ByVal Value As Integer)
        If ProgressBarObject.InvokeRequired = True Then
            'From a background thread
            Dim my_Delegate As New SetProgressBarValueDelegate(AddressOf SetProgressBarValue)
            ' Re-enters this method on the bar's UI thread, where InvokeRequired is false and the
            ' value is set directly.
            ProgressBarObject.Invoke(my_Delegate, New Object() {ProgressBarObject, Value})
        Else
            'From the main thread
            ProgressBarObject.Value = Value
        End If
    End Sub

    Public Sub UpdateProgressBar(ByVal ProgressBarName As String, ByVal Value As Integer)
        For Each Pb As PbarData In Pbar.Keys
            If ProgressBarName = Pb.Tag Then
                SetProgressBarValue(Pbar(Pb), Value)
            End If
        Next
    End Sub

    Private Sub PbarSize_changed()
        For Each Pb As PbarData In Pbar.Keys
            Dim X As Integer
            ' Left is the sum of the widths of the columns before Pb.Column in collection order:
            ' with widths 100, 80 and 120, a bar in column 2 gets Left 180 and Width 120.
            For i = 0 To Columns.Count - 1
                If i <> Pb.Column Then
                    X += Columns(i).Width
                Else
                    Pbar(Pb).Left = X
                    Pbar(Pb).Width = Columns(i).Width
                    Exit For
                End If
            Next
            ' In Visual Basic a Dim with no initializer inside a loop keeps its value across
            ' iterations, so X is reset here for the next bar.
            X = 0
        Next
    End Sub

#End Region

End Class
