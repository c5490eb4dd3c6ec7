''' <summary>
''' Eingabe beim Zeichnen (Laenge, Winkel, Achse Z, Diagonale); Eingaben gehen an
''' AS_DrawInterface.KeyInput/SetStatus, wie AS_DrawEngine.KeyOrButtonInput sie liest
''' (Absender 2 Laenge, 3 Seite, 4 Diagonale ein/aus, 5 Diagonale, 12 Winkel, 14 Achse Z).
''' </summary>
Public Class uscDrawTools

    Public Property DrawInterface As AS_DrawInterface
    Public Property Panel As AS_Panel

    Public Sub New()
        InitializeComponent()
    End Sub

    ' Eingabe mit Enter abschliessen
    Private Sub TextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDrawInput.KeyDown, txtWinkel.KeyDown, txtAchseZ.KeyDown, txtDiagonal.KeyDown
        ' Only Enter is handled, and only once a DrawInterface is set; in any other case the key
        ' passes on to the text box unchanged.
        If e.KeyCode <> Keys.Enter OrElse DrawInterface Is Nothing Then Exit Sub
        ' The three If lines below are independent tests, so txtDrawInput matches none of them and
        ' keeps code 2. Enter in txtWinkel, for example, sends 12.
        Dim lSender As Integer = 2
        If sender Is txtWinkel Then lSender = 12
        If sender Is txtAchseZ Then lSender = 14
        If sender Is txtDiagonal Then lSender = 5
        DrawInterface.KeyInput(lSender, CType(sender, TextBox).Text, Tools.MKeyboard.ENTER_ESC)
        ' This is set only after the text has been passed on, so the Enter key does not also reach
        ' the text box.
        e.SuppressKeyPress = True
    End Sub

    ' die letzte Laenge noch einmal
    Private Sub cmdZeichnen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdZeichnen.Click
        ' This uses the same sender code 2 as a typed length, but with empty text and mode -2
        ' instead of ENTER_ESC.
        DrawInterface.KeyInput(2, "", -2)
    End Sub

    Private Sub cmdDiagonal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDiagonal.Click
        DrawInterface.KeyInput(3, "", Tools.MKeyboard.ENTER_ESC)
    End Sub

    Private Sub chkDiagonal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDiagonal.Click
        ' A WinForms CheckBox with AutoCheck toggles Checked before Click is raised, so "1" or "0"
        ' is the new state after the click.
        DrawInterface.KeyInput(4, If(chkDiagonal.Checked, "1", "0"), Tools.MKeyboard.ENTER_1KLICK)
    End Sub

    ' Status 2 Winkel, 1 Zeichnen
    Private Sub chkWinkel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkWinkel.Click
        ' SetStatus takes six value/flag pairs. Here only the first pair has its flag True, so the
        ' new Checked state of the box picks 2 or 1.
        DrawInterface.SetStatus(If(chkWinkel.Checked, 2, 1), True, 0, False, 0, False, 0, False, 0, False, 0, False)
    End Sub

    Private Sub tooWinkel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tooWinkel.Click
        ' This always sets status 2 and leaves chkWinkel as it is, so the box can show unchecked
        ' while status is 2.
        DrawInterface.SetStatus(2, True, 0, False, 0, False, 0, False, 0, False, 0, False)
    End Sub

    ' 10 schaltet um
    Private Sub tooVerschieben_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tooVerschieben.Click
        ' The first pair is -1 with False in all three tool buttons. Each button sets 10 with True
        ' in a different pair: the second here, the fourth in tooVerbinden and the third in
        ' tooFrei.
        DrawInterface.SetStatus(-1, False, 10, True, 0, False, 0, False, 0, False, 0, False)
    End Sub

    Private Sub tooVerbinden_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tooVerbinden.Click
        DrawInterface.SetStatus(-1, False, 0, False, 0, False, 10, True, 0, False, 0, False)
    End Sub

    Private Sub tooFrei_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tooFrei.Click
        DrawInterface.SetStatus(-1, False, 0, False, 10, True, 0, False, 0, False, 0, False)
    End Sub
End Class
