''' <summary>
''' A dialog for choosing the scale factor and origin before a DXF file is opened, showing the
''' drawing's extents divided by that factor. The caller passes the file name and bounding box to
''' SetBoundingBox, which either computes new defaults or keeps the stored ones. SetControls then
''' fills the labels and text boxes. The TextChanged handlers write user edits back into the shared
''' AS_FunktionsManger.DxfOeffnenProperties, and cmdStart hands the scaled, negated origin to
''' DrawInterface.FileOpenDxf. DrawInterface must be set before Start is clicked.
''' </summary>
Public Class frmDXF
    Private _DrawInterface As AS_DrawInterface

    Private _BoundingBox As AS_BoundingBox = New AS_BoundingBox
    ''' <summary>
    ''' While True, every TextChanged handler returns at once, so text written by code neither
    ''' re-enters SetControls nor overwrites the stored factor and origin.
    ''' </summary>
    Private _ControlsLocked As Boolean = False

    Public Property DrawInterface() As AS_DrawInterface
        Get
            Return Me._DrawInterface
        End Get
        Set(ByVal value As AS_DrawInterface)
            Me._DrawInterface = value
        End Set
    End Property

    Public Sub New()
        ' Locked during InitializeComponent because the designer's text assignments raise
        ' TextChanged before the form is ready.
        _ControlsLocked = True

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        _ControlsLocked = False

        'Multiling
        SetMultiling()
    End Sub

#Region "Multiling"
    Private Sub SetMultiling()

        AS_MultiLing.ControlsCheckStart()

        Me.Text = AS_MultiLing.Text("frmDXF", 1, ".dxf Datei öffnen", "", "frmDXF")
        Me.GroupBox1.Text = AS_MultiLing.Text("frmDXF", 2, "Ausdehnung", "", "GroupBox1")
        Me.grpNullpunkt.Text = AS_MultiLing.Text("frmDXF", 3, "Nullpunkt", "", "grpNullpunkt")
        Me.cmdStart.Text = AS_MultiLing.Text("frmDXF", 4, "Start", "", "cmdStart")

        If AS_MultiLing.ControlTextMissing("frmDXF", Me.Name, Me.Text, Me.Controls) Then
        End If
    End Sub
#End Region

    Public Sub SetBoundingBox(ByVal pFileName As String, ByVal pBoundingBox As AS_BoundingBox)
        Me._BoundingBox = pBoundingBox
        'FileName
        If AS_FunktionsManger.DxfOeffnenProperties.CurrFileName = pFileName Then
            SetControls(False)
        Else
            AS_FunktionsManger.DxfOeffnenProperties.CurrFileName = pFileName
            SetControls(True)
        End If
    End Sub

    Public Sub SetControls(ByVal setFaktor As Boolean)

        If setFaktor Then
            ' The larger of the X and Y extents picks the factor. For a box of 0..2500 by 0..800
            ' the value is 2500, which gives Faktor 1000; an extent of exactly 1000 still gives 1.
            Dim vergleichsMass As Double = Math.Max(_BoundingBox.MaxX - _BoundingBox.MinX, _BoundingBox.MaxY - _BoundingBox.MinY)
            Select Case vergleichsMass
                Case Is > 1000.0
                    AS_FunktionsManger.DxfOeffnenProperties.Faktor = 1000.0
                Case Else
                    AS_FunktionsManger.DxfOeffnenProperties.Faktor = 1.0
            End Select
        Else
            ' The floor of 0.01 keeps the divisions below away from zero.
            AS_FunktionsManger.DxfOeffnenProperties.Faktor = Math.Max(0.01, AS_FunktionsManger.DxfOeffnenProperties.Faktor)
        End If

        _ControlsLocked = True

        ' txtFaktor is skipped while it has focus so the user's typing is not overwritten.
        ' Otherwise the factor is rounded to one decimal, so 1000 shows as "1000" and 2.46 as
        ' "2.5".
        If Not Me.txtFaktor.Focused Then Me.txtFaktor.Text = Format(Math.Round(AS_FunktionsManger.DxfOeffnenProperties.Faktor * 10) / 10, "0.#")
        ' Extents are shown in scaled units: a width of 2500 with Faktor 1000 shows X = 2.5.
        Me.lblX.Text = "X = " & Mathe.FormatToInputString((_BoundingBox.MaxX - _BoundingBox.MinX) / AS_FunktionsManger.DxfOeffnenProperties.Faktor)
        Me.lblY.Text = "Y = " & Mathe.FormatToInputString((_BoundingBox.MaxY - _BoundingBox.MinY) / AS_FunktionsManger.DxfOeffnenProperties.Faktor)
        Me.lblZ.Text = "Z = " & Mathe.FormatToInputString((_BoundingBox.MaxZ - _BoundingBox.MinZ) / AS_FunktionsManger.DxfOeffnenProperties.Faktor)

        If setFaktor Then
            'Nullpunkt in Selektionsmittelpunkt
            Dim selX As Double = (_BoundingBox.MaxX + _BoundingBox.MinX) / 2
            Dim selWidth As Double = _BoundingBox.MaxX - _BoundingBox.MinX

            Dim selY As Double = (_BoundingBox.MaxY + _BoundingBox.MinY) / 2
            Dim selHeight As Double = _BoundingBox.MaxY - _BoundingBox.MinY

            Dim selZ As Double = (_BoundingBox.MaxZ + _BoundingBox.MinZ) / 2
            Dim selDepth As Double = _BoundingBox.MaxZ - _BoundingBox.MinZ

            ' An origin near zero snaps to zero: MinX 100 and MaxX 300 give centre 200 and width
            ' 200, and 200 < 400 sets selX to 0. MinX 5000 and MaxX 5200 give centre 5100, which
            ' is kept.
            If Math.Abs(selX) < selWidth * 2.0 Then selX = 0.0 'X = 0
            If Math.Abs(selY) < selHeight * 2.0 Then selY = 0.0 'Y = 0
            If Math.Abs(selZ) < selDepth * 2.0 Then selZ = 0.0 'Z = 0

            'Auf 10 runden
            AS_FunktionsManger.DxfOeffnenProperties.OriginX = CLng(selX / 10) * 10
            ' CLng rounds to the nearest whole number, so a centre of 5104 becomes 510.4, then
            ' 510, then 5100.
            AS_FunktionsManger.DxfOeffnenProperties.OriginY = CLng(selY / 10) * 10
            AS_FunktionsManger.DxfOeffnenProperties.OriginZ = CLng(selZ / 10) * 10
        End If

        ' The origin is stored in file units and shown divided by the factor, so 5100 with Faktor
        ' 1000 appears as 5.1.
        txtOriginX.Text = Mathe.FormatToInputString(AS_FunktionsManger.DxfOeffnenProperties.OriginX / AS_FunktionsManger.DxfOeffnenProperties.Faktor)
        txtOriginY.Text = Mathe.FormatToInputString(AS_FunktionsManger.DxfOeffnenProperties.OriginY / AS_FunktionsManger.DxfOeffnenProperties.Faktor)
        txtOriginZ.Text = Mathe.FormatToInputString(AS_FunktionsManger.DxfOeffnenProperties.OriginZ / AS_FunktionsManger.DxfOeffnenProperties.Faktor)

        _ControlsLocked = False
    End Sub

    Private Sub txtFaktor_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFaktor.TextChanged
        If _ControlsLocked Then Exit Sub
        ' Any parsed value below 0.01, including zero and negatives, is raised to 0.01.
        ' SetControls(False) then refreshes the extents and origin boxes, but not txtFaktor
        ' itself, since it has focus.
        Dim dbl As Double = Mathe.ToDouble(txtFaktor.Text)

        AS_FunktionsManger.DxfOeffnenProperties.Faktor = Math.Max(0.01, dbl)
        SetControls(False)
    End Sub

    Private Sub txtOriginX_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOriginX.TextChanged
        If _ControlsLocked Then Exit Sub

        ' The inverse of the display in SetControls: the typed value is multiplied back into file
        ' units. The origin handlers do not call SetControls, so the labels stay unchanged.
        AS_FunktionsManger.DxfOeffnenProperties.OriginX = Mathe.ToMeterFromInput(txtOriginX.Text) * AS_FunktionsManger.DxfOeffnenProperties.Faktor
    End Sub

    Private Sub txtOriginY_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOriginY.TextChanged
        If _ControlsLocked Then Exit Sub

        AS_FunktionsManger.DxfOeffnenProperties.OriginY = Mathe.ToMeterFromInput(txtOriginY.Text) * AS_FunktionsManger.DxfOeffnenProperties.Faktor
    End Sub

    Private Sub txtOriginZ_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOriginZ.TextChanged
        If _ControlsLocked Then Exit Sub

        AS_FunktionsManger.DxfOeffnenProperties.OriginZ = Mathe.ToMeterFromInput(txtOriginZ.Text) * AS_FunktionsManger.DxfOeffnenProperties.Faktor
    End Sub

    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click
        ' The origin goes out negated and scaled, so a stored OriginX of 5100 with Faktor 1000 is
        ' passed as -5.1 together with that factor.
        _DrawInterface.FileOpenDxf( _
            AS_FunktionsManger.DxfOeffnenProperties.CurrFileName, False, AS_FunktionsManger.DxfOeffnenProperties.Faktor, _
            New AS_Point3d(-AS_FunktionsManger.DxfOeffnenProperties.OriginX / AS_FunktionsManger.DxfOeffnenProperties.Faktor, _
                           -AS_FunktionsManger.DxfOeffnenProperties.OriginY / AS_FunktionsManger.DxfOeffnenProperties.Faktor, _
                           -AS_FunktionsManger.DxfOeffnenProperties.OriginZ / AS_FunktionsManger.DxfOeffnenProperties.Faktor))

        Me.Close()
    End Sub

    Private Sub txtFaktor_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles txtOriginZ.Enter, txtOriginY.Enter, txtOriginX.Enter, txtFaktor.Enter
        If TypeOf sender Is Windows.Forms.TextBox Then
            ' The highlight is applied only when the focus colour is not white. Leave applies the
            ' same test, so entering and leaving stay paired.
            If Not AS_Static.ColorFocus = Color.White Then
                Dim txtBox As TextBox = DirectCast(sender, Windows.Forms.TextBox)
                txtBox.BackColor = AS_Static.ColorFocus
            End If
        End If
    End Sub

    Private Sub txtFaktor_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
        Handles txtOriginZ.KeyPress, txtOriginY.KeyPress, txtOriginX.KeyPress, txtFaktor.KeyPress
        ' Backspace (8), comma, minus, period and the digits 48 to 57 pass through; every other
        ' typed key is swallowed.
        Select Case Asc(e.KeyChar)
            Case 8, Asc(","), Asc("-") : Exit Sub
            Case Asc(".") : Exit Sub
            Case Else
                If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
                    ' Der eingegebene Tastendruck ist für das Textfeld unzulässig
                    ' mit e.Handled = True wird dieser Tastendruck unterdrückt
                    e.Handled = True
                End If
        End Select
    End Sub

    Private Sub txtFaktor_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles txtOriginZ.Leave, txtOriginY.Leave, txtOriginX.Leave, txtFaktor.Leave
        If TypeOf sender Is Windows.Forms.TextBox Then
            If Not AS_Static.ColorFocus = Color.White Then
                Dim txtBox As TextBox = DirectCast(sender, Windows.Forms.TextBox)
                ' Restores the white background set aside by the Enter handler.
                txtBox.BackColor = Color.White
            End If
        End If
    End Sub
End Class
