' Sorts list view rows by the DirEntry each row carries in its Tag, and implements IComparer so it
' can serve as a list view's sorter. Compare first groups rows by entry kind through
' CompareFileVsFolder. Only when that ties does the chosen SortOrder pick a column comparison.
' Every result is a multiple of m_reverse, which is 1 or -1, so setting Reverse flips both the
' kind grouping and the column order.
Imports System.Web
Imports Xceed.Ftp
Imports System.Windows.Forms
Imports Xceed.Compression.Formats
Imports Xceed.Zip
Imports Xceed.FileSystem

Public Class DirEntryComparer
    Implements System.Collections.IComparer
    Private m_sortOrder As DirEntrySortOrder = DirEntrySortOrder.S_NAME
    ''' <summary>
    ''' Holds 1 for ascending or -1 for descending; each comparison returns plus or minus this value
    ''' rather than a fixed sign.
    ''' </summary>
    Private m_reverse As Long = 1

    Public Enum DirEntrySortOrder
        S_NAME = 0
        S_SIZE = 1
        S_TYPE = 2
        S_DATE = 3
    End Enum

    Public Property SortOrder() As DirEntrySortOrder
        Get
            Return m_sortOrder
        End Get
        Set(ByVal Value As DirEntrySortOrder)
            m_sortOrder = Value
        End Set
    End Property

    Public Property Reverse() As Boolean
        Get
            ' The setter only ever stores 1 or -1, so these two cases cover every value.
            Select Case m_reverse
                Case 1
                    Reverse = False
                Case -1
                    Reverse = True
            End Select
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                m_reverse = -1
            Else
                m_reverse = 1
            End If
        End Set
    End Property

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim de1, de2 As DirEntry
        Dim li1 As ListViewItem = CType(x, ListViewItem)
        Dim li2 As ListViewItem = CType(y, ListViewItem)
        Dim lRet As Long

        ' Each row is expected to hold a DirEntry in its Tag, because every comparison below reads
        ' that entry's fields.
        de1 = CType(li1.Tag, DirEntry)
        de2 = CType(li2.Tag, DirEntry)

        ' A nonzero kind result wins, so files never interleave with other kinds whatever column
        ' is chosen.
        lRet = CompareFileVsFolder(de1, de2)
        If lRet <> 0 Then
            Compare = lRet
        Else
            Select Case m_sortOrder
                Case DirEntrySortOrder.S_NAME
                    Compare = CompareByFilename(de1, de2)
                Case DirEntrySortOrder.S_DATE
                    Compare = CompareByDate(de1, de2)
                Case DirEntrySortOrder.S_SIZE
                    Compare = CompareBySize(de1, de2)
                Case DirEntrySortOrder.S_TYPE
                    Compare = CompareByType(de1, de2, li1, li2)
            End Select
        End If
    End Function

    Private Function CompareFileVsFolder(ByVal de1 As DirEntry, ByVal de2 As DirEntry) As Integer
        ' Equal kinds tie, except drives, which are ordered by path further down. Unreversed, a
        ' file returns 1 against any other kind, so files sort last. My Computer comes before
        ' every other non-file kind, then My Documents.
        If de1.dType = de2.dType And de1.dType <> DirEntryType.DET_DRIVE Then
            CompareFileVsFolder = 0
        ElseIf de1.dType = DirEntryType.DET_FILE Then
            CompareFileVsFolder = m_reverse
        ElseIf de2.dType = DirEntryType.DET_FILE Then
            CompareFileVsFolder = -m_reverse
        ElseIf de1.dType = DirEntryType.DET_MY_COMPUTER Then
            CompareFileVsFolder = -m_reverse
        ElseIf de2.dType = DirEntryType.DET_MY_COMPUTER Then
            CompareFileVsFolder = m_reverse
        ElseIf de1.dType = DirEntryType.DET_MY_DOCUMENTS Then
            CompareFileVsFolder = -m_reverse
        ElseIf de2.dType = DirEntryType.DET_MY_DOCUMENTS Then
            CompareFileVsFolder = m_reverse
        Else
            ' Two drives compare by upper-cased full path, so a path starting with C sorts before
            ' one starting with D. Any other mix of kinds, such as a drive against a directory,
            ' ties and falls through to the column comparison.
            If de1.dType = DirEntryType.DET_DRIVE And de2.dType = DirEntryType.DET_DRIVE Then
                If de1.fullpath.ToUpper < de2.fullpath.ToUpper Then
                    CompareFileVsFolder = -m_reverse
                    Exit Function
                ElseIf de1.fullpath.ToUpper > de2.fullpath.ToUpper Then
                    CompareFileVsFolder = m_reverse
                    Exit Function
                Else
                    CompareFileVsFolder = 0
                    Exit Function
                End If
            End If
            CompareFileVsFolder = 0
        End If
    End Function

    Private Function CompareByFilename(ByVal de1 As DirEntry, ByVal de2 As DirEntry) As Integer
        ' UCase makes the comparison case-insensitive. Names "a" and "B" give -1 unreversed, and 1
        ' with Reverse set.
        If UCase(de1.filename) < UCase(de2.filename) Then
            CompareByFilename = -m_reverse
        ElseIf UCase(de1.filename) > UCase(de2.filename) Then
            CompareByFilename = m_reverse
        Else
            CompareByFilename = 0
        End If
    End Function

    Private Function CompareBySize(ByVal de1 As DirEntry, ByVal de2 As DirEntry) As Integer
        ' Two directories are ordered by name instead of by size.
        If de1.dType = DirEntryType.DET_DIRECTORY And de2.dType = DirEntryType.DET_DIRECTORY Then
            CompareBySize = CompareByFilename(de1, de2)
        ElseIf de1.lSize < de2.lSize Then
            CompareBySize = -m_reverse
        ElseIf de1.lSize > de2.lSize Then
            CompareBySize = m_reverse
        Else
            CompareBySize = 0
        End If
    End Function

    Private Function CompareByType(ByVal de1 As DirEntry, ByVal de2 As DirEntry, ByVal li1 As ListViewItem, ByVal li2 As ListViewItem) As Integer
        If de1.dType = DirEntryType.DET_DIRECTORY And de2.dType = DirEntryType.DET_DIRECTORY Then
            CompareByType = CompareByFilename(de1, de2)
        ElseIf li1.SubItems.Count < 3 Or li2.SubItems.Count < 3 Then
            CompareByType = 0
        Else
            If li1.SubItems(2).Text > li2.SubItems(2).Text Then
                CompareByType = m_reverse
            ElseIf li1.SubItems(2).Text < li2.SubItems(2).Text Then
                CompareByType = -m_reverse
            Else
                CompareByType = 0
            End If
        End If
    End Function

    Private Function CompareByDate(ByVal de1 As DirEntry, ByVal de2 As DirEntry) As Integer
        ' Two directories use name order; other pairs compare sDate with its own type's ordering.
        If de1.dType = DirEntryType.DET_DIRECTORY And de2.dType = DirEntryType.DET_DIRECTORY Then
            CompareByDate = CompareByFilename(de1, de2)
        ElseIf de1.sDate < de2.sDate Then
            CompareByDate = -m_reverse
        ElseIf de1.sDate > de2.sDate Then
            CompareByDate = m_reverse
        Else
            CompareByDate = 0
        End If
    End Function
End Class
