' A picture-box button that draws an icon from an image list, centered, over one of two background
' images chosen by islarge. Painting has three states. Disabled draws a cached grayscale copy of
' the icon. Hovering draws the background at 90% opacity and the icon on top. Otherwise the icon
' is drawn without the background. Mouse enter and leave set the hover flag and repaint, and the
' setters repaint at once.
Imports System.Drawing.Imaging
Public Class LMButtonXP
    Inherits System.Windows.Forms.PictureBox
    Public m_ImageList As ImageList = Nothing
    Private m_ImageIndex As Integer = -1
    ''' <summary>
    ''' Nothing means the gray copy must be rebuilt on the next disabled paint. Only the ImageIndex
    ''' and ImageList setters clear it.
    ''' </summary>
    Private bmpdisable As Bitmap
    Private inside As Boolean = False
    Dim m_islarge As Boolean = False

    Public Property islarge As Boolean
        Get
            Return m_islarge
        End Get
        Set(value As Boolean)
            m_islarge = value
            Refresh()
        End Set
    End Property

    Public Property ImageIndex() As Integer
        Get
            Return m_ImageIndex
        End Get
        Set(ByVal value As Integer)
            m_ImageIndex = value
            ' The cached gray image belongs to the old icon, so it is dropped.
            bmpdisable = Nothing
            Refresh()
        End Set
    End Property

    Public Property ImageList() As ImageList
        Get
            Return m_ImageList
        End Get
        Set(ByVal value As ImageList)
            m_ImageList = value
            bmpdisable = Nothing
            Refresh()
        End Set
    End Property
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Built on the first disabled paint of each icon, then reused. Fully transparent pixels stay
    ''' as they are. Any other pixel becomes an opaque gray from 97 (black) to 226 (white:
    ''' 54+66+9+97).
    ''' </summary>
    Private Sub CreateBitmapDisable(ByRef img As Image)
        bmpdisable = New Bitmap(img)

        Dim i As Integer
        Dim j As Integer
        Dim c As Color
        For i = 0 To bmpdisable.Width - 1
            For j = 0 To bmpdisable.Height - 1

                c = bmpdisable.GetPixel(i, j)

                If c.A <> 0 Then
                    ' Each term divides as Double and the sum is rounded on assignment. For
                    ' example, pure red 255,0,0 gives 54+0+0+97 = 151.
                    Dim average As Integer = (c.R * 54 / 255) + (c.G * 66 / 255) + (c.B * 9 / 255) + 97
                    c = Color.FromArgb(average, average, average)
                    bmpdisable.SetPixel(i, j, c)
                End If
            Next
        Next
    End Sub

    Private Sub PictureBox_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Dim backgroundimage As Image
        If m_islarge = True Then
            backgroundimage = PictureBoxBackGround31.Image
        Else
            backgroundimage = PictureBoxBackGround24.Image
        End If

        ' Without an image list, or with index -1, only the background is drawn.
        If m_ImageList Is Nothing Or m_ImageIndex = -1 Then
            e.Graphics.DrawImage(backgroundimage, 0, 0)
            Return
        End If

        Dim img As Image = m_ImageList.Images(m_ImageIndex)
        ' A 24-pixel box and a 16-pixel icon give an offset of 4 on that axis.
        Dim x As Integer = (Me.Width - img.Width) / 2
        Dim y As Integer = (Me.Height - img.Height) / 2

        If Not Me.Enabled Then
            If bmpdisable Is Nothing Then
                CreateBitmapDisable(img)
            End If
            e.Graphics.DrawImage(bmpdisable, x, y)
        ElseIf Me.inside Then
            Dim ia As New ImageAttributes()
            Dim colorMatrix As New ColorMatrix()
            Dim cmul As Color = Color.Yellow
            Dim cfacR As Single = 1.0F
            Dim cfacG As Single = 1.0F
            Dim cfacB As Single = 1.0F

            colorMatrix.Matrix00 = cfacR
            colorMatrix.Matrix11 = cfacG
            colorMatrix.Matrix22 = cfacB
            ' The identity diagonal keeps RGB unchanged, while Matrix33 scales alpha to 0.9 for
            ' the hover look.
            colorMatrix.Matrix33 = 0.9F
            ia.SetColorMatrix(colorMatrix)
            Dim w As Integer = backgroundimage.Width
            Dim h As Integer = backgroundimage.Height

            e.Graphics.DrawImage(backgroundimage, New Rectangle(0, 0, w, h), 0, 0, w, h, GraphicsUnit.Pixel, ia)
            ia.Dispose()
            e.Graphics.DrawImage(img, x, y)
        Else
            e.Graphics.DrawImage(img, x, y)
        End If
    End Sub

    Private Sub PictureBox_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        inside = True
        ' Refresh repaints immediately, so the hover look appears as soon as the pointer enters.
        Me.Refresh()
    End Sub

    Private Sub PictureBox_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        inside = False
        Me.Refresh()
    End Sub

End Class
