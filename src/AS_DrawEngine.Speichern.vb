' Writes the drawing's model space into two binary file formats built from fixed 60-byte records,
' and passes layer access and rubber-line refresh on to the model space and element code. FileSave
' and FileSaveZim each fill one reusable byte buffer field by field with BitConverter. Each writes
' a block of header records first, then one record per element, and reports success as a Boolean
' while swallowing any exception. Both set the caller's three ByRef update flags to False before
' anything else, so the flags are False on success and on failure. RefreshRubberLine and
' RubberLineIsEnabled test the same condition (marking function in status 1), so a change to one
' should be made in the other.
Option Strict Off
Option Explicit On

Partial Public Class AS_DrawEngine

    ''' <summary>
    ''' Several names share a value. LineStart, LineNext, LineEnd and SetColorTempMarker reuse 0, 1,
    ''' 2 and 4 from Null, Zeichenkreis0_L, Zeichenkreis1_L and Zeichenkreis3_L. A comparison by
    ''' value cannot tell these apart, and ToString on such a value may print either name.
    ''' </summary>
    Enum AS_glToken
        Null = 0

        ''' <summary>
        ''' Each _L/_R pair uses one magnitude with opposite signs (1/-1 up to 4/-4), so the sign
        ''' alone separates the two members of a pair.
        ''' </summary>
        Zeichenkreis0_L = 1
        Zeichenkreis0_R = -1
        Zeichenkreis1_L = 2
        Zeichenkreis1_R = -2
        Zeichenkreis2_L = 3
        Zeichenkreis2_R = -3
        Zeichenkreis3_L = 4
        Zeichenkreis3_R = -4

        ''' <summary>
        ''' These four take 21 to 24, which is 20 plus the magnitude of the matching _L/_R pair
        ''' above.
        ''' </summary>
        Zeichenkreis0 = 21
        Zeichenkreis1 = 22
        Zeichenkreis2 = 23
        Zeichenkreis3 = 24

        InKreis = 9
        Winkel = 10
        Z_Achse = 11
        Achse = 12

        ' Vorschau-Kennungen (glPreviewVertexes.Kenn), von UpdatePreview gelesen
        LineStart = 0
        LineNext = 1
        LineEnd = 2
        SetColorTempMarker = 4
        SetLineWidth = 5
        ' Pickbereiche des Zeichenkreuzes
        CreukreisMiddle = 30
        CreukreisWinkel = 31
        CreukreisZ_Achse = 32
        Drehachse = 33
        InPoint_Move_Z = 34
        Z_Pfeil = 35
        ''' <summary>
        ''' The InOrdinate_00 group fills 40 to 51 in blocks of three: a base value, then _m, then
        ''' _P. X, X_90, Y and Y_90 each start one block, at 40, 43, 46 and 49.
        ''' </summary>
        InOrdinate_00_X = 40
        InOrdinate_00_X_m = 41
        InOrdinate_00_X_P = 42
        InOrdinate_00_X_90 = 43
        InOrdinate_00_X_90_m = 44
        InOrdinate_00_X_90_P = 45
        InOrdinate_00_Y = 46
        InOrdinate_00_Y_m = 47
        InOrdinate_00_Y_P = 48
        InOrdinate_00_Y_90 = 49
        InOrdinate_00_Y_90_m = 50
        InOrdinate_00_Y_90_P = 51
    End Enum

    ''' <summary>
    ''' Punkt1 to Punkt3 are aliases with the same values as Point1 to Point3, so both spellings
    ''' compare equal and can be mixed.
    ''' </summary>
    Enum AS_Axis3Punkte
        None = 0
        Point1 = 1
        Point2 = 2
        Point3 = 3
        Punkt1 = Point1
        Punkt2 = Point2
        Punkt3 = Point3
    End Enum

    ''' <summary>
    ''' Line, Rectangle and Polygon alias RubberLine, RubberRechteck and RubberZaun with identical
    ''' values.
    ''' </summary>
    Public Enum AS_RubberLineType
        None = 0
        RubberLine = 1
        RubberRechteck = 2
        RubberZaun = 3
        Line = RubberLine
        Rectangle = RubberRechteck
        Polygon = RubberZaun
    End Enum

    ''' <summary>
    ''' Value type holding three integers; assigning it copies all three fields.
    ''' </summary>
    Structure AS_LineProperties
        Dim ColorIndex As Integer
        Dim LineWidth As Integer
        Dim LineStyle As Integer
    End Structure

    ''' <summary>
    ''' Writes four header records and then one 60-byte record per element of
    ''' ModelSpace.GetSaveData. It returns True only when every record was written, and False after
    ''' any exception.
    ''' </summary>
    Public Function FileSave(ByVal strFilename As String, ByRef pUpdateControls As Boolean, ByRef pUpdatePosition As Boolean, ByRef pUpdateDisplay As Boolean) As Boolean
        'nach dem Speichern soll die Positionanzeige nicht laufen

        pUpdateControls = False
        pUpdatePosition = False
        pUpdateDisplay = False

        'Elemente
        Dim liAnzahl, liINDEX, liDataLen As Integer
        ' Every record this method writes has 60 bytes: seven 4-byte floating values at offsets 0
        ' to 27, then eight 4-byte integers at offsets 28 to 59.
        Dim lCountElementBytes As Integer = 60
        Dim byteArr(lCountElementBytes - 1) As Byte
        Dim byteZw() As Byte = Nothing
        Dim lbyteArrData() As Byte = Nothing
        Dim liDatenGesamt As Integer
        Dim pData As System.Collections.SortedList = Nothing
        ' The SortedList passed here is the one later indexed by Nr11 for Kenn 259 records, so
        ' GetSaveData is expected to fill it with the byte blobs those records refer to.
        Dim pASData() As AS_Panel.AS_SaveData = ModelSpace.GetSaveData(pData)
        Dim lYDrehFaktor As Integer
        Dim lErsterElementDatenByte As Integer

        'Kopfdaten schreiben
        liAnzahl = UBound(pASData) + 1
        lYDrehFaktor = 0
        liDatenGesamt = 0
        liDataLen = 0
        ' liINDEX carries the element count into header record 0. For example, 250 elements store
        ' 250.0 as that record's first Single.
        liINDEX = liAnzahl
        ' Written as Nr11 of header record 0. It also sets the header size: the loop below runs
        ' from 0 to 2 + 1, giving four header records (240 bytes) before the first element record.
        lErsterElementDatenByte = 1

        Try
            ' FileMode.Create creates the file or truncates an existing one. The Using block
            ' closes the stream both on the Return below and when an exception leaves the block.
            Using writer As System.IO.FileStream = New System.IO.FileStream(strFilename, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.Read)
                Dim liCount, liByte As Integer

                Dim lfX1, lfY1, lfZ1, lfX2, lfY2, lfZ2, lfWnkl As Single

                lfX1 = 0
                lfY1 = 0
                lfX2 = 0
                lfY2 = 0
                lfZ1 = 0
                lfZ2 = 0
                lfWnkl = 0
                Dim lNr11 As Integer = 0
                Dim lKenn As Integer = 0
                Dim lNr1Spnr As Integer = 0
                Dim lVorig As Integer = 0
                Dim lFarbIndex As Integer = 0
                Dim laySP As Integer = 0
                Dim lSicht As Integer = 0
                Dim lSt_art As Integer = 0

                For lINDEX As Integer = 0 To 2 + lErsterElementDatenByte
                    ' Every field is reset for each header record, so records 1 to 3 come out as
                    ' 60 zero bytes.
                    lfX1 = 0
                    lfY1 = 0
                    lfX2 = 0
                    lfY2 = 0
                    lfZ1 = 0
                    lfZ2 = 0
                    lfWnkl = 0
                    lNr11 = 0
                    lKenn = 0
                    lNr1Spnr = 0
                    lVorig = 0
                    lFarbIndex = 0
                    laySP = 0
                    lSicht = 0
                    lSt_art = 0


                    Select Case lINDEX
                        ' Record 0 holds the element count as a Single in X1 and
                        ' lErsterElementDatenByte in the Nr11 slot at offsets 28 to 31.
                        Case 0
                            lfX1 = liINDEX
                            lNr11 = lErsterElementDatenByte
                        Case 3
                            lfX1 = 0
                            lfY1 = 0
                            lfX2 = 0
                            lfY2 = 0
                            lfZ1 = 0
                            lfZ2 = 0
                            lfWnkl = 0
                            lNr11 = 0
                            lKenn = 0
                            lNr1Spnr = 0
                            lVorig = 0
                            lFarbIndex = 0
                            laySP = 0
                            lSicht = 0
                            lSt_art = 0

                        Case 4
                            'BoundingBox
                            With Me.ModelSpace.BoundingBox
                                lfX1 = .MinX
                                lfY1 = -.MaxY
                                lfX2 = .MaxX
                                lfY2 = -.MinY
                                lfZ1 = 0
                                lfZ2 = 0

                                laySP = 0
                                lSicht = 0
                                lSt_art = 0

                            End With
                    End Select

                    ' Header records pack X1, Y1, X2, Y2, Z1, Z2 in that order. Element records
                    ' below pack X1, Y1, Z1, X2, Y2, Z2, so a reader must use a different layout
                    ' for the two parts.
                    byteZw = BitConverter.GetBytes(lfX1)
                    byteArr(0) = byteZw(0)
                    byteArr(1) = byteZw(1)
                    byteArr(2) = byteZw(2)
                    byteArr(3) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lfY1)
                    byteArr(4) = byteZw(0)
                    byteArr(5) = byteZw(1)
                    byteArr(6) = byteZw(2)
                    byteArr(7) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lfX2)
                    byteArr(8) = byteZw(0)
                    byteArr(9) = byteZw(1)
                    byteArr(10) = byteZw(2)
                    byteArr(11) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lfY2)
                    byteArr(12) = byteZw(0)
                    byteArr(13) = byteZw(1)
                    byteArr(14) = byteZw(2)
                    byteArr(15) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lfZ1)
                    byteArr(16) = byteZw(0)
                    byteArr(17) = byteZw(1)
                    byteArr(18) = byteZw(2)
                    byteArr(19) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lfZ2)
                    byteArr(20) = byteZw(0)
                    byteArr(21) = byteZw(1)
                    byteArr(22) = byteZw(2)
                    byteArr(23) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lfWnkl)
                    byteArr(24) = byteZw(0)
                    byteArr(25) = byteZw(1)
                    byteArr(26) = byteZw(2)
                    byteArr(27) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lNr11)
                    byteArr(28) = byteZw(0)
                    byteArr(29) = byteZw(1)
                    byteArr(30) = byteZw(2)
                    byteArr(31) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lKenn)
                    byteArr(32) = byteZw(0)
                    byteArr(33) = byteZw(1)
                    byteArr(34) = byteZw(2)
                    byteArr(35) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lNr1Spnr)
                    byteArr(36) = byteZw(0)
                    byteArr(37) = byteZw(1)
                    byteArr(38) = byteZw(2)
                    byteArr(39) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lVorig)
                    byteArr(40) = byteZw(0)
                    byteArr(41) = byteZw(1)
                    byteArr(42) = byteZw(2)
                    byteArr(43) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lFarbIndex)
                    byteArr(44) = byteZw(0)
                    byteArr(45) = byteZw(1)
                    byteArr(46) = byteZw(2)
                    byteArr(47) = byteZw(3)

                    byteZw = BitConverter.GetBytes(laySP)
                    byteArr(48) = byteZw(0)
                    byteArr(49) = byteZw(1)
                    byteArr(50) = byteZw(2)
                    byteArr(51) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lSicht)
                    byteArr(52) = byteZw(0)
                    byteArr(53) = byteZw(1)
                    byteArr(54) = byteZw(2)
                    byteArr(55) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lSt_art)
                    byteArr(56) = byteZw(0)
                    byteArr(57) = byteZw(1)
                    byteArr(58) = byteZw(2)
                    byteArr(59) = byteZw(3)

                    ' The same 60-byte buffer is refilled and written once per header record.
                    writer.Write(byteArr, 0, lCountElementBytes)

                Next

                ' One 60-byte record per entry of pASData, written in array order.
                For liCount = 0 To liAnzahl - 1
                    Select Case pASData(liCount).Kenn
                        ' Kenn 259 starts a variable-length byte blob and 260 continues it, 52
                        ' blob bytes per record. For example, a 120-byte blob gives a 259 record
                        ' with bytes 0 to 51 and remaining length 120. Next comes a 260 record
                        ' with bytes 52 to 103 and length 68, then a 260 record with bytes 104 to
                        ' 119 and length 16.
                        Case 259, 260
                            If pASData(liCount).Kenn = 259 Then
                                ' Only a 259 loads a blob, looked up by its Nr11, and Nr1_spnr
                                ' gives the blob's total length. The 260 records reuse the blob,
                                ' offset and length left by the record before, so they must come
                                ' after their 259 and before the next 259.
                                lbyteArrData = pData.Item(pASData(liCount).Nr11)
                                liDatenGesamt = 0
                                liDataLen = pASData(liCount).Nr1_spnr
                            Else
                                ' Moves the read offset forward by one chunk and lowers the
                                ' remaining length by the same amount, so the pair always adds up
                                ' to the blob length.
                                liDatenGesamt = liDatenGesamt + 52
                                liDataLen = liDataLen - 52
                            End If

                            ' Copies at most 52 bytes, or fewer for the last chunk. When the
                            ' remaining length is zero or negative, Math.Min gives a count of zero
                            ' or less and nothing is copied.
                            For liByte = 0 To Math.Min(52, liDataLen) - 1
                                If liByte < 28 Then
                                    byteArr(liByte) = lbyteArrData(liDatenGesamt + liByte)
                                Else
                                    ' Chunk bytes 28 to 51 go to record offsets 36 to 59. Offsets
                                    ' 28 to 35 stay free for the remaining length and the Kenn
                                    ' written next.
                                    byteArr(liByte + 8) = lbyteArrData(liDatenGesamt + liByte)
                                End If
                            Next

                            'SPNR ersetzen
                            byteZw = BitConverter.GetBytes(liDataLen)
                            ' The length written is the remaining length before this chunk, not
                            ' the chunk size: 120, then 68, then 16 in the example above.
                            byteArr(28) = byteZw(0)
                            byteArr(29) = byteZw(1)
                            byteArr(30) = byteZw(2)
                            byteArr(31) = byteZw(3)

                            'Kenn ersetzen
                            byteZw = BitConverter.GetBytes(pASData(liCount).Kenn)
                            byteArr(32) = byteZw(0)
                            byteArr(33) = byteZw(1)
                            byteArr(34) = byteZw(2)
                            byteArr(35) = byteZw(3)
                        ' Ordinary elements: each field of the save data goes to its fixed slot in
                        ' the order X1, Y1, Z1, X2, Y2, Z2, Wnkl, Nr11, Kenn, Nr1_spnr, Vorig,
                        ' Farb, Layer, Sicht, St_art.
                        Case Else
                            ' Only the first four bytes of each GetBytes result are copied, so
                            ' every field must be a 4-byte type for the record to stay consistent.
                            byteZw = BitConverter.GetBytes(pASData(liCount).X1)
                            byteArr(0) = byteZw(0)
                            byteArr(1) = byteZw(1)
                            byteArr(2) = byteZw(2)
                            byteArr(3) = byteZw(3)

                            byteZw = BitConverter.GetBytes(pASData(liCount).Y1)
                            byteArr(4) = byteZw(0)
                            byteArr(5) = byteZw(1)
                            byteArr(6) = byteZw(2)
                            byteArr(7) = byteZw(3)

                            byteZw = BitConverter.GetBytes(pASData(liCount).Z1)
                            byteArr(8) = byteZw(0)
                            byteArr(9) = byteZw(1)
                            byteArr(10) = byteZw(2)
                            byteArr(11) = byteZw(3)

                            byteZw = BitConverter.GetBytes(pASData(liCount).X2)
                            byteArr(12) = byteZw(0)
                            byteArr(13) = byteZw(1)
                            byteArr(14) = byteZw(2)
                            byteArr(15) = byteZw(3)

                            byteZw = BitConverter.GetBytes(pASData(liCount).Y2)
                            byteArr(16) = byteZw(0)
                            byteArr(17) = byteZw(1)
                            byteArr(18) = byteZw(2)
                            byteArr(19) = byteZw(3)

                            byteZw = BitConverter.GetBytes(pASData(liCount).Z2)
                            byteArr(20) = byteZw(0)
                            byteArr(21) = byteZw(1)
                            byteArr(22) = byteZw(2)
                            byteArr(23) = byteZw(3)

                            byteZw = BitConverter.GetBytes(pASData(liCount).Wnkl)
                            byteArr(24) = byteZw(0)
                            byteArr(25) = byteZw(1)
                            byteArr(26) = byteZw(2)
                            byteArr(27) = byteZw(3)

                            byteZw = BitConverter.GetBytes(pASData(liCount).Nr11)
                            byteArr(28) = byteZw(0)
                            byteArr(29) = byteZw(1)
                            byteArr(30) = byteZw(2)
                            byteArr(31) = byteZw(3)

                            byteZw = BitConverter.GetBytes(pASData(liCount).Kenn)
                            byteArr(32) = byteZw(0)
                            byteArr(33) = byteZw(1)
                            byteArr(34) = byteZw(2)
                            byteArr(35) = byteZw(3)

                            byteZw = BitConverter.GetBytes(pASData(liCount).Nr1_spnr)
                            byteArr(36) = byteZw(0)
                            byteArr(37) = byteZw(1)
                            byteArr(38) = byteZw(2)
                            byteArr(39) = byteZw(3)

                            byteZw = BitConverter.GetBytes(pASData(liCount).Vorig)
                            byteArr(40) = byteZw(0)
                            byteArr(41) = byteZw(1)
                            byteArr(42) = byteZw(2)
                            byteArr(43) = byteZw(3)

                            byteZw = BitConverter.GetBytes(pASData(liCount).Farb)
                            byteArr(44) = byteZw(0)
                            byteArr(45) = byteZw(1)
                            byteArr(46) = byteZw(2)
                            byteArr(47) = byteZw(3)

                            byteZw = BitConverter.GetBytes(pASData(liCount).Layer)
                            byteArr(48) = byteZw(0)
                            byteArr(49) = byteZw(1)
                            byteArr(50) = byteZw(2)
                            byteArr(51) = byteZw(3)

                            byteZw = BitConverter.GetBytes(pASData(liCount).Sicht)
                            byteArr(52) = byteZw(0)
                            byteArr(53) = byteZw(1)
                            byteArr(54) = byteZw(2)
                            byteArr(55) = byteZw(3)

                            byteZw = BitConverter.GetBytes(pASData(liCount).St_art)
                            byteArr(56) = byteZw(0)
                            byteArr(57) = byteZw(1)
                            byteArr(58) = byteZw(2)
                            byteArr(59) = byteZw(3)
                    End Select

                    ' Blob chunks and ordinary elements both end up as exactly 60 bytes in the
                    ' file.
                    writer.Write(byteArr, 0, lCountElementBytes)
                Next
                ' Cleared only after every record was written, so an exception leaves the dirty
                ' flag as it was.
                _FileSaveIsDirty = False 'FileSave
                ' Returning inside the Using disposes the stream first, which flushes the written
                ' bytes to the file.
                Return True
            End Using
        Catch
        End Try

        ' Reached only through the empty Catch, which swallows every exception, such as file
        ' access errors, a missing blob key or an index error. Because of FileMode.Create, the
        ' target file may already be truncated or partly written at this point.
        Return False
    End Function

    ''' <summary>
    ''' Writes the export format: a pass that links elements into two chains, then five header
    ''' records, then one 60-byte record per exported element.
    ''' </summary>
    Public Function FileSaveZim(ByVal strFilename As String, ByRef pUpdateControls As Boolean, ByRef pUpdatePosition As Boolean, ByRef pUpdateDisplay As Boolean) As Boolean

        pUpdateControls = False
        pUpdatePosition = False
        pUpdateDisplay = False

        Dim lCountElementBytes As Integer = 60
        Dim byteArr(lCountElementBytes - 1) As Byte
        Dim byteZw() As Byte
        Dim ASData() As AS_Panel.AS_ExportData = ModelSpace.GetASData()
        ' lUBound is used both as the element record count and as the loop limit, so indices 0 to
        ' lUBound - 1 are written.
        Dim lUBound As Integer = UBound(ASData)
        Dim liCounterZim As Integer
        Dim lSchnittIndex As Integer 'Schnittindex

        'Striping-Indizes
        Dim liStripingCount_K1 As Integer = 0
        Dim liStripingCount_K2 As Integer = 0
        Dim liStripingLeft_K1Index As Integer = 0
        Dim liStripingRight_K1Index As Integer = 0
        Dim liStripingFirstRight_K1Index As Integer = 0
        Dim liStripingLeft_K2Index As Integer = 0
        Dim liStripingRight_K2Index As Integer = 0
        Dim liStripingFirstRight_K2Index As Integer = 0

        ' Builds two chains of elements whose SchnittIndex is 0, split by kenn_sp. Indices are
        ' stored 1-based so that 0 can mean no chain member yet.
        For i As Integer = 0 To lUBound - 1
            Select Case ASData(i).SchnittIndex
                ' SchnittIndex -1 and every value other than 0 leave the element out of both
                ' chains.
                Case -1

                Case 0
                    ' Elements with kenn_sp above 200 form the K2 chain. All others, including
                    ' exactly 200, form the K1 chain.
                    If ASData(i).kenn_sp > 200 Then
                        ' The first member sets left, right and last-seen to its own 1-based
                        ' index, and its vorig_sp is left unchanged.
                        If liStripingLeft_K2Index = 0 Then
                            liStripingLeft_K2Index = i + 1
                            liStripingRight_K2Index = i + 1
                            liStripingFirstRight_K2Index = i + 1
                        Else
                            liStripingRight_K2Index = i + 1
                            ' Each later member gets the 1-based index of the previous member in
                            ' vorig_sp, which makes a backward-linked chain. For example, K1
                            ' members at i = 3, 7 and 9 give Left 4, vorig_sp 4 at i = 7 and 8 at
                            ' i = 9, and Right 10.
                            ASData(i).vorig_sp = liStripingFirstRight_K2Index
                            liStripingFirstRight_K2Index = i + 1
                        End If
                    Else
                        If liStripingLeft_K1Index = 0 Then
                            liStripingLeft_K1Index = i + 1
                            liStripingRight_K1Index = i + 1
                            liStripingFirstRight_K1Index = i + 1
                        Else
                            liStripingRight_K1Index = i + 1
                            ASData(i).vorig_sp = liStripingFirstRight_K1Index
                            liStripingFirstRight_K1Index = i + 1
                        End If
                    End If
            End Select
        Next

        ' The element count, stored negated in header record 0 below, whereas FileSave stores its
        ' count as a positive value.
        liCounterZim = lUBound

        ' Stored as Nr11 of header record 0. It also makes the header loop run 0 to 4, so five
        ' header records (300 bytes) come before the first element record.
        lSchnittIndex = 2

        Try

            Using writer As System.IO.FileStream = New System.IO.FileStream(strFilename, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.Read)
                Dim lzimCountIndex As Integer

                Dim lfX1, lfY1, lfZ1, lfX2, lfY2, lfZ2, lfWnkl As Single

                lfX1 = 0
                lfY1 = 0
                lfX2 = 0
                lfY2 = 0
                lfZ1 = 0
                lfZ2 = 0
                lfWnkl = 0

                Dim lNr11 As Integer = 0
                Dim lKenn As Integer = 0
                Dim lNr1Spnr As Integer = 0
                Dim lVorig As Integer = 0
                Dim lFarbIndex As Integer = 0
                Dim laySP As Integer = 0
                Dim lSicht As Integer = 0
                Dim lSt_art As Integer = 0

                For lImportCount As Integer = 0 To 2 + lSchnittIndex

                    ' All fields are reset for each header record, so records 1 to 3 are written
                    ' as 60 zero bytes.
                    lfX1 = 0
                    lfY1 = 0
                    lfX2 = 0
                    lfY2 = 0
                    lfZ1 = 0
                    lfZ2 = 0
                    lfWnkl = 0
                    lNr11 = 0
                    lKenn = 0
                    lNr1Spnr = 0
                    lVorig = 0
                    lFarbIndex = 0
                    laySP = 0
                    lSicht = 0
                    lSt_art = 0

                    Select Case lImportCount
                        Case 0
                            ' A count of 120 elements is written as -120.0 in the first Single of
                            ' the file.
                            lfX1 = -liCounterZim

                            lNr11 = lSchnittIndex
                        Case 3
                            lfX1 = 0
                            lfY1 = 0
                            lfX2 = 0
                            lfY2 = 0
                            lfZ1 = 0
                            lfZ2 = 0
                            lfWnkl = 0
                            lNr11 = 0
                            lKenn = 0
                            lNr1Spnr = 0
                            lVorig = 0
                            lFarbIndex = 0
                            laySP = 0
                            lSicht = 0
                            lSt_art = 0

                        ' The fifth header record carries the bounding box and the chain indices
                        ' collected in the first pass.
                        Case 4
                            'BoundingBox und Striping-Indizes
                            With Me.ModelSpace.BoundingBox
                                lfX1 = .MinX
                                ' Y is negated and the bounds swapped, so Y1 stays below Y2. For
                                ' example, MinY 10 and MaxY 50 give Y1 = -50 and Y2 = -10.
                                lfY1 = -.MaxY
                                lfX2 = .MaxX
                                lfY2 = -.MinY
                                lfZ1 = 0
                                lfZ2 = 0

                                ' This index is stored in a Single slot. It converts exactly as
                                ' long as it stays at or below 16,777,216.
                                lfWnkl = liStripingLeft_K2Index
                                ' Slot mapping: Nr11 gets K1 left, Kenn gets K1 right, Nr1Spnr
                                ' gets K1 last-seen, Vorig gets K2 last-seen and FarbIndex gets K2
                                ' right. A reader must use this same assignment.
                                lNr11 = liStripingLeft_K1Index
                                lKenn = liStripingRight_K1Index
                                lNr1Spnr = liStripingFirstRight_K1Index
                                lVorig = liStripingFirstRight_K2Index
                                lFarbIndex = liStripingRight_K2Index
                                laySP = 0
                                lSicht = 0
                                lSt_art = 0

                            End With
                    End Select

                    ' Header records use the same X1, Y1, X2, Y2, Z1, Z2 layout as in FileSave.
                    byteZw = BitConverter.GetBytes(lfX1)
                    byteArr(0) = byteZw(0)
                    byteArr(1) = byteZw(1)
                    byteArr(2) = byteZw(2)
                    byteArr(3) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lfY1)
                    byteArr(4) = byteZw(0)
                    byteArr(5) = byteZw(1)
                    byteArr(6) = byteZw(2)
                    byteArr(7) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lfX2)
                    byteArr(8) = byteZw(0)
                    byteArr(9) = byteZw(1)
                    byteArr(10) = byteZw(2)
                    byteArr(11) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lfY2)
                    byteArr(12) = byteZw(0)
                    byteArr(13) = byteZw(1)
                    byteArr(14) = byteZw(2)
                    byteArr(15) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lfZ1)
                    byteArr(16) = byteZw(0)
                    byteArr(17) = byteZw(1)
                    byteArr(18) = byteZw(2)
                    byteArr(19) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lfZ2)
                    byteArr(20) = byteZw(0)
                    byteArr(21) = byteZw(1)
                    byteArr(22) = byteZw(2)
                    byteArr(23) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lfWnkl)
                    byteArr(24) = byteZw(0)
                    byteArr(25) = byteZw(1)
                    byteArr(26) = byteZw(2)
                    byteArr(27) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lNr11)
                    byteArr(28) = byteZw(0)
                    byteArr(29) = byteZw(1)
                    byteArr(30) = byteZw(2)
                    byteArr(31) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lKenn)
                    byteArr(32) = byteZw(0)
                    byteArr(33) = byteZw(1)
                    byteArr(34) = byteZw(2)
                    byteArr(35) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lNr1Spnr)
                    byteArr(36) = byteZw(0)
                    byteArr(37) = byteZw(1)
                    byteArr(38) = byteZw(2)
                    byteArr(39) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lVorig)
                    byteArr(40) = byteZw(0)
                    byteArr(41) = byteZw(1)
                    byteArr(42) = byteZw(2)
                    byteArr(43) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lFarbIndex)
                    byteArr(44) = byteZw(0)
                    byteArr(45) = byteZw(1)
                    byteArr(46) = byteZw(2)
                    byteArr(47) = byteZw(3)

                    byteZw = BitConverter.GetBytes(laySP)
                    byteArr(48) = byteZw(0)
                    byteArr(49) = byteZw(1)
                    byteArr(50) = byteZw(2)
                    byteArr(51) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lSicht)
                    byteArr(52) = byteZw(0)
                    byteArr(53) = byteZw(1)
                    byteArr(54) = byteZw(2)
                    byteArr(55) = byteZw(3)

                    byteZw = BitConverter.GetBytes(lSt_art)
                    byteArr(56) = byteZw(0)
                    byteArr(57) = byteZw(1)
                    byteArr(58) = byteZw(2)
                    byteArr(59) = byteZw(3)

                    writer.Write(byteArr, 0, lCountElementBytes)
                Next

                ' Element records take their fields in the order w1, h1, t1, w2, h2, t2, wnkl,
                ' then the eight integers from nr11_sp to st_art_sp. The vorig_sp values already
                ' include the chain links set in the first pass.
                For lzimCountIndex = 0 To lUBound - 1
                    byteZw = BitConverter.GetBytes(ASData(lzimCountIndex).w1_sp)
                    byteArr(0) = byteZw(0)
                    byteArr(1) = byteZw(1)
                    byteArr(2) = byteZw(2)
                    byteArr(3) = byteZw(3)

                    byteZw = BitConverter.GetBytes(ASData(lzimCountIndex).h1_sp)
                    byteArr(4) = byteZw(0)
                    byteArr(5) = byteZw(1)
                    byteArr(6) = byteZw(2)
                    byteArr(7) = byteZw(3)

                    byteZw = BitConverter.GetBytes(ASData(lzimCountIndex).t1_sp)
                    byteArr(8) = byteZw(0)
                    byteArr(9) = byteZw(1)
                    byteArr(10) = byteZw(2)
                    byteArr(11) = byteZw(3)

                    byteZw = BitConverter.GetBytes(ASData(lzimCountIndex).w2_sp)
                    byteArr(12) = byteZw(0)
                    byteArr(13) = byteZw(1)
                    byteArr(14) = byteZw(2)
                    byteArr(15) = byteZw(3)

                    byteZw = BitConverter.GetBytes(ASData(lzimCountIndex).h2_sp)
                    byteArr(16) = byteZw(0)
                    byteArr(17) = byteZw(1)
                    byteArr(18) = byteZw(2)
                    byteArr(19) = byteZw(3)

                    byteZw = BitConverter.GetBytes(ASData(lzimCountIndex).t2_sp)
                    byteArr(20) = byteZw(0)
                    byteArr(21) = byteZw(1)
                    byteArr(22) = byteZw(2)
                    byteArr(23) = byteZw(3)

                    byteZw = BitConverter.GetBytes(ASData(lzimCountIndex).wnkl_sp)
                    byteArr(24) = byteZw(0)
                    byteArr(25) = byteZw(1)
                    byteArr(26) = byteZw(2)
                    byteArr(27) = byteZw(3)

                    byteZw = BitConverter.GetBytes(ASData(lzimCountIndex).nr11_sp)
                    byteArr(28) = byteZw(0)
                    byteArr(29) = byteZw(1)
                    byteArr(30) = byteZw(2)
                    byteArr(31) = byteZw(3)

                    byteZw = BitConverter.GetBytes(ASData(lzimCountIndex).kenn_sp)
                    byteArr(32) = byteZw(0)
                    byteArr(33) = byteZw(1)
                    byteArr(34) = byteZw(2)
                    byteArr(35) = byteZw(3)

                    byteZw = BitConverter.GetBytes(ASData(lzimCountIndex).nr1_spnr_sp)
                    byteArr(36) = byteZw(0)
                    byteArr(37) = byteZw(1)
                    byteArr(38) = byteZw(2)
                    byteArr(39) = byteZw(3)

                    byteZw = BitConverter.GetBytes(ASData(lzimCountIndex).vorig_sp)
                    byteArr(40) = byteZw(0)
                    byteArr(41) = byteZw(1)
                    byteArr(42) = byteZw(2)
                    byteArr(43) = byteZw(3)

                    byteZw = BitConverter.GetBytes(ASData(lzimCountIndex).farb_sp)
                    byteArr(44) = byteZw(0)
                    byteArr(45) = byteZw(1)
                    byteArr(46) = byteZw(2)
                    byteArr(47) = byteZw(3)

                    byteZw = BitConverter.GetBytes(ASData(lzimCountIndex).layer_sp)
                    byteArr(48) = byteZw(0)
                    byteArr(49) = byteZw(1)
                    byteArr(50) = byteZw(2)
                    byteArr(51) = byteZw(3)

                    byteZw = BitConverter.GetBytes(ASData(lzimCountIndex).sicht_sp)
                    byteArr(52) = byteZw(0)
                    byteArr(53) = byteZw(1)
                    byteArr(54) = byteZw(2)
                    byteArr(55) = byteZw(3)

                    byteZw = BitConverter.GetBytes(ASData(lzimCountIndex).st_art_sp)
                    byteArr(56) = byteZw(0)
                    byteArr(57) = byteZw(1)
                    byteArr(58) = byteZw(2)
                    byteArr(59) = byteZw(3)

                    writer.Write(byteArr, 0, lCountElementBytes)

                Next
                ' On an exception control falls past the Catch to the end of the function with no
                ' Return, so the caller gets the default False. This method does not change
                ' _FileSaveIsDirty in either case.
                Return True
            End Using

        Catch
        End Try


    End Function

    ''' <summary>
    ''' Passes the caller's references straight to ModelSpace, which fills the active layer ID and
    ''' the three lists.
    ''' </summary>
    Public Sub GetLayers(ByRef pAktiveLayerID As Integer, ByRef pLayers As ArrayList, ByRef pDxfLayers As ArrayList, ByRef pEntityVisibility As ArrayList)
        ModelSpace.GetLayers(pAktiveLayerID, pLayers, pDxfLayers, pEntityVisibility)
    End Sub

    ''' <summary>
    ''' Passes the layer setup to ModelSpace, which may set pUpdateDisplay to request a redraw.
    ''' </summary>
    Public Sub SetLayers(ByVal pAktiveLayerID As Integer, ByVal pLayers As ArrayList, ByVal pDxfLayers As ArrayList, ByVal pEntityVisibility As ArrayList, ByRef pUpdateDisplay As Boolean)
        ModelSpace.SetLayers(pAktiveLayerID, pLayers, pDxfLayers, pEntityVisibility, pUpdateDisplay)
    End Sub

    ''' <summary>
    ''' While a marked element is in status 1, repeats a mouse move at the last stored
    ''' MouseWheelX/MouseWheelY position so the rubber line is drawn again. Otherwise it does
    ''' nothing.
    ''' </summary>
    Public Sub RefreshRubberLine()

        Select Case AS_FunktionsManger.FunktionType
            Case AS_FunktionsManger.AS_FunktionType.Markieren
                ' Same condition as in RubberLineIsEnabled.
                If AS_FunktionsManger.ElementProperties.Status = 1 Then
                    'in der Modify-Phase oder -Transformation

                    AS_Element.Mouse_Click_or_Move(Me, True, MouseWheelX, MouseWheelY, False, False, False, False)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' True only for the marking function with ElementProperties.Status = 1.
    ''' </summary>
    Public Function RubberLineIsEnabled() As Boolean
        Select Case AS_FunktionsManger.FunktionType
            Case AS_FunktionsManger.AS_FunktionType.Markieren
                If AS_FunktionsManger.ElementProperties.Status = 1 Then
                    Return True
                Else

                End If
            ' Every other path ends without a Return, so the function yields the Boolean default
            ' False.
            Case Else

        End Select
    End Function


End Class
