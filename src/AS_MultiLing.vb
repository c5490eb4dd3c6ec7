' Loads a per-language text file of bracketed sections with numbered entries into memory, returns
' translated strings by section and index, and appends entries that are missing from the file.
' SetLanguage must run first: it picks the file, clears Sections and parses each "[name]" block
' into a SortedList keyed by integer index. Text looks strings up and falls back to the caller's
' default; when WriteToFile is set, it writes the missing entry through InsertInFile and the
' Inifile wrapper over the Windows profile-string API. ControlsCheckStart, Text and
' ControlTextMissing also work as a second pass: Text records control names while CheckControls is
' on, and ControlTextMissing then writes ready-made assignment lines for unrecorded form controls
' into a separate controls file. AS_Static holds shared file names and numeric settings.
Imports System.IO
Public Class AS_MultiLing
    ''' <summary>
    ''' Maps a section name to a SortedList of Integer index to text; SetLanguage fills it and
    ''' InsertInFile extends sections it already holds.
    ''' </summary>
    Public Shared Sections As New SortedList
    ''' <summary>
    ''' When True, missing entries are written to the language file and ControlTextMissing runs;
    ''' when False, Text only returns the caller's default.
    ''' </summary>
    Public Shared WriteToFile As Boolean = True
    Public Shared WithNewFlag As Boolean = False
    ''' <summary>
    ''' Set by ControlsCheckStart and cleared at the start of ControlTextMissing; while True, Text
    ''' collects control names into ControlNames.
    ''' </summary>
    Public Shared CheckControls As Boolean = False
    Public Shared CheckControlFileName As String = ""
    Public Shared FileName As String = ""
    ''' <summary>
    ''' Names collected during a check pass; WriteMissingControlList compares them by exact string
    ''' equality.
    ''' </summary>
    Public Shared ControlNames As New ArrayList

    Public Enum AS_LanguageType
        Flemish
        French
        German
        English
    End Enum

    ''' <summary>
    ''' Builds the path from the startup folder, an AS_Static base name and ".txt". It deletes the
    ''' controls file so each load starts a fresh list. If the language file is missing, it creates
    ''' an empty one and returns with Sections empty.
    ''' </summary>
    Public Shared Sub SetLanguage(pType As AS_LanguageType)
        'flemish
        Dim languageFileName As String = Application.StartupPath & "\" & AS_Static.Multi_FileName_Flemish & ".txt"

        'language check
        Select Case pType
            Case AS_LanguageType.Flemish
                languageFileName = Application.StartupPath & "\" & AS_Static.Multi_FileName_Flemish & ".txt"
            Case AS_LanguageType.French
                languageFileName = Application.StartupPath & "\" & AS_Static.Multi_FileName_French & ".txt"
            Case AS_LanguageType.German
                languageFileName = Application.StartupPath & "\" & AS_Static.Multi_FileName_German & ".txt"
            Case AS_LanguageType.English
                languageFileName = Application.StartupPath & "\" & AS_Static.Multi_FileName_English & ".txt"
            Case Else
                ' Reached only by a value cast to the enum outside its four members; such a value
                ' uses the German file.
                languageFileName = Application.StartupPath & "\" & AS_Static.Multi_FileName_German & ".txt"
        End Select

        'delete Controlliste
        CheckControlFileName = Application.StartupPath & "\" & AS_Static.Multi_FileName_Controls & ".txt"
        If File.Exists(CheckControlFileName) Then
            File.Delete(CheckControlFileName)
        End If

        'push on Filename
        FileName = languageFileName
        'clear Sections of the language loaded before
        Sections.Clear()

        'create file if not exists
        If Not File.Exists(FileName) Then
            ' File.Create returns an open stream; closing it releases the handle so later profile
            ' writes can open the file.
            File.Create(FileName).Close()
            ' With nothing to parse, Sections stays empty and every Text call falls through to its
            ' default.
            Exit Sub
        End If

        'read file
        Try
            Dim strLine As String
            Dim sectionSortdList As New SortedList
            Dim decevideFileContent As Integer = 0
            Dim componentFound As Boolean = False
            Dim componentName As String = ""
            Dim componentID As Integer = 0
            Dim componantText As String = ""
            ' Separator of space plus apostrophe, which starts a trailing comment on an entry
            ' line.
            Dim arr() As String = {" '"}
            Dim neu() As String

            ' Encoding.Default decodes the file with the platform's default encoding.
            Using reader As New StreamReader(languageFileName, System.Text.Encoding.Default)
                Do
                    strLine = reader.ReadLine
                    'End Reined
                    If strLine Is Nothing Then
                        Exit Do
                    End If

                    'Sechleinwechsel
                    If strLine.Length > 2 AndAlso strLine.StartsWith("[") AndAlso strLine.EndsWith("]") Then
                        If componentFound Then
                            Sections.Add(componentName, sectionSortdList)
                        End If

                        sectionSortdList = New SortedList
                        ' "[frmMain]" becomes "frmMain".
                        componentName = strLine.Substring(1, strLine.Length - 2)
                        componentFound = False
                        Continue Do
                    End If

                    'liniekommetar
                    If strLine.StartsWith("'") Then
                        Continue Do
                    End If

                    'ist für die Component
                    If strLine.Length > 5 Then
                        ' Val reads leading digits, so "0012" gives 12, and a non-numeric prefix
                        ' gives 0, which the next test rejects.
                        componentID = Val(strLine.Substring(0, 4))

                        'index CheckCorect
                        If componentID > 0 AndAlso strLine.Substring(4, 1) = "=" Then
                            ' Skips the index, the "=" and the separator, so "0012= Hallo 'note"
                            ' yields "Hallo 'note".
                            componantText = strLine.Substring(6, strLine.Length - 6)
                            'komment testen
                            If componantText.EndsWith(" '") OrElse componantText.EndsWith(" ' ") Then
                            Else
                            End If

                            'separieren
                            neu = componantText.Split(arr, StringSplitOptions.None)

                            ' Keeps only the text before the first space-apostrophe: "Hallo 'note"
                            ' becomes "Hallo". Any text that itself contains " '" is cut at that
                            ' point.
                            componantText = neu(0)

                            'rear
                            componantText = RTrim(componantText)

                            'end " 
                            If componantText.EndsWith(Chr(34)) Then
                                ' InsertInFile adds a closing quote after text that ends in a
                                ' space, so RTrim cannot remove that space here. Removing the
                                ' quote afterwards turns `Name: "` back into "Name: ".
                                componantText = componantText.Substring(0, componantText.Length - 1)
                            End If

                            'für das File 1
                            componentFound = True

                            ' A repeated index within one section makes SortedList.Add throw; the
                            ' Catch then runs and the current section is not stored.
                            sectionSortdList.Add(componentID, componantText)
                        End If
                    End If
                Loop

                'Component schreiben
                reader.Close()

                ' The last section has no following header to trigger its store, so it is added
                ' here.
                If componentFound Then
                    Sections.Add(componentName, sectionSortdList)
                End If
            End Using

        Catch ex As Exception
            ' The message pieces come from Text itself (section frmMain, indices 39 to 41), with
            ' the German defaults used when they are absent.
            MessageBox.Show(AS_MultiLing.Text("frmMain", 39, "Die Datei '", "", "") & languageFileName & AS_MultiLing.Text("frmMain", 40, "' wurde nicht gefunden.", "", ""), AS_MultiLing.Text("frmMain", 41, "Sprache laden", "", ""), MessageBoxButtons.OK)
        End Try
    End Sub


    ''' <summary>
    ''' An index of -1 skips the lookup and returns the default. Any other index below 1 returns the
    ''' section's largest key plus 1 (keys 3, 7, 12 give "13"), or "No Section" if the section is
    ''' unknown. A stored index returns its text. A missing one returns the default and, when
    ''' WriteToFile is set, is written out first.
    ''' </summary>
    Public Shared Function Text(pSection As String, pIndex As Integer, pString As String, pKomment As String, pControlName As String) As String
        'new index
        Dim lineParameter As String
        Dim sectionComponent As SortedList

        Dim nextIndex As Integer
        Dim maxNextIndex As Integer
        Dim tempText As String

        'New Index

        If pIndex = -1 Then
            ' A name is recorded only during a check pass and only if it is non-empty.
            If CheckControls AndAlso pControlName.Length > 0 Then
                lineParameter = Trim(pControlName)
                ControlNames.Add(lineParameter)
            End If
            Return pString
        End If

        'CheckSection
        If Sections.ContainsKey(pSection) Then
            sectionComponent = Sections(pSection)

            'Next Index Holen
            If pIndex < 1 Then
                maxNextIndex = 0
                ' The keys are Integers, as stored by SetLanguage and InsertInFile.
                For Each nextIndex In sectionComponent.Keys
                    If CInt(maxNextIndex) < CInt(nextIndex) Then
                        maxNextIndex = nextIndex
                    End If
                Next

                ' An existing but empty section gives 1.
                Return maxNextIndex + 1
            End If


            'check Index
            If sectionComponent.ContainsKey(pIndex) Then

                ' Both branches return the stored text; the first also records the control name,
                ' so ControlTextMissing will not list it.
                If CheckControls AndAlso pControlName.Length > 0 Then
                    tempText = Trim(pControlName)
                    ControlNames.Add(tempText)
                    Return sectionComponent(pIndex)
                Else
                    Return sectionComponent(pIndex)
                End If
            Else
                ' InsertInFile also adds the entry to this loaded section, so later calls find it
                ' in memory.
                If WriteToFile Then
                    InsertInFile(pSection, pIndex, pString, pKomment, pControlName)
                    Return pString
                End If
            End If

        Else
            'add Section
            If pIndex < 1 Then
                Return "No Section"
            End If

            ' InsertInFile adds nothing to Sections for a new section, so until the next
            ' SetLanguage each call rewrites the same key in the file.
            If WriteToFile Then
                'neu Component
                InsertInFile(pSection, pIndex, pString, pKomment, pControlName)
                Return pString
            End If
        End If

        ' Reached when WriteToFile is False and the entry is missing.
        Return pString
    End Function

    ''' <summary>
    ''' Kommentar einfügen und Sectionssortlistem ergäzen
    ''' </summary>
    ''' <param name="pSection"></param>
    ''' <param name="pIndex"></param>
    ''' <param name="pString"></param>
    ''' <param name="pControlName"></param>
    ''' <param name="pKomment"></param>
    Private Shared Sub InsertInFile(pSection As String, pIndex As Integer, pString As String, pControlName As String, pKomment As String)
        'write
        Dim myIniFile As New Inifile(FileName)

        Dim index As String = CStr(pIndex)
        ' Left-pads to four digits and appends a space: 7 becomes "0007 ". An index of five or
        ' more digits gives Substring a negative length, and it throws.
        index = "0000".Substring(0, 4 - index.Length) & index & " "
        Dim line As String = pString

        ' The quote protects a trailing space that SetLanguage would otherwise trim away;
        ' SetLanguage removes the quote on reading.
        If line.EndsWith(" ") Then
            line = line & Chr(34)
        End If

        ' A comment follows the same space-apostrophe separator that SetLanguage splits on. With
        ' the flag set and no comment, a bare " '" is added so the marker ends up in the comment
        ' part.
        If pKomment.Length > 0 Then
            line = line & " '" & pKomment
        Else
            If WithNewFlag Then
                line = line & " '"
            End If
        End If

        'NEW Flag
        If WithNewFlag Then
            ' Short lines are padded to 70 characters so markers line up; a 20-character line
            ' becomes 75 characters with the marker. Longer lines get the marker right after the
            ' text.
            If line.Length > 70 Then
                line = line & " @New"
            Else
                line = line.PadRight(70, " "c) & " @New"
            End If
        End If

        'save
        myIniFile.IniWriteValue(pSection, index, " " & line)

        ' Only sections already in memory are updated. Text calls here only after ContainsKey was
        ' false, so SortedList.Add meets no duplicate key.
        If Sections.ContainsKey(pSection) Then
            Dim dt As SortedList
            Dim trimmedName As String
            dt = Sections(pSection)
            dt.Add(pIndex, pString)
            If CheckControls AndAlso pControlName.Length > 0 Then
                trimmedName = Trim(pControlName)
                ControlNames.Add(pString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selection mit Control andWriteing Ksomments
    '''  'retourns True bei writing
    ''' </summary>
    ''' <param name="pSection"></param>
    ''' <param name="frmName"></param>
    ''' <param name="frmText"></param>
    ''' <param name="frmControls"></param>
    ''' <returns></returns>
    Public Shared Function ControlTextMissing(pSection As String, frmName As String, frmText As String, frmControls As Control.ControlCollection) As Boolean
        Dim returnBool As Boolean = False
        ' Stops recording, so Text calls from here on no longer extend ControlNames.
        CheckControls = False

        ' Numbering starts at 1 for an unknown section, otherwise at the section's largest key
        ' plus 1. It is passed ByRef, so each written line takes the next number.
        Dim Control_ID As Integer = 1
        Dim ini_AlphaCamFile As Inifile
        Dim ini_ControlsFile As Inifile
        Dim controlText As String

        ' With WriteToFile off, nothing is checked and the result is False.
        If WriteToFile Then
            ini_AlphaCamFile = New Inifile(FileName)
            ini_ControlsFile = New Inifile(CheckControlFileName)


            If Sections.ContainsKey(pSection) Then
                Dim dt As SortedList
                dt = Sections(pSection)

                'Next Index Holen
                Dim control_ID_max As Integer

                control_ID_max = 0
                For Each tControl_ID_new As Integer In dt.Keys
                    If CInt(control_ID_max) < CInt(tControl_ID_new) Then
                        control_ID_max = tControl_ID_new
                    End If
                Next

                Control_ID = control_ID_max + 1
            End If


            ' The form caption is checked under the form's name.
            If frmText <> "" AndAlso WriteMissingControlList(pSection, frmName, frmText, ini_ControlsFile, Control_ID) Then
                returnBool = True
            End If

            controlText = ""
            For Each Control As Control In frmControls
                ' Controls of these types are skipped entirely, and the children of a
                ' SplitContainer are not visited.
                If TypeOf (Control) Is PictureBox OrElse TypeOf (Control) Is TextBox OrElse TypeOf (Control) Is ProgressBar OrElse TypeOf (Control) Is SplitContainer Then

                ElseIf TypeOf (Control) Is MenuStrip Then
                    Dim menu As MenuStrip = CType(Control, MenuStrip)
                    ' Only top-level menu items and their direct drop-down items are visited;
                    ' deeper submenus are not.
                    For Each item As ToolStripMenuItem In menu.Items
                        If item.Text <> "" Then
                            If WriteMissingControlList(pSection, item.Name, item.Text, ini_ControlsFile, Control_ID) Then
                                returnBool = True
                            End If
                        End If

                        'Children
                        For Each subItem As ToolStripItem In item.DropDownItems
                            If subItem.Text <> "" Then
                                If WriteMissingControlList(pSection, subItem.Name, subItem.Text, ini_ControlsFile, Control_ID) Then
                                    returnBool = True
                                End If
                            End If
                        Next
                    Next
                ElseIf TypeOf (Control) Is Panel Then
                    Dim pane As Panel = CType(Control, Panel)
                    ' Only direct children are visited; a container nested inside has only its own
                    ' Text checked.
                    For Each item As Control In pane.Controls

                        If TypeOf (item) Is PictureBox OrElse TypeOf (item) Is TextBox OrElse TypeOf (item) Is ProgressBar Then

                        ElseIf item.Text <> "" Then
                            If WriteMissingControlList(pSection, item.Name, item.Text, ini_ControlsFile, Control_ID) Then
                                returnBool = True
                            End If
                        End If
                    Next
                ElseIf TypeOf (Control) Is GroupBox Then

                    Dim pane As GroupBox = CType(Control, GroupBox)

                    ' The group box caption is checked before its children.
                    If Control.Text <> "" Then
                        If WriteMissingControlList(pSection, Control.Name, Control.Text, ini_ControlsFile, Control_ID) Then
                            returnBool = True
                        End If
                    End If

                    For Each item As Control In pane.Controls

                        If TypeOf (item) Is PictureBox OrElse TypeOf (item) Is TextBox OrElse TypeOf (item) Is ProgressBar Then

                        ElseIf item.Text <> "" Then
                            If WriteMissingControlList(pSection, item.Name, item.Text, ini_ControlsFile, Control_ID) Then
                                returnBool = True
                            End If
                        End If
                    Next
                ElseIf TypeOf (Control) Is ToolStrip Then
                    Dim pane As ToolStrip = CType(Control, ToolStrip)

                    ' Tool strip items are visited one level deep.
                    For Each item As ToolStripItem In pane.Items
                        If item.Text <> "" Then
                            If WriteMissingControlList(pSection, item.Name, item.Text, ini_ControlsFile, Control_ID) Then
                                returnBool = True
                            End If
                        End If

                    Next
                Else
                    ' Any other control has only its own Text checked; its children are not
                    ' visited.
                    If Control.Text <> "" Then
                        If WriteMissingControlList(pSection, Control.Name, Control.Text, ini_ControlsFile, Control_ID) Then
                            returnBool = True
                        End If
                    End If
                End If
            Next

            ' True means at least one line was written to the controls file.
            If returnBool Then
                Return True
            End If

        End If
        Return False

    End Function


    ''' <summary>
    ''' Searches ControlNames linearly. For a name not found, it writes a source line under key ID
    ''' and advances ID: section "frmMain", ID 5 and button btnOk with text "OK" give btnOk.Text =
    ''' AS_MultiLing.Text("frmMain", 5, "OK", "", "btnOk"). It has no declared return type, so the
    ''' Boolean comes back as Object.
    ''' </summary>
    Private Shared Function WriteMissingControlList(pSection As String, pObjectName As String, pObjectText As String, ini_ControlsFile As Inifile, ByRef ID As Integer)
        Dim isFound As Boolean = False
        Dim newObject As String
        Dim controlName As String

        For Each controlName In ControlNames
            If controlName = pObjectName Then
                isFound = True
                Exit For
            End If
        Next

        If isFound = False Then
            newObject = pObjectName & ".Text = AS_MultiLing.Text(""" & pSection & """, " & ID & ", """ & pObjectText & """, """", """ & pObjectName & """)"
            ' The key is the plain number, with none of the four-digit padding used in the
            ' language file.
            ini_ControlsFile.IniWriteValue(pSection, ID, newObject)
            ID += 1
            Return True
        End If

        Return False
    End Function


    ''' <summary>
    ''' Must run before the forms call Text, so their control names get recorded; ControlTextMissing
    ''' then compares against that list.
    ''' </summary>
    Public Shared Sub ControlsCheckStart()
        If WriteToFile Then
            ControlNames.Clear()
            CheckControls = True
        End If
    End Sub
End Class

''' <summary>
''' Shared settings: the base names of the files that AS_MultiLing and the INI readers use, plus
''' distances, tolerances and colours used elsewhere.
''' </summary>
Public Class AS_Static

    Public Shared ApplicationName As String = "AlphaViewer"

    Public Shared InputMassStab As Double = 1.0#
    Public Shared ColorFocus As Color = Color.FromArgb(255, 255, 200)
    Public Shared ColorAktive As Color = Color.LightSteelBlue
    Public Shared ToolpartsIni As String = "Toolparts.ini"
    Public Shared KruemmlingIni As String = "Kruemm.ini"
    Public Shared MaxFileCount As Integer = 100
    Public Shared MaxMissingFileCount As Integer = 25


    Public Shared FileName As String = "\postprozessor"
    Public Shared FileNameEnd As String = ".cam"
    Public Shared FileNameStandardIni As String = "\CncPost"
    Public Shared IniToolsFileName As String = "\CncTools"
    Public Shared JobListFileName As String = "\JOB.LST"

    'MultiLing
    Public Shared Multi_FileName_Controls As String = "Viewer_Controls"
    Public Shared Multi_FileName_Flemish As String = "Viewer_Flemish"
    Public Shared Multi_FileName_English As String = "Viewer_English"
    Public Shared Multi_FileName_German As String = "Viewer_German"
    Public Shared Multi_FileName_French As String = "Viewer_French"
    Public Shared MultiLing_Error_Count As Integer = 0
    Public Shared MultiLing_Message_Count As Integer = 0
    ''' <summary>
    ''' The upper bound of 100 gives 101 slots, indices 0 through 100.
    ''' </summary>
    Public Shared MultiLing_Error(100) As String
    Public Shared MultiLing(100) As String

    Public Shared FictiveFaceLength As Double = 30.0#
    Public Shared FraeserGoesThroughTolerance As Double = 1.0#
    'Umrechnungsfactor bei mm System von zoll und inch
    Public Shared InputFactor As Double = 1.0#
    Public Shared DrawInputOnScreen As Boolean = False

    Public Shared ZeicenkreuzKlickToleranz As Double = 0.1
    Public Shared MouseClickDistance As Double = 10.0 'Maximale Abstand um Modelectiom von Maus zu erhalten
    Public Shared MouseRubberlineClickDistance As Double = 2.0
    Public Shared MouseClickSamePointDistance As Double = 0.1
    Public Shared MouseClickSameLineDistance As Double = 0.1
    Public Shared MouseClickParallelToleranz As Double = 0.01
    Public Shared MouseClickRubberLineToleranz As Double = 10.0

    Public Shared PreviewColor As Color = Color.FromArgb(255, 0, 255)
    Public Shared PreviewMoveColor As Color = Color.FromArgb(102, 204, 204)

    Public Shared ScreenMargin3D As Integer = 40
    Public Shared ScreenMarginOrtho As Integer = 40
    Public Shared ScreenZoomFaKtorOrtho As Double = 0.8
    Public Shared Z_AchseIsSeitlich As Double = 0.48

    Public Shared MaxLineLength As Double = 400.0
    Public Shared DxfLayerStartIndex As Integer = 10000
    Public Shared MaxRadius As Double = 200.0
    Public Shared MouseDragedToolMoveMinDistance As Double = 15.0

    Public Shared MouseDragedClickedMinDistance As Double = 10.0
    Public Shared MouseLeftClickMaxDragDistance As Double = 10.0
    Public Shared PointDrawRadius As Double = 0.03
    Public Shared BohrungslineLaenge As Double = 0.03
    Public Shared BohrungWaagrechtEndSafetyDistance As Double = 0.001
    Public Shared MinBohrungDistance As Double = 0.001
    Public Shared BohrungWaagrechtRecieveWaagrechteBohrungStaerkeRandToleranz As Double = -0.001
    Public Shared BearbeitungWaagrechtMinSeitenlength As Double = 0.001
    Public Shared MinTaschenLength As Double = 0.001
    Public Shared MinZapfenDepth As Double = 0.001
    Public Shared MinFalzThickness As Double = 0.001
    Public Shared MinTaschenLengthAtEcke As Double = 0.002
    Public Shared EdgeIsRoundedValue As Double = 0.2
    Public Shared MinKruemmlingStaerke As Double = 30.0
    Public Shared WorkpieceHeightAddition As Double = 30.0

    Public Shared KruemmungslinienMinAbstand As Double = 3.0
    Public Shared FraeserWorkpieceSaftyDistanceZ As Double = 50.0
    Public Shared FraeserVertexMinDistance As Double = 0.1

    Public Shared FraesenZumassMinX As Double = 50.0
    Public Shared FraesenZumassMaxX As Double = 70.0
    Public Shared FraesenAbrichtenSeiteZ As Double = 50.0
    Public Shared FraesenAbrichtenObenY As Double = 50.0

    Public Shared OffsetMilling_MinOffset As Double = 0.01

    Public Shared AusklinkLaenge As Double = 10.0

    Public Shared StaticToolFaceCount As Integer = 100

    Public Shared MaxBohrungsDn8 As Double = 0.0161
    Public Shared DefaultSaegeBreite As Double = 0.007

    Public Shared BohrungMaxUeberlappung As Double = 0.021


    Public Shared IdentischToleranz As Double = 0.0001
    Public Shared MatheToleranz As Double = 0.000001
    Public Shared ScanToleranz As Double = 1000000.0
    Public Shared ParallelToleranz As Double = 0.01

    Public Shared MatheParallelToleranz As Double = 0.001
    Public Shared MatheParallelWinkelToleranz As Double = 0.01

    Public Shared FraesIdentischToleranz As Double = 0.1

    Public Shared ClipToleranz As Double = 0.0001
    Public Shared ClipPlaneIdentischToleranz As Double = 0.0001

    Public Shared GrundLichtWangeLaengeMin As Double = 0.001

    Public Shared BezierMaxKnickWinkel As Double = 0.03
    Public Shared BezierSlopeToleranz As Double = 0.0002
    Public Shared BezierMinEckBearbeitunsLength As Double = 0.001

End Class

''' <summary>
''' Binds a single file path to the kernel32 profile-string functions for keyed reads and writes by
''' section.
''' </summary>
Public Class Inifile
    Public path As String

    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileString" (ByVal section As String, ByVal key As String, ByVal val As String, ByVal filePath As String) As Long
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileString" (ByVal section As String, ByVal key As String, ByVal def As String, ByVal retVal As System.Text.StringBuilder, ByVal size As Integer, ByVal filePath As String) As Integer

    'INIPath is Name of Document  
    Public Sub New(ByVal INIPath As String)
        path = INIPath
    End Sub

    ''<summary>  
    ''Write Key-Value to the INI-file  
    ''</summary>  
    Public Sub IniWriteValue(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        ' The API creates the file, section or key as needed; its result is not examined.
        WritePrivateProfileString(Section, Key, Value, path)
    End Sub

    ''<summary>  
    ''Read Key-Value from the INI-File  
    ''</summary>  
    Public Function IniReadValue(ByVal Section As String, ByVal Key As String) As String
        ' Values longer than the 255-character buffer come back truncated, and a missing key
        ' returns an empty string, the default passed in.
        Dim temp As New System.Text.StringBuilder(255)
        GetPrivateProfileString(Section, Key, "", temp, 255, path)
        Return temp.ToString
    End Function
End Class
