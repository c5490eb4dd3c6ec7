''' <summary>
''' Die OpenGL Ansicht: picGLView traegt den GL Kontext, Maus und Zeitgeber gehen an AS_DrawInterface.
''' </summary>
Public Class uscDrawing

    Private _hDC As Integer = 0
    Public Property DrawInterface As AS_DrawInterface
    Public Property Panel As AS_Panel

    Public Sub New(ByVal pFrmMain As frmMain)
        InitializeComponent()
        ' Platzhalter fuer die 16 Bilder der Werkzeugleiste (2/3 Winkel, 6/7 Verschieben, 8/9 Verbinden,
        ' 10/11 Frei, 12/13 3D, 14/15 Ortho)
        For i As Integer = 0 To 15
            imlDraw.Images.Add(New Bitmap(16, 16))
        Next
    End Sub

    Public Sub InitializeOpengl()
        _hDC = CInt(GL.GetDC(picGLView.Handle))
        Panel.ModelView.Opengl_IsInitialised(_hDC)
        Panel.ModelView.SetViewPort(picGLView.Width, picGLView.Height)
    End Sub

    Public Sub Display()
        If _hDC = 0 Then Exit Sub
        Panel.ModelView.OpenglDisplay(_hDC)
    End Sub

    Private Sub picGLView_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles picGLView.Resize
        If _hDC = 0 Then Exit Sub
        ' erst wenn Mono die neue Groesse an das X Fenster geschickt hat, sonst zeichnet GL in der alten
        BeginInvoke(New MethodInvoker(Sub()
                                          Panel.ModelView.SetViewPort(picGLView.Width, picGLView.Height)
                                          Display()
                                      End Sub))
    End Sub

    Private Sub picGLView_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picGLView.Paint
        Display()
    End Sub

    ' shift wie VB6: 1 Umschalt, 2 Strg, 4 Alt
    Private Sub picGLView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picGLView.MouseDown
        DrawInterface.MouseDown(e.Button, Control.ModifierKeys >> 16, e.X, e.Y)
    End Sub

    Private Sub picGLView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picGLView.MouseMove
        DrawInterface.MouseMove(e.Button, Control.ModifierKeys >> 16, e.X, e.Y)
    End Sub

    Private Sub picGLView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picGLView.MouseUp
        DrawInterface.MouseUp(e.Button, Control.ModifierKeys >> 16, e.X, e.Y)
    End Sub

    Private Sub tmrDraw_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrDraw.Tick
        If DrawInterface Is Nothing = False Then DrawInterface.TimerTick()
    End Sub

    Private Sub tool3D_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tool3D.Click
        DrawInterface.SetOrtho(False)
    End Sub

    Private Sub toolOrtho_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolOrtho.Click
        DrawInterface.SetOrtho(True)
    End Sub
End Class

''' <summary>
''' Flaeche fuer OpenGL: WinForms malt weder Hintergrund noch doppelt gepuffert darueber.
''' </summary>
Public Class AS_glView
    Inherits Control
    Public Sub New()
        SetStyle(ControlStyles.Opaque Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, False)
    End Sub
End Class
