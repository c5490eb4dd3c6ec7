' Loads two binary drawing file formats into the engine's ModelSpace, then resets the view.
' ViewerFileOpen reads 24-byte records in one pass: text records fill the project properties and
' the texture table, and geometry records build AS_ViewerObject panels, each added to ModelSpace
' when the next panel starts or the file ends. FileOpen reads 60-byte records in two passes. The
' first pass collects AS_SaveData entries and UTF-16 strings; the second turns them into planes,
' layers, fonts, plates, polylines, lines, circles and texts. Both methods then update the model,
' reset the crosshair, set the current plan and zoom to fit, and both write shared state through
' AS_FunktionsManger's global properties.
Imports System.Text
Imports Tao.OpenGl

Partial Public Class AS_DrawEngine


#Region " Member-Daten "


#End Region

#Region "U N U S E D --> OLD Viewer-File"

    ''' <summary>
    ''' Reads the 24-byte record format and returns True only if at least one panel (code 10 record)
    ''' was found and added. Text records and geometry records can be interleaved, because each
    ''' record carries its own code in its first four bytes.
    ''' </summary>
    Public Function ViewerFileOpen(ByVal pFilename As String) As Boolean

        ' Each record is a 4-byte Int32 code followed by 20 payload bytes, which hold either text
        ' or five Singles.
        Dim mSaveDataLength As Integer = 24
        Dim mySaveByteArray(mSaveDataLength - 1) As Byte

        Dim mySaveValue As Integer
        ' Collects text that is split over several records until an end record (last digit 2)
        ' arrives.
        Dim myTextString As Text.StringBuilder = New Text.StringBuilder

        Dim myNr1Lauf As Integer
        Dim myTxt As String

        ' The panel being filled. It stays Nothing until the first code 10 record, and vertex
        ' records are added to whatever panel the most recent code 10 record created.
        Dim myPanel As AS_ViewerObject = Nothing

        Dim myLaenge As Integer
        Dim myRecordCount As Integer

        Dim i, iy, myTextlength, my1, my2, myGeschoss As Integer
        Dim X, Y, Z As Single
        Dim U, V As Single

        Dim myVertex1 As AS_glDrawing.GL_polylineVertex

        ' Set once a panel exists, so the flush at the next code 10 record and at the end of the
        ' file only runs when there is a panel to add.
        Dim plineStarted As Boolean

        Dim MyBytesToString As String
        Dim myTextByteArray() As Byte
        Dim am As Integer
        Dim myTextObjType As AS_ViewerObject.AS_Typ
        Dim IsVis_Buffer As Boolean

        Dim ModelSpaceIsNotEmpty As Boolean = False
        Dim plineFlag As Boolean = False
        Dim DO_Layer_0 As Boolean = False

        'Stoppen ob BoundingBox im Nachinein neu zu berechnen ist.
        Me.ModelSpace.NewBV()
        ModelSpaceIsNotEmpty = True
        ' Passed to UpdateModel after reading, so the model update runs with this flag set.
        DO_Layer_0 = True

        IsVis_Buffer = AS_FunktionsManger.LayerProperties.IsVisible(0)

        '====== Aufnahme der Texturdaten zur Verknüpfung in die _ModelView ===============
        Me.ModelSpace.ModelView.Texturen.Clear()

        'Framework-Projekt-Properties
        AS_FunktionsManger.ProjektProperties.Type = AS_FunktionsManger.AS_ProjektProperties.ENUM_ProjektType.Geschossbau
        ' Cleared so that values from a previously opened file do not survive when this file has
        ' no 901 to 904 records.
        AS_FunktionsManger.ProjektProperties.Bauherr = ""
        AS_FunktionsManger.ProjektProperties.Projekt = ""
        AS_FunktionsManger.ProjektProperties.Ort = ""
        AS_FunktionsManger.ProjektProperties.Strasse = ""

        'Flag zur Anzeige das schließlich Daten aus Locis-File eingelesen wurden
        Dim isOpenCorrect As Boolean = False

        ' Integer division gives the number of whole records, so trailing bytes are ignored; for
        ' example, a 100-byte file yields 4 records and 4 ignored bytes.
        myLaenge = CInt(My.Computer.FileSystem.GetFileInfo(pFilename).Length) \ mSaveDataLength

        ' am holds the key of the text being assembled. Only a start record (last digit 0) or a
        ' single-record text (last digit 3) sets it; an end record reuses the key from its start
        ' record.
        am = 0
        myRecordCount = 0
        plineStarted = False

        Dim Anzahl As Integer

        Dim fs As New System.IO.FileStream _
        (pFilename, System.IO.FileMode.Open, _
        System.IO.FileAccess.Read, _
        System.IO.FileShare.ReadWrite)


        ' Using disposes the stream even if parsing throws, so the file is released in every case.
        Using fs

            For ix As Integer = 0 To myLaenge - 1

                ' Each iteration reads the next 24 bytes into the same buffer, and all offsets
                ' below are relative to that buffer.
                fs.Read(mySaveByteArray, 0, mSaveDataLength)

                'Bestimmen der Kennzahl
                mySaveValue = BitConverter.ToInt32(mySaveByteArray, 0)

                'Mehr als dreistellige Kennzahl
                If mySaveValue > 999 Then


                    ' Splits the code into a key and a last digit. For example, 10023 gives my1 =
                    ' 1002 and my2 = 3, and subtracting 100 makes the key 902, the Projekt
                    ' property. Codes from 1000 to 9999 yield keys below 900 and go to the texture
                    ' table.
                    my1 = CInt(Fix(mySaveValue / 10))
                    my2 = mySaveValue - my1 * 10
                    my1 = my1 - 100

                    ' The text occupies payload bytes 4 to 23 and ends at the first zero byte; if
                    ' there is no zero byte, all 20 bytes are used.
                    ReDim myTextByteArray(19)
                    myTextlength = 20

                    For iy = 0 To 19
                        If mySaveByteArray(iy + 4) = 0 Then
                            myTextlength = iy : Exit For
                        Else
                            myTextByteArray(iy) = mySaveByteArray(iy + 4)
                        End If
                    Next

                    ' Only the bytes before the terminator are decoded, as UTF-8, so a record
                    ' whose first text byte is zero contributes an empty string.
                    MyBytesToString = System.Text.Encoding.UTF8.GetString(myTextByteArray, 0, myTextlength)


                    i = MyBytesToString.Length

                    Select Case my2

                        ' Start of a multi-record text: the fragment is kept and the key taken
                        ' from this record.
                        Case Is = 0

                            myTextString.Append(MyBytesToString)
                            am = my1

                        ' Digit 2 closes a multi-record text using the key from its start record.
                        ' Digit 3 is a complete text in one record with its own key. Both reset
                        ' the builder afterwards.
                        Case Is = 2, 3

                            If my2 = 2 Then

                                myTextString.Append(MyBytesToString)
                                myTxt = myTextString.ToString

                            Else

                                myTxt = MyBytesToString
                                am = my1

                            End If

                            'Temp-Text zurücksetzen
                            myTextString = New Text.StringBuilder

                            ' Keys 900 to 904 set project properties; other keys of 900 or more
                            ' are dropped. Lower keys go into the texture table, where the first
                            ' text for a key is kept and later duplicates are skipped, which
                            ' avoids the exception Add would raise.
                            If am > 899 Then

                                'Framework-Projektdaten speichern
                                Select Case am
                                    Case Is = 900

                                        ' Any value other than exactly "Treppe" selects
                                        ' Geschossbau.
                                        If myTxt = "Treppe" Then AS_FunktionsManger.ProjektProperties.Type = AS_FunktionsManger.AS_ProjektProperties.ENUM_ProjektType.Treppe Else AS_FunktionsManger.ProjektProperties.Type = AS_FunktionsManger.AS_ProjektProperties.ENUM_ProjektType.Geschossbau

                                    Case Is = 901
                                        AS_FunktionsManger.ProjektProperties.Bauherr = myTxt
                                    Case Is = 902
                                        AS_FunktionsManger.ProjektProperties.Projekt = myTxt
                                    Case Is = 903
                                        AS_FunktionsManger.ProjektProperties.Ort = myTxt
                                    Case Is = 904

                                        AS_FunktionsManger.ProjektProperties.Strasse = myTxt


                                End Select

                            ElseIf Not ModelSpace.ModelView.Texturen.ContainsKey(am) Then


                                'Daten zuweisen
                                ModelSpace.ModelView.Texturen.Add(am, myTxt)


                            End If

                        ' Any other last digit (1, or 4 to 9) is a continuation and only appends,
                        ' leaving the key unchanged.
                        Case Else
                            myTextString.Append(MyBytesToString)


                    End Select


                Else

                    ' Codes up to 999 are geometry. The five Singles at offsets 4 to 20 are read
                    ' in the order U, V, Z, X, Y, and their meaning depends on the code.
                    U = BitConverter.ToSingle(mySaveByteArray, 4)
                    V = BitConverter.ToSingle(mySaveByteArray, 8)
                    Z = BitConverter.ToSingle(mySaveByteArray, 12)
                    X = BitConverter.ToSingle(mySaveByteArray, 16)
                    Y = BitConverter.ToSingle(mySaveByteArray, 20)

                    Select Case mySaveValue

                        Case 10

                            ' A new code 10 record first finishes the previous panel: its bounding
                            ' box is computed before it is handed to ModelSpace.
                            If plineStarted Then
                                myPanel.SetBoundingBox()
                                ModelSpace.AddEntity(ModelSpace.CurrID, myPanel, myPanel.BoundingBox, _FileSaveIsDirty)
                            End If

                            plineStarted = True

                            'Baubereich setzen
                            myNr1Lauf = CInt(V)

                            'Geschoss-Nummer  setzen
                            myGeschoss = CInt(Z)


                            ' Default used when U matches none of the codes below.
                            myTextObjType = AS_ViewerObject.AS_Typ.Stufe

                            'ViewerObjekt erzeugen (Objektnummer, ViewerObjekt-Type, Geschoss, Baubereich)
                            Select Case U

                                ' U is a Single compared with whole numbers, so only an exact
                                ' value such as 2001.0 selects a type.
                                Case Is = 2001 : myTextObjType = AS_ViewerObject.AS_Typ.Wange_li
                                Case Is = 2002 : myTextObjType = AS_ViewerObject.AS_Typ.Wange_wa
                                Case Is = 2003 : myTextObjType = AS_ViewerObject.AS_Typ.Handlauf_li
                                Case Is = 2004 : myTextObjType = AS_ViewerObject.AS_Typ.Handlauf_wa
                                Case Is = 2005 : myTextObjType = AS_ViewerObject.AS_Typ.Gurt_li
                                Case Is = 2006 : myTextObjType = AS_ViewerObject.AS_Typ.Gurt_wa

                                Case Is = 1001 : myTextObjType = AS_ViewerObject.AS_Typ.Stufe
                                Case Is = 1002 : myTextObjType = AS_ViewerObject.AS_Typ.SetzStufe
                                Case Is = 1010 : myTextObjType = AS_ViewerObject.AS_Typ.Pfosten
                                Case Is = 1012 : myTextObjType = AS_ViewerObject.AS_Typ.Stakete

                                Case Is = 70 : myTextObjType = AS_ViewerObject.AS_Typ.Balken
                                Case Is = 71 : myTextObjType = AS_ViewerObject.AS_Typ.Stahlteil
                                Case Is = 72 : myTextObjType = AS_ViewerObject.AS_Typ.Betonteil
                                Case Is = 4001 : myTextObjType = AS_ViewerObject.AS_Typ.Platte

                                Case Is = 73 : myTextObjType = AS_ViewerObject.AS_Typ.Wand
                                Case Is = 74 : myTextObjType = AS_ViewerObject.AS_Typ.Decke
                                Case Is = 75 : myTextObjType = AS_ViewerObject.AS_Typ.Sparren
                                Case Is = 76 : myTextObjType = AS_ViewerObject.AS_Typ.Pfette
                                Case Is = 77 : myTextObjType = AS_ViewerObject.AS_Typ.Zange
                                Case Is = 78 : myTextObjType = AS_ViewerObject.AS_Typ.Strebe
                                Case Is = 79 : myTextObjType = AS_ViewerObject.AS_Typ.Kamin
                                Case Is = 80 : myTextObjType = AS_ViewerObject.AS_Typ.Saeule
                                Case Is = 81 : myTextObjType = AS_ViewerObject.AS_Typ.Wandriegel
                                Case Is = 82 : myTextObjType = AS_ViewerObject.AS_Typ.Dach
                                Case Is = 83 : myTextObjType = AS_ViewerObject.AS_Typ.TuerFenster
                            End Select

                            ' myRecordCount numbers the panels from 0 in file order and is passed
                            ' as the object number.
                            myPanel = New AS_ViewerObject(myRecordCount, myTextObjType, myGeschoss, myNr1Lauf)

                            myRecordCount += 1


                        ' For these codes the vertex position comes from U, V and Z, and the
                        ' second pair (X, Y) is stored in S and T.
                        Case 0, 1, 2, 4, 11, 12

                            'Seitenlinien-Vertex einlesen
                            myVertex1 = New AS_glDrawing.GL_polylineVertex
                            ' The raw record code is kept on the vertex so later drawing code can
                            ' tell the vertex kinds apart.
                            myVertex1.Kenn = mySaveValue
                            myVertex1.X = U
                            myVertex1.Y = V
                            myVertex1.Z = Z
                            myVertex1.S = X
                            myVertex1.T = Y
                            myPanel.VertexList.Add(myVertex1)

                        ' Rectangle vertices carry only a position; S and T keep their default
                        ' values.
                        Case 50, 51

                            'Rechteck-Vertex einlesen
                            myVertex1 = New AS_glDrawing.GL_polylineVertex
                            myVertex1.Kenn = mySaveValue
                            myVertex1.X = U
                            myVertex1.Y = V
                            myVertex1.Z = Z
                            myPanel.VertexList.Add(myVertex1)


                        ' Unknown codes up to 999 are skipped without error.
                        Case Else

                            'Keine Vertex-Kennzahl erfasst


                    End Select
                End If

            Next


            ' The last panel has no following code 10 record, so it is flushed here. The method
            ' reports success only if this flush happened.
            If plineStarted Then
                myPanel.SetBoundingBox()
                ModelSpace.AddEntity(ModelSpace.CurrID, myPanel, myPanel.BoundingBox, _FileSaveIsDirty)
                isOpenCorrect = True
            End If

        End Using

        'Zum ersten Mal selbst AREas erstellen
        Me.ModelSpace.UpdateModel(DO_Layer_0)

        'Wie viele Texturen wäre vorhanden
        Anzahl = Me.ModelSpace.ModelView.Texturen.Count

        'Fadenkreuz neu setzen
        Me._CurrKreuzCoord = New AS_CoordinatenSystem(New AS_Point3d(0, 0, 1), New AS_Point3d(0, 0, 0), AS_Static.IdentischToleranz)

        'Aktuelle Plan-Nr setzen
        Me.SetCurrPlan(False)

        'Bildschirm neu setzen
        Me.ZoomToFit(True)

        'Rückgabewert setzen
        Return isOpenCorrect

    End Function

#End Region

#Region " N E W "
    ''' <summary>
    ''' Reads the 60-byte record format in two passes: first into an AS_SaveData array and a string
    ''' table, then into ModelSpace entities. It returns True whenever no exception occurs, and it
    ''' clears _FileSaveIsDirty at the end, since loading adds entities with that flag.
    ''' </summary>
    Public Function FileOpen(ByVal pFilename As String) As Boolean

        Dim myRecordCount As Integer
        Dim CountX As Integer

        ' Record layout: offsets 0 to 24 hold seven Singles, and 28 to 56 hold eight Int32 values.
        ' In data records the Kenn sits at offset 32.
        Dim mSaveDataLength As Integer = 60
        Dim mySaveByteArray(mSaveDataLength - 1) As Byte

        'SaveData zum Einlesen aus Pelletix-Locis-Files
        Dim sData() As AS_Panel.AS_SaveData = Nothing
        ' Starts at -1 so that the first data record is stored at index 0.
        Dim DataIndex As Integer = -1

        Dim myLaenge As Integer

        'Kopfdaten
        Dim S As Single = 0
        Dim T As Single = 0
        Dim X As Single = 0
        Dim U As Single = 0
        Dim V As Single = 0
        Dim Z As Single = 0
        Dim Y As Single = 0

        Dim myNr1Lauf As Integer = 0
        Dim myStrg1 As Integer = 0
        Dim myStrg2 As Integer = 0
        Dim myStrg3 As Integer = 0
        Dim myStrg4 As Integer = 0
        Dim myHeadIndex As Integer = 0
        Dim myHeadKenn As Integer = 0
        Dim myHeadCount As Integer = 0

        '======================================================
        'mySaveADR() erzeugen!
        '======================================================
        Dim myGeometricRecordNumber As Integer = 0
        Dim myUnicodeRecordsIndex As Integer = 0
        Dim myUnicodeByteArray() As Byte = Nothing
        Dim myUnicodeRecordNumber As Integer = -1
        Dim MyBytesToString As String = ""
        ' Maps the sData index of each 259 record to the UTF-16 string assembled from it and its
        ' 260 continuations. Keys are unique because DataIndex only increases.
        Dim mySaveADR As New SortedList()

        ' Whole 60-byte records only; a partial trailing record is ignored.
        myLaenge = CInt(My.Computer.FileSystem.GetFileInfo(pFilename).Length) \ mSaveDataLength

        Dim fs As New System.IO.FileStream _
        (pFilename, System.IO.FileMode.Open, _
        System.IO.FileAccess.Read, _
        System.IO.FileShare.ReadWrite)

        Using fs

            For ix As Integer = 0 To myLaenge - 1

                ' Each record overwrites the shared buffer, and all offsets are relative to it.
                fs.Read(mySaveByteArray, 0, mSaveDataLength)

                'Kopfdaten (SaveDataCommant)
                If ix < CountX + 3 Then

                    S = BitConverter.ToSingle(mySaveByteArray, 0)
                    ' T and V are stored negated. Each header record overwrites these values, and
                    ' only record 0's S and myNr1Lauf are used afterwards.
                    T = -BitConverter.ToSingle(mySaveByteArray, 4)
                    X = BitConverter.ToSingle(mySaveByteArray, 8)
                    U = BitConverter.ToSingle(mySaveByteArray, 12)

                    V = -BitConverter.ToSingle(mySaveByteArray, 16)
                    Z = BitConverter.ToSingle(mySaveByteArray, 20)
                    Y = BitConverter.ToSingle(mySaveByteArray, 24)

                    'FW-Datei-Pfad einlesen
                    myNr1Lauf = BitConverter.ToInt32(mySaveByteArray, 28)
                    myStrg1 = BitConverter.ToInt32(mySaveByteArray, 32)
                    myStrg2 = BitConverter.ToInt32(mySaveByteArray, 36)
                    myStrg3 = BitConverter.ToInt32(mySaveByteArray, 40)
                    myStrg4 = BitConverter.ToInt32(mySaveByteArray, 44)
                    myHeadIndex = BitConverter.ToInt32(mySaveByteArray, 48)
                    myHeadKenn = BitConverter.ToInt32(mySaveByteArray, 52)
                    myHeadCount = BitConverter.ToInt32(mySaveByteArray, 56)

                    Select Case ix
                        Case Is = 0

                            ' S is the declared number of data records, clamped to between 0 and
                            ' the number of whole records in the file. A count of 0 leaves sData
                            ' empty.
                            myRecordCount = Math.Max(0, Math.Min(CInt(CLng(S)), myLaenge))
                            ' CountX can never exceed the record count, which bounds the header
                            ' length.
                            CountX = Math.Min(myNr1Lauf, myLaenge)
                            ' sData is sized once here. Data records beyond this count are ignored
                            ' by the check below.
                            ReDim sData(myRecordCount - 1)

                    End Select
                Else

                    ' Stops storing when sData is full, even if the file has more records.
                    If DataIndex < myRecordCount - 1 Then

                        DataIndex += 1

                        ' Every data record carries its Kenn at offset 32, so it is read before
                        ' the Kenn decides how the rest is parsed.
                        sData(DataIndex).Kenn = BitConverter.ToInt32(mySaveByteArray, 32)

                        Select Case sData(DataIndex).Kenn

                            ' Kenn 259 starts a string and Kenn 260 continues it. Each record
                            ' contributes up to 52 bytes: offsets 0 to 27 and 36 to 59, skipping
                            ' the length and the Kenn.
                            Case 259, 260 'Pfad-Name einlesen

                                If sData(DataIndex).Kenn = 259 Then

                                    '======================================================
                                    'bisherigen UnicodeRecord in Liste übertragen
                                    '======================================================
                                    If myUnicodeRecordNumber > -1 Then

                                        ' A new 259 record means the previous string is complete,
                                        ' so it is decoded as UTF-16 and stored under its starting
                                        ' index.
                                        MyBytesToString = System.Text.Encoding.Unicode.GetString(myUnicodeByteArray)
                                        mySaveADR.Add(myUnicodeRecordNumber, MyBytesToString)

                                    End If

                                    ' The byte length at offset 28 is clamped between 0 and 52
                                    ' bytes per remaining record, so it cannot exceed what the
                                    ' file can still supply.
                                    myGeometricRecordNumber = Math.Max(0, Math.Min(BitConverter.ToInt32(mySaveByteArray, 28), (myLaenge - ix) * 52))
                                    ' A length of 0 gives an empty array, and the copy loop below
                                    ' then runs zero times.
                                    ReDim myUnicodeByteArray(myGeometricRecordNumber - 1)
                                    myUnicodeRecordsIndex = 0
                                    ' The string is keyed by the sData index of its 259 record,
                                    ' which later lookups use.
                                    myUnicodeRecordNumber = DataIndex
                                Else
                                    ' A continuation has 52 fewer bytes left to copy and writes 52
                                    ' bytes further on. For a 120-byte string, the 259 record
                                    ' copies 52 bytes, the first 260 record copies 52 at offset
                                    ' 52, and the second copies the last 16 at offset 104.
                                    myGeometricRecordNumber -= 52
                                    myUnicodeRecordsIndex += 52
                                End If

                                ' Copies at most the bytes still needed. Buffer bytes 28 onward
                                ' are shifted by 8 to skip offsets 28 to 35.
                                For iy As Integer = 0 To Math.Min(52, myGeometricRecordNumber) - 1

                                    If iy < 28 Then
                                        myUnicodeByteArray(myUnicodeRecordsIndex + iy) = mySaveByteArray(iy)
                                    Else
                                        myUnicodeByteArray(myUnicodeRecordsIndex + iy) = mySaveByteArray(iy + 8)
                                    End If

                                Next

                            ' Any other Kenn is an entity record. Offsets 28 and 36 feed Nr11 and
                            ' Nr1_spnr, and offset 32 is the Kenn already read.
                            Case Else

                                'Datensatz-Objektinhalt einlesen
                                sData(DataIndex).X1 = BitConverter.ToSingle(mySaveByteArray, 0)
                                sData(DataIndex).Y1 = BitConverter.ToSingle(mySaveByteArray, 4)
                                sData(DataIndex).Z1 = BitConverter.ToSingle(mySaveByteArray, 8)
                                sData(DataIndex).X2 = BitConverter.ToSingle(mySaveByteArray, 12)
                                sData(DataIndex).Y2 = BitConverter.ToSingle(mySaveByteArray, 16)
                                sData(DataIndex).Z2 = BitConverter.ToSingle(mySaveByteArray, 20)
                                sData(DataIndex).Wnkl = BitConverter.ToSingle(mySaveByteArray, 24)
                                sData(DataIndex).Nr11 = BitConverter.ToInt32(mySaveByteArray, 28)
                                sData(DataIndex).Nr1_spnr = BitConverter.ToInt32(mySaveByteArray, 36)
                                sData(DataIndex).Vorig = BitConverter.ToInt32(mySaveByteArray, 40)
                                sData(DataIndex).Farb = BitConverter.ToInt32(mySaveByteArray, 44)
                                sData(DataIndex).Layer = BitConverter.ToInt32(mySaveByteArray, 48)
                                sData(DataIndex).Sicht = BitConverter.ToInt32(mySaveByteArray, 52)
                                sData(DataIndex).St_art = BitConverter.ToInt32(mySaveByteArray, 56)

                        End Select

                    End If
                End If

            Next

            '======================================================
            'bisherigen UnicodeRecord in Liste übertragen
            '======================================================
            If myUnicodeRecordNumber > -1 Then
                ' The last string has no following 259 record to trigger its flush, so it is
                ' stored here.
                MyBytesToString = Text.Encoding.Unicode.GetString(myUnicodeByteArray)
                mySaveADR.Add(myUnicodeRecordNumber, MyBytesToString)

            End If

        End Using

        Dim ScannIsNecessary As Boolean = False
        Dim isPolygonClipping As Boolean = False
        Dim FirstRecordRead As Boolean = False
        ' Always True in this method, so every entity below receives False for its Not
        ' FirstRecordRead argument, and UpdateModel receives True.
        FirstRecordRead = True

        'Eigenschaften der Grafischen Attribute
        Dim IsVisible As Integer = 0
        Dim myFarbvorgabe As Integer = 0
        Dim myStrichstaerke As Integer = 1
        Dim myStrichst_Art As Integer = 1
        Dim myLayer As Integer = 1
        Dim isVis As Boolean = True

        Dim PlateStartIndex As Integer = 0
        Dim myRecordBlock As Integer = 0

        'Geschoss-Höhe auf 0 setzen, weil sowieso kein Aufdoppeln vorgesehen ist!
        Dim DZ As Double = 0.0

        Dim SpaceNo As Integer = 0
        Dim FontName As String = ""
        Dim ebSicht As Integer = 0

        'Strahl
        Dim isStrahl As Boolean = False
        Dim StrahlBasePoint As New AS_Vector2d(0, 0)

        'Text-Eigenschaften
        Dim isUnderline As Boolean = False
        Dim isTextBold As Boolean = False
        Dim isItalic As Boolean = False
        Dim myFontIndex As Integer = 0
        Dim RecordIndex As Integer = 0
        Dim myTextHor As AS_Text3d.AlighHor = AS_Text3d.AlighHor.Left
        Dim myTextVert As AS_Text3d.AlighVert = AS_Text3d.AlighVert.Top
        Dim myTextAlignmentIndex As Integer = 0
        Dim myTextModifier As Integer = 0
        Dim myTextTyp As AS_Text3d.TextType = AS_Text3d.TextType.Regular

        'Stoppen ob BoundingBox im Nachinein neu zu berechnen ist.
        'Und die Initialisierungen der Layer vorbereiten
        ModelSpace.NewBV()
        ' Unused by the code below.
        ScannIsNecessary = True

        Dim tempX As Double = 0
        Dim tempy As Double = 0
        Dim tempZ As Double = 0

        Dim isFontIndexOK As Boolean = True
        Dim ModelCounter As Integer = 0
        Dim IsBold As Boolean = False


        ' Second pass. Cases that consume following records advance ix themselves, and the loop's
        ' Next then moves one further.
        For ix As Integer = 0 To myRecordCount - 1

            ' Kenn values below 300 are drawing entities, and values of 300 and above are table
            ' entries. The 259 and 260 string records match no case here, so visiting them does
            ' nothing.
            If sData(ix).Kenn < 300 Then

                Select Case sData(ix).Kenn

                    ' A plate block. Its length is read from the Nr1_spnr of the record two
                    ' positions further on.
                    Case Is = 113

                        'Einlesen von SaveData und erzeugen von HG-Flächen
                        PlateStartIndex = ix
                        ' The block length is clamped to between 1 and the records left, and falls
                        ' back to 1 when the lookahead record does not exist.
                        If ix + 2 < myRecordCount Then
                            myRecordBlock = Math.Max(1, Math.Min(sData(ix + 2).Nr1_spnr, myRecordCount - ix))
                        Else
                            myRecordBlock = 1
                        End If
                        ' Only blocks longer than 5 records are turned into a plate, but shorter
                        ' blocks are still skipped below.
                        If myRecordBlock > 5 Then


                            Dim myPlate As New AS_Plate(ModelSpace.CurrID)
                            ' The plate is added only if SetFromSaveData reports success, so a
                            ' failed block adds nothing yet still consumes its records.
                            If myPlate.SetFromSaveData(FontName, sData, ix, myRecordBlock, False, 1.0, 1.0, _PolygonClipOben, _PolygonClipUnten) Then
                                ModelSpace.AddEntity(ModelSpace.CurrID, myPlate, myPlate.BoundingBox, _FileSaveIsDirty)
                            End If

                        End If

                        ' For example, ix = 10 with a block of 8 sets ix to 17, and the next
                        ' iteration is 18.
                        ix = ix + (myRecordBlock - 1)

                    Case Is = 112

                        ' Records with Sicht of -3 or below are skipped. In that case ix is not
                        ' advanced, so their vertex records are visited on their own Kenn.
                        If sData(ix).Sicht > -3 Then

                            ' Nr1_spnr indexes the planes that Kenn 400 records append to
                            ' ModelSpace during this same loop.
                            Dim myCoordsysNode As AS_CoordinatenSystem = CType(ModelSpace.Ebene(sData(ix).Nr1_spnr), AS_CoordinatenSystem)

                            ' X1 holds the vertex count, clamped to the records that follow. For
                            ' example, ix = 20 and X1 = 5 reads records 21 to 25.
                            Dim myVertexCount As Integer = CInt(Math.Max(0, Math.Min(sData(ix).X1, myRecordCount - ix - 1)))

                            Dim myPline As New AS_BisetPolyline(True)
                            For iy As Integer = 0 To myVertexCount - 1
                                ' Each vertex is taken from the sData entry at the given index.
                                myPline.Add((ix + 1 + iy), sData)
                            Next
                            ' Z1 = 1 marks a closed polyline.
                            If sData(ix).Z1 = 1 Then myPline.Close(False)


                            'Set PolyFlag to draw area or not
                            isVis = True
                            ' Sicht 0 makes the entity invisible; any value above -3 other than 0
                            ' leaves it visible.
                            If sData(ix).Sicht = 0 Then isVis = False

                            'Strahl
                            isStrahl = False
                            ' Y1 = 1 marks a ray, whose base point is (X2, Y2). Otherwise the base
                            ' point is reset to the origin so that no value from an earlier record
                            ' carries over.
                            If sData(ix).Y1 = 1 Then
                                isStrahl = True
                                StrahlBasePoint = New AS_Vector2d(sData(ix).X2, sData(ix).Y2)
                            Else
                                StrahlBasePoint = New AS_Vector2d(0, 0)
                            End If

                            ' The global GraphicProperties object is filled and then passed to the
                            ' constructor. Polylines take the current storey and a fixed width of
                            ' 1 rather than decoding Farb.
                            AS_FunktionsManger.GraphicProperties.Geschoss = _CurrGeschossIndex
                            AS_FunktionsManger.GraphicProperties.LineQbColor = sData(ix).Farb
                            AS_FunktionsManger.GraphicProperties.LineWidth = 1
                            AS_FunktionsManger.GraphicProperties.LineStiple = sData(ix).St_art
                            AS_FunktionsManger.GraphicProperties.LayerID = sData(ix).Layer
                            AS_FunktionsManger.GraphicProperties.IsVisible = isVis

                            ' The polyline's plane number is also Nr1_spnr, matching the
                            ' coordinate system fetched above.
                            Dim myPolyline As New AS_BisetPolyline3D(Me.ModelSpace.CurrID, sData(ix).Nr1_spnr, 0, 0, myPline, AS_FunktionsManger.GraphicProperties, isStrahl, StrahlBasePoint, myCoordsysNode, Not FirstRecordRead)
                            ModelSpace.AddEntity(Me.ModelSpace.CurrID, myPolyline, myPolyline.BoundingBox, _FileSaveIsDirty)

                            ' Skips the vertex records just consumed.
                            ix = ix + myVertexCount

                        End If

                    ' A straight line segment with its attributes read directly, without decoding.
                    Case Is = 111
                        If sData(ix).Sicht > -3 Then

                            isVis = True

                            If sData(ix).Sicht = 0 Then isVis = False

                            ' Z1 and Z2 are the heights of the two end points. tempX holds the
                            ' second height despite its name.
                            tempZ = sData(ix).Z1 'Z-Wert Eckpunkt 1
                            tempX = sData(ix).Z2 'Z-Wert Eckpunkt 2

                            ' CInt of a Boolean gives -1 for True and 0 for False, so visibility
                            ' is passed as -1 or 0.
                            Dim myLine As New AS_Line3D _
                            (sData(ix).X1, sData(ix).Y1, tempZ, sData(ix).X2, sData(ix).Y2, tempX, sData(ix).Layer, sData(ix).Farb, CInt(sData(ix).Wnkl), sData(ix).St_art, CInt(isVis), sData(ix).Nr11, Not FirstRecordRead, Me.ModelSpace.CurrID)
                            ModelSpace.AddEntity(ModelSpace.CurrID, myLine, myLine.BoundingBox, _FileSaveIsDirty)


                        End If

                    ' A circle or arc, whose Farb and Layer pack several attributes into one
                    ' number.
                    Case Is = 116

                        If sData(ix).Sicht > -3 Then

                            isVis = True

                            If sData(ix).Sicht = 0 Then isVis = False

                            'Dekodieren Layer.Qb  --> Linienstärke, Linienart, Farbe, Geschoss
                            myStrichstaerke = CInt(Fix(sData(ix).Farb / 1000))
                            myStrichst_Art = CInt(Fix((sData(ix).Farb - myStrichstaerke * 1000) / 100))
                            myFarbvorgabe = sData(ix).Farb - myStrichstaerke * 1000 - myStrichst_Art * 100
                            ' Layer is storey*10000 + layer id. For example, 30005 gives storey 3
                            ' and layer id 5.
                            myLayer = CInt(Fix(sData(ix).Layer / 10000))
                            IsVisible = Fix(sData(ix).Layer - myLayer * 10000)

                            AS_FunktionsManger.GraphicProperties.Geschoss = myLayer
                            AS_FunktionsManger.GraphicProperties.LineQbColor = myFarbvorgabe
                            AS_FunktionsManger.GraphicProperties.LineWidth = myStrichstaerke
                            AS_FunktionsManger.GraphicProperties.LineStiple = myStrichst_Art
                            AS_FunktionsManger.GraphicProperties.LayerID = IsVisible
                            AS_FunktionsManger.GraphicProperties.IsVisible = isVis

                            ' The circle is placed on the plane whose index is Nr1_spnr.
                            Dim CircleCoordSys As AS_CoordinatenSystem = CType(ModelSpace.Ebene(sData(ix).Nr1_spnr), AS_CoordinatenSystem)

                            ' Wnkl is turned into the cosine and sine pair that the circle
                            ' constructor takes.
                            Dim myCos As Double = Mathe.Cos(sData(ix).Wnkl)
                            Dim mySin As Double = Mathe.Sin(sData(ix).Wnkl)

                            ' St_art is cast directly to the circle type enum, so its values must
                            ' match that enum's members.
                            Dim myCircle As New AS_Circle3D _
                            (ModelSpace.CurrID, sData(ix).Nr1_spnr, 0, 0, sData(ix).X1, sData(ix).Y1, sData(ix).Z1, sData(ix).Z2, sData(ix).Nr11, _
                             myCos, mySin, sData(ix).X2, sData(ix).Y2, CType(sData(ix).St_art, AS_Circle3D.AS_CircleType), _
                             AS_FunktionsManger.GraphicProperties, CircleCoordSys, Not FirstRecordRead)
                            ModelSpace.AddEntity(ModelSpace.CurrID, myCircle, myCircle.BoundingBox, _FileSaveIsDirty)

                        End If

                    ' A text entity. Its lines come from the 259 records that follow it.
                    Case Is = 261

                        If sData(ix).Sicht > -3 Then

                            isVis = True

                            If sData(ix).Sicht = 0 Then isVis = False

                            'Dekodieren Layer.Qb  --> Linienstärke, Linienart, Farbe, Geschoss
                            myStrichstaerke = CInt(Fix(sData(ix).Farb / 1000))
                            myStrichst_Art = CInt(Fix((sData(ix).Farb - myStrichstaerke * 1000) / 100))
                            myFarbvorgabe = sData(ix).Farb - myStrichstaerke * 1000 - myStrichst_Art * 100
                            myLayer = CInt(Fix(sData(ix).Layer / 10000))
                            IsVisible = Fix(sData(ix).Layer - myLayer * 10000)

                            AS_FunktionsManger.GraphicProperties.Geschoss = myLayer
                            AS_FunktionsManger.GraphicProperties.LineQbColor = myFarbvorgabe
                            AS_FunktionsManger.GraphicProperties.LineWidth = myStrichstaerke
                            AS_FunktionsManger.GraphicProperties.LineStiple = myStrichst_Art
                            AS_FunktionsManger.GraphicProperties.LayerID = IsVisible
                            AS_FunktionsManger.GraphicProperties.IsVisible = isVis

                            'Schriftart-Index und Schriftschnitt bestimmen
                            myTextAlignmentIndex = CInt(CLng(sData(ix).Z2))
                            myFontIndex = CInt(Fix(myTextAlignmentIndex / 100))
                            myTextAlignmentIndex -= myFontIndex * 100

                            ' The flags are peeled off from the highest (4) down, so each check
                            ' sees only the lower bits.
                            If myTextAlignmentIndex > 3 Then
                                isItalic = True
                                myTextAlignmentIndex -= 4
                            Else
                                isItalic = False
                            End If

                            If myTextAlignmentIndex > 1 Then
                                isUnderline = True
                                myTextAlignmentIndex -= 2
                            Else
                                isUnderline = False
                            End If

                            If myTextAlignmentIndex = 1 Then
                                isTextBold = True
                            Else
                                isTextBold = False
                            End If

                            'Bestimmung der Text-Ausrichtung
                            myTextAlignmentIndex = sData(ix).Nr11
                            myTextModifier = CInt(Fix(myTextAlignmentIndex / 10))
                            myTextAlignmentIndex -= (myTextModifier * 10)

                            ' Values outside 0 to 2 match no case, so the alignment from the
                            ' previous text record is kept.
                            Select Case myTextModifier
                                Case Is = 0
                                    myTextHor = AS_Text3d.AlighHor.Left
                                Case Is = 1
                                    myTextHor = AS_Text3d.AlighHor.Middle
                                Case Is = 2
                                    myTextHor = AS_Text3d.AlighHor.Right
                            End Select

                            Select Case myTextAlignmentIndex
                                Case Is = 0
                                    myTextVert = AS_Text3d.AlighVert.Top
                                Case Is = 1
                                    myTextVert = AS_Text3d.AlighVert.Middle
                                Case Is = 2
                                    myTextVert = AS_Text3d.AlighVert.Bottom
                            End Select

                            ' Both 0 and 1 give Regular. Other values keep the type from an
                            ' earlier text record.
                            Select Case sData(ix).St_art
                                Case Is = 0
                                    myTextTyp = AS_Text3d.TextType.Regular
                                Case Is = 1
                                    myTextTyp = AS_Text3d.TextType.Regular
                            End Select

                            Dim CoordSys As AS_CoordinatenSystem = CType(ModelSpace.Ebene(sData(ix).Nr1_spnr), AS_CoordinatenSystem)

                            ' A text has at most 8 lines; unused slots stay Nothing.
                            Dim myTextLines(7) As String

                            RecordIndex = ix
                            ' Wnkl gives the number of lines, so only slots below it search for a
                            ' string.
                            For txz As Integer = 0 To 7

                                If txz < sData(ix).Wnkl Then
                                    Dim lineIndex As Integer = -1
                                    For ii As Integer = RecordIndex + 1 To myRecordCount - 1
                                        ' Each line is the next 259 record after the previous one,
                                        ' and 260 continuations in between are skipped. A line
                                        ' stays Nothing when the scan meets a record of another
                                        ' kind or reaches the end.
                                        If sData(ii).Kenn = 259 Then
                                            RecordIndex = ii
                                            lineIndex = ii
                                            Exit For
                                        ElseIf sData(ii).Kenn = 260 Then
                                            'OK! Nächster Opt-Record
                                        Else
                                            RecordIndex = -1
                                            Exit For
                                        End If
                                    Next
                                    ' A 259 record that was cut off by the sData size may have no
                                    ' entry in mySaveADR, which the ContainsKey check covers.
                                    If lineIndex > -1 AndAlso mySaveADR.ContainsKey(lineIndex) Then
                                        myTextLines(txz) = CStr(mySaveADR(lineIndex))
                                    Else
                                        myTextLines(txz) = vbNullString
                                    End If
                                Else
                                    myTextLines(txz) = vbNullString
                                End If

                            Next

                            ' If any font record received an index out of order, font index -1 is
                            ' passed instead of the decoded index.
                            If isFontIndexOK Then
                                'Alles OK
                            Else
                                myFontIndex = -1
                            End If

                            ' The font name is always "Arial"; the font itself is chosen by
                            ' myFontIndex.
                            Dim myTXT3d As New AS_Text3d _
                            (ModelSpace.CurrID, sData(ix).Nr1_spnr, 0, 0, myTextLines, "Arial", sData(ix).X1, sData(ix).Y1, _
                                      sData(ix).X2, sData(ix).Z1, sData(ix).Y2, isTextBold, isUnderline, myTextTyp, _
                                      AS_FunktionsManger.GraphicProperties, myTextHor, myTextVert, CoordSys, Not FirstRecordRead, _ModelView, False, myFontIndex)
                            ModelSpace.AddEntity(ModelSpace.CurrID, myTXT3d, myTXT3d.BoundingBox, _FileSaveIsDirty)


                        End If

                End Select

            Else

                Select Case sData(ix).Kenn

                    ' Kenn 400 defines a plane from an origin and two vectors.
                    Case Is = 400

                        'create Node
                        Dim cC3 As New AS_CoordinatenSystem(New AS_Point3d(sData(ix).X1, sData(ix).Y1, sData(ix).Z1), New AS_Vector3d(sData(ix).X2, sData(ix).Y2, sData(ix).Z2), New AS_Vector3d(sData(ix).Wnkl, sData(ix).Nr11 / 100000, sData(ix).Nr1_spnr / 100000))
                        ' The third vector takes Wnkl directly and Nr11 and Nr1_spnr divided by
                        ' 100000; for example, Nr11 = 50000 gives 0.5. The plane is appended so
                        ' that later entity records can refer to it by index.
                        ModelSpace.EbenenAdd(cC3)


                    ' A layer takes its name from the 259 record right after it; without that
                    ' record and its string, nothing is added.
                    Case Is = 402

                        'new Layer
                        If ix + 1 < myRecordCount AndAlso sData(ix + 1).Kenn = 259 AndAlso mySaveADR.ContainsKey(ix + 1) Then

                            ' The block is 2 records, so the name record is skipped below.
                            myRecordBlock = 2
                            Dim myDxfLayer As New AS_ModelSpace.AS_Layer(CStr(mySaveADR(ix + 1)))

                            ' Sicht 0 hides the layer, and any other value shows it.
                            If sData(ix).Sicht = 0 Then
                                myDxfLayer.IsVisible = False
                            Else
                                myDxfLayer.IsVisible = True
                            End If

                            ModelSpace.LayersDxfTable.Add(myDxfLayer)

                            ix = ix + (myRecordBlock - 1)


                        End If
                    ' A text style font, named by the following 259 record. That record is not
                    ' skipped, but it matches no case here.
                    Case Is = 403

                        'new TextStyleFont
                        If ix + 1 < myRecordCount AndAlso sData(ix + 1).Kenn = 259 AndAlso mySaveADR.ContainsKey(ix + 1) Then

                            Dim mySaveTextString As String = CStr(mySaveADR(ix + 1))
                            IsBold = False

                            ' A "_B" suffix marks bold and is removed before the lookup. The
                            ' length check ensures a name remains after stripping.
                            If mySaveTextString.Length > 2 AndAlso mySaveTextString.EndsWith("_B") Then
                                IsBold = True

                                'Endung _B bei BOLD entfernen
                                mySaveTextString = mySaveTextString.Substring(0, mySaveTextString.Length - 2)

                            End If

                            'Text-Schriftart einstellen        
                            myFontIndex = _ModelView.FontGetIndex(mySaveTextString, IsBold, False)

                            ' Counts font records in file order so the index returned by
                            ' FontGetIndex can be compared against that order.
                            ModelCounter += 1

                            'Check, ob der Font-Index mit der Reihenfolge übereinstimmt
                            If Not (ModelCounter - 1 = myFontIndex) Then
                                ' A single mismatch switches every later text entity to font index
                                ' -1.
                                isFontIndexOK = False
                            End If

                        End If

                End Select

            End If

        Next

        'Aktualisierung der Modell-Flächen
        ModelSpace.UpdateModel(FirstRecordRead)

        'Fadenkreuz neu setzen
        Me._CurrKreuzCoord = New AS_CoordinatenSystem(New AS_Point3d(0, 0, 1), New AS_Point3d(0, 0, 0), AS_Static.IdentischToleranz)

        'Aktuelle Plan-Nr setzen
        Me.SetCurrPlan(False)

        'Bildschirm neu setzen
        Me.ZoomToFit(True)

        'Daten werden nicht abgespeichert
        Me._FileSaveIsDirty = False

        'Rückgabewert setzen
        Return True

    End Function

#End Region


End Class
