Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Diagnostics

''' <summary>
''' Hilfen der Tests: alles, was die Oberflaeche anfasst, laeuft auf einem eigenen Thread, wie im
''' Programm; das Hauptfenster ist die Standardinstanz von frmMain (My.Forms), sichtbar unter Xvfb.
''' </summary>
Public Module Oberflaeche
    ''' <summary>
    ''' Runs all interface work for the tests on one dedicated STA background thread that works
    ''' through a queue of actions, and blocks each caller until its action has finished there,
    ''' rethrowing any failure on the caller's side. Holen, Warten, Hauptfenster, Maus, Bild and
    ''' Oeffnen all build on Ausfuehren, so their actions run in the order they are queued. Feld
    ''' reads instance fields by reflection to reach the main window's drawing view, interface,
    ''' panel and camera. Bild copies the GL control's screen area, and Punkte with Gruen or Magenta
    ''' counts matching pixels in it.
    ''' </summary>
    Private ReadOnly _Auftraege As New BlockingCollection(Of Action)
    ''' <summary>
    ''' Stays Nothing until the first Ausfuehren call. It is compared with the current thread so
    ''' that an action queued from inside another action runs inline instead of waiting on its own
    ''' queue.
    ''' </summary>
    Private _Thread As Thread

    ''' <summary>
    ''' Runs pAktion on the interface thread and waits for it; on that thread itself it calls
    ''' pAktion directly, because queueing and then waiting there would block forever.
    ''' </summary>
    Public Sub Ausfuehren(ByVal pAktion As Action)
        If Thread.CurrentThread Is _Thread Then
            pAktion()
            Exit Sub
        End If
        ' Started lazily. The consumer loop runs the queued actions one at a time in order;
        ' nothing here completes the collection, so the loop never ends, and IsBackground lets the
        ' test process exit anyway.
        If _Thread Is Nothing Then
            _Thread = New Thread(Sub()
                                     For Each lAuftrag As Action In _Auftraege.GetConsumingEnumerable()
                                         lAuftrag()
                                     Next
                                 End Sub)
            _Thread.IsBackground = True
            ' Windows Forms controls and the modal file dialog used by Oeffnen need a single
            ' threaded apartment.
            _Thread.SetApartmentState(ApartmentState.STA)
            _Thread.Start()
        End If
        Dim lFehler As Exception = Nothing
        Using lFertig As New ManualResetEventSlim
            _Auftraege.Add(Sub()
                               Try
                                   pAktion()
                                   ' Pumps messages after each action so paint and layout caused
                                   ' by it are handled before the caller continues.
                                   Application.DoEvents()
                               Catch ex As Exception
                                   ' Catching keeps the interface thread alive for later actions,
                                   ' and Set in Finally releases the waiting caller even on
                                   ' failure.
                                   lFehler = ex
                               Finally
                                   lFertig.Set()
                               End Try
                           End Sub)
            lFertig.Wait()
        End Using
        ' Wraps the failure with the same message and keeps the original as InnerException.
        If lFehler IsNot Nothing Then Throw New Exception(lFehler.Message, lFehler)
    End Sub

    ''' <summary>
    ''' The result goes through a captured variable; if pFunktion throws, Ausfuehren throws too, so
    ''' the default value is never returned.
    ''' </summary>
    Public Function Holen(Of T)(ByVal pFunktion As Func(Of T)) As T
        Dim lWert As T = Nothing
        Ausfuehren(Sub() lWert = pFunktion())
        Return lWert
    End Function

    ' laesst die Oberflaeche pMillisekunden lang arbeiten (Zeitgeber, Zeichnen)
    Public Sub Warten(ByVal pMillisekunden As Integer)
        Ausfuehren(Sub()
                       ' Pumps messages about every 10 ms until the time is up, so timers and
                       ' redraws run; 150 ms gives roughly 15 rounds.
                       Dim lEnde As Date = Now.AddMilliseconds(pMillisekunden)
                       Do While Now < lEnde
                           Application.DoEvents()
                           Thread.Sleep(10)
                       Loop
                   End Sub)
    End Sub

    ' das Hauptfenster wie beim Programmstart, einmal gezeigt
    Public ReadOnly Property Hauptfenster As CyviNor.frmMain
        Get
            Return Holen(Function()
                             ' The first call shows the default instance at (0, 0) with size
                             ' 1024x768, which keeps screen coordinates the same across tests;
                             ' later calls return it unchanged.
                             Dim lForm As CyviNor.frmMain = CyviNor.My.MyProject.Forms.frmMain
                             If Not lForm.Visible Then
                                 lForm.Location = New Point(0, 0)
                                 lForm.Size = New Size(1024, 768)
                                 lForm.Show()
                             End If
                             Return lForm
                         End Function)
        End Get
    End Property

    ''' <summary>
    ''' Walks up the base types because a private field declared in a base class is not returned
    ''' when GetField is called on the derived type.
    ''' </summary>
    Public Function Feld(ByVal pObjekt As Object, ByVal pName As String) As Object
        Dim lTyp As Type = pObjekt.GetType()
        Do While lTyp IsNot Nothing
            Dim lFeld As FieldInfo = lTyp.GetField(pName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If lFeld IsNot Nothing Then Return lFeld.GetValue(pObjekt)
            lTyp = lTyp.BaseType
        Loop
        Throw New MissingFieldException(pObjekt.GetType().Name, pName)
    End Function

    Public ReadOnly Property Ansicht As CyviNor.uscDrawing
        Get
            Return CType(Feld(Hauptfenster, "_uscDrawing"), CyviNor.uscDrawing)
        End Get
    End Property

    ' Maus auf der GL Flaeche, wie sie Windows Forms an picGLView meldet: "Down", "Move" oder "Up"
    Public Sub Maus(ByVal pArt As String, ByVal pTaste As MouseButtons, ByVal pX As Integer, ByVal pY As Integer)
        Dim lFlaeche As Control = Ansicht.picGLView
        ' OnMouseDown, OnMouseMove and OnMouseUp are protected, so they are invoked by reflection
        ' to raise the control's events with one click and no wheel delta.
        Ausfuehren(Sub() GetType(Control).GetMethod("OnMouse" & pArt, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(lFlaeche, New Object() {New MouseEventArgs(pTaste, 1, pX, pY, 0)}))
    End Sub

    ' Ziehen mit gedrueckter Taste in Schritten, wie eine Hand die Maus bewegt
    Public Sub Ziehen(ByVal pTaste As MouseButtons, ByVal pX1 As Integer, ByVal pY1 As Integer, ByVal pX2 As Integer, ByVal pY2 As Integer)
        ' A move without a button comes first, then ten steps with integer division. For example,
        ' (0,0) to (100,50) gives (30,15) at step 3, and step 10 lands exactly on the end point.
        Maus("Move", MouseButtons.None, pX1, pY1)
        Maus("Down", pTaste, pX1, pY1)
        For i As Integer = 1 To 10
            Maus("Move", pTaste, pX1 + (pX2 - pX1) * i \ 10, pY1 + (pY2 - pY1) * i \ 10)
        Next
        Maus("Up", pTaste, pX2, pY2)
        Warten(100)
    End Sub

    ' was die GL Ansicht gerade zeigt, vom Bildschirm gelesen
    Public Function Bild() As Bitmap
        ' Gives pending redraws time first; CopyFromScreen reads whatever is visible on screen at
        ' the control's position.
        Warten(150)
        Return Holen(Function()
                         Dim lFlaeche As Control = Ansicht.picGLView
                         Dim lBild As New Bitmap(lFlaeche.Width, lFlaeche.Height)
                         Using g As Graphics = Graphics.FromImage(lBild)
                             g.CopyFromScreen(lFlaeche.PointToScreen(Point.Empty), Point.Empty, lFlaeche.Size)
                         End Using
                         Return lBild
                     End Function)
    End Function

    Public Function Gruen(ByVal c As Color) As Boolean
        ' A channel must exceed each of the other two by more than 60, e.g. (40,200,50) counts as
        ' green since 200 > 100 and 200 > 110.
        Return CInt(c.G) > c.R + 60 AndAlso CInt(c.G) > c.B + 60
    End Function
    Public Function Magenta(ByVal c As Color) As Boolean
        Return CInt(c.R) > c.G + 60 AndAlso CInt(c.B) > c.G + 60
    End Function

    ' Bildpunkte, auf die pArt passt: Anzahl und Schwerpunkt
    Public Function Punkte(ByVal pBild As Bitmap, ByVal pArt As Func(Of Color, Boolean), Optional ByRef pMitte As Point = Nothing) As Integer
        ' Only every second pixel in x and y is sampled, so the count is about a quarter of the
        ' real one. The centre is the integer mean of the matches and pMitte is left unchanged
        ' when nothing matches.
        Dim lAnzahl As Integer = 0
        Dim sx As Long = 0, sy As Long = 0
        For y As Integer = 0 To pBild.Height - 1 Step 2
            For x As Integer = 0 To pBild.Width - 1 Step 2
                If pArt(pBild.GetPixel(x, y)) Then
                    lAnzahl += 1 : sx += x : sy += y
                End If
            Next
        Next
        If lAnzahl > 0 Then pMitte = New Point(CInt(sx \ lAnzahl), CInt(sy \ lAnzahl))
        Return lAnzahl
    End Function

    ' Datei > Oeffnen wie ein Benutzer: der Dateidialog bekommt Pfad und Enter ueber X (xdotool)
    Public Sub Oeffnen(ByVal pKnopf As ToolStripItem, ByVal pPfad As String)
        ' The file dialog is modal and blocks the interface thread inside PerformClick, so typing
        ' runs on a separate task. It waits up to 10 s for a visible window named exactly Open,
        ' pauses 300 ms, then types the path and presses Return.
        Dim lTipper = Tasks.Task.Run(Sub()
                                         Process.Start("bash", "-c 'timeout 10 xdotool search --sync --onlyvisible --name ^Open$ >/dev/null'").WaitForExit()
                                         Thread.Sleep(300)
                                         Process.Start("xdotool", "type --delay 10 " & pPfad).WaitForExit()
                                         Process.Start("xdotool", "key Return").WaitForExit()
                                     End Sub)
        Ausfuehren(Sub() pKnopf.PerformClick())
        ' The typing task is awaited only after PerformClick returns, which happens once the
        ' dialog has closed.
        lTipper.Wait()
        Warten(300)
    End Sub

    Public Function Schnittstelle() As CyviNor.AS_DrawInterface
        Return CType(Feld(Hauptfenster, "_DrawInterface"), CyviNor.AS_DrawInterface)
    End Function

    ' Zielpunkt (0-2) und Blickrichtung (3-5) der Kamera
    Public Function Kamera() As Double()
        ' Follows the panel to its ModelView and then to that view's _GL_Drawing field to reach
        ' CameraTargetKoord.
        Dim lPanel As CyviNor.AS_Panel = CType(Feld(Hauptfenster, "_Panel"), CyviNor.AS_Panel)
        Dim k = CType(Feld(lPanel.ModelView, "_GL_Drawing"), CyviNor.AS_glDrawing).CameraTargetKoord
        Return {k.Origin.X, k.Origin.Y, k.Origin.Z, k.VektorZ.X, k.VektorZ.Y, k.VektorZ.Z}
    End Function
End Module
