''' <summary>
''' A narrow side strip that draws a right-pointing chevron on picFLE and passes clicks on it on as
''' prc_CierreForm. Load fills the six points of Poligono, the mouse enter and leave handlers flip
''' m_Over and force a repaint, and Paint chooses the normal or hover brush pair by m_Over.
''' CreateParams and ShowWithoutActivation keep the form from taking focus when shown and, as a tool
''' window, out of the taskbar.
''' </summary>
Public Class cl_CierreLateral

    Friend YaMostrado As Boolean = False

    Friend Event prc_CierreForm(ByVal sender As Object, ByVal e As System.EventArgs)
    Private Sub picFLE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picFLE.Click
        RaiseEvent prc_CierreForm(sender, e)
    End Sub

    Private Sub cl_CierreLateral_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Definición del polígono
        Dim x As Single = 1
        Dim y As Single = 22
        Dim w As Single = 6
        Dim h As Single = 6
        ' With x=1, y=22, w=6, h=6 the points are (2,23), (2,21), (7,25), (2,29), (2,27), (4,25):
        ' two arms meet at the tip (7,25), with an inner notch at (4,25).
        Poligono(0).X = x + 1 : Poligono(0).Y = y + 1  'pto. 1
        Poligono(1).X = x + 1 : Poligono(1).Y = y - 1  'pto. 2
        Poligono(2).X = x + w : Poligono(2).Y = y + h / 2  'pto.  3
        Poligono(3).X = x + 1 : Poligono(3).Y = y + h + 1   'pto.4
        Poligono(4).X = x + 1 : Poligono(4).Y = y + h - 1   'pto.5
        Poligono(5).X = x + w - 3 : Poligono(5).Y = y + h / 2  'pto.6
    End Sub
    Private Sub cl_CierreLateral_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' The size is fixed after showing, giving an 8 by 50 strip.
        Me.Height = 50
        Me.Width = 8
    End Sub

    Protected Overrides ReadOnly Property ShowWithoutActivation() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            Dim WS_EX_NOACTIVATE As Long = &H8000000L
            Dim WS_EX_TOOLWINDOW As Long = &H80L

            ' The flags are ORed onto the base styles, so the styles already set are kept.
            cp.ExStyle = cp.ExStyle Or WS_EX_NOACTIVATE Or WS_EX_TOOLWINDOW
            Return cp
        End Get
    End Property

    Private Sub picFLE_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles picFLE.MouseEnter
        m_Over = True
        ' Refresh repaints at once, so Paint sees the new m_Over.
        picFLE.Refresh()
    End Sub

    Private Sub picFLE_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picFLE.MouseLeave
        m_Over = False
        picFLE.Refresh()
    End Sub

    Private Sub picFLE_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picFLE.Paint
        If m_Over Then
            ' The background is filled first, so the previous state's colours are cleared before
            ' the chevron is drawn.
            e.Graphics.FillRectangle(m_BrochaFondoOver, e.ClipRectangle)
            e.Graphics.FillPolygon(m_BrochaOver, Poligono)
        Else
            e.Graphics.FillRectangle(m_BrochaFondoNormal, e.ClipRectangle)
            e.Graphics.FillPolygon(m_BrochaNormal, Poligono)
        End If
    End Sub

    ''' <summary>
    ''' Six points, indices 0 to 5, all set in Load.
    ''' </summary>
    Private Poligono(5) As PointF
    Private m_BrochaFondoNormal As New SolidBrush(Drawing.Color.FromKnownColor(KnownColor.Window))
    Private m_BrochaFondoOver As New SolidBrush(Drawing.Color.FromArgb(197, 197, 197))
    Private m_BrochaNormal As New SolidBrush(Drawing.Color.FromArgb(119, 119, 119))
    Private m_BrochaOver As New SolidBrush(Drawing.Color.Black)
    Private m_Over As Boolean = False
End Class
