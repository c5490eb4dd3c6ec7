' Reads or writes the editable settings of one machining operation on the plate: a poly pocket,
' milling line, rectangular pocket, drilling, saw cut or tenon. BearbeitungProperties picks the
' list for the requested type and searches it backwards for the item whose Index equals pIndex. It
' then either copies that item's values into the caller's AS_Bearb and AS_BearbSeitlich
' structures, or applies only the values whose flag is set in AS_BearbChange. Angles are exchanged
' as a number but stored as a direction vector, and tilt is shifted by 90 between the two sides.
' The read path also returns the plane's IsSeitlich flag, and the write path changes an item only
' while its plane still has the IsSeitlich value passed in.
Imports Tao.OpenGl

Imports System.Math
Imports ASMath
Imports ASFiles

Partial Public Class AS_Plate
    Inherits AS_Object3D

#Region "Properties"

#End Region

#Region "Functions"

    ''' <summary>
    ''' Returns True as soon as an item with Index = pIndex is found in the list for pType, whether
    ''' it was read, written or left alone by the IsSeitlich check. It returns False when no item
    ''' matches, when the list is empty, or when pType is not one of the six handled types, because
    ''' control then leaves the Select without a Return and the Boolean default applies. With
    ''' pGetProperties True the ByRef structures and pIsSeitlich are filled. With False,
    ''' pBearbChange decides which fields of pBearbeitung and pBearbSeite are copied onto the item.
    ''' </summary>
    Public Function BearbeitungProperties(ByVal pID As Integer, ByVal pType As Integer, ByVal pIndex As Integer, ByRef pBearbeitung As AS_Panel.AS_Bearb, ByRef pBearbSeite As AS_Panel.AS_BearbSeitlich, ByRef pBearbChange As AS_Panel.AS_BearbChange, ByRef pIsSeitlich As Boolean, ByVal pGetProperties As Boolean) As Boolean

        ' Stays Nothing for any type not listed below; the Select Case then has no matching
        ' branch, so the list is never touched.
        Dim Bearbeitungen As ArrayList = Nothing
        Dim MinIndex As Integer

        ' This chain and the Select Case below must list the same types, because each Case assumes
        ' Bearbeitungen was set here.
        If pType = AS_ObjektTyp.Polytasche Then
            Bearbeitungen = _Polytaschen
        ElseIf pType = AS_ObjektTyp.Fraesung Then
            Bearbeitungen = _Fraesungen
        ElseIf pType = AS_ObjektTyp.RechteckTasche Then
            Bearbeitungen = _RechteckTaschen
        ElseIf pType = AS_ObjektTyp.Bohrung Then
            Bearbeitungen = _Bohrungen
        ElseIf pType = AS_ObjektTyp.SaegeSchnitt Then
            Bearbeitungen = _Saegeschnitte
        ElseIf pType = AS_ObjektTyp.Zapfen Then
            Bearbeitungen = _Zapfen
        End If


        Select Case pType
#Region "Polytachen"

            Case AS_ObjektTyp.Polytasche

                ' Starts the search at pIndex, clamped to the last valid position. Example: pIndex
                ' = 5 with 3 items gives MinIndex = 2, so positions 2, 1 and 0 are checked. An
                ' empty list gives MinIndex = -1 and the loop does not run.
                MinIndex = Min(pIndex, Bearbeitungen.Count - 1)

                ' Searches downward, so an item is found only if it sits at a position no higher
                ' than its own Index. When positions and Index values agree, the first check
                ' already hits.
                For i As Integer = MinIndex To 0 Step -1

                    Dim pRectTasche As AS_PolyTasche = Bearbeitungen.Item(i)
                    ' Matching is by the item's Index property, not by its position in the list.
                    If pRectTasche.Index = pIndex Then
                        ' Read path: copies the item into the caller's structures. OffsetZ is not
                        ' read for poly pockets, unlike the other types.
                        If pGetProperties Then
                            pBearbeitung.Depth = pRectTasche.Tiefe
                            pBearbeitung.IsDrillThrough = pRectTasche.IsMillThrough
                            pIsSeitlich = pRectTasche.Ebene.IsSeitlich
                            ' GetMitteUnten receives the IsMitteZ and FromBottom fields; on the
                            ' write path SetMitteUnten takes the same pair back.
                            pRectTasche.Ebene.GetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                            ' The angle shown to the caller is the angle of WinkelVektor seen from
                            ' the origin, so only the direction of the stored vector matters.
                            pBearbeitung.Angle = Mathe.GetAngle(0, 0, pRectTasche.WinkelVektor.X, pRectTasche.WinkelVektor.Y)
                            ' Tilt is shown relative to 90. Example: a stored Neigung of 90 is
                            ' reported as 0, and 120 as 30.
                            pBearbeitung.Neigung = pRectTasche.Neigung - 90
                        Else
                            ' Write path: nothing is changed if the caller's IsSeitlich no longer
                            ' matches the item's plane, but the match still returns True.
                            If pIsSeitlich = pRectTasche.Ebene.IsSeitlich Then
                                ' Each field is written only when its change flag is set, so
                                ' unflagged fields in pBearbeitung are ignored even if they hold
                                ' other values.
                                If pBearbChange.DepthChanged Then
                                    pRectTasche.Tiefe = pBearbeitung.Depth
                                End If

                                If pBearbChange.IsDrillTroughChanged Then
                                    pRectTasche.IsMillThrough = pBearbeitung.IsDrillThrough
                                End If

                                If pBearbChange.IsObenUntenTypChanged Then
                                End If
                                If pBearbChange.AngleChanged Then
                                    ' The angle is not stored itself; the direction vector is
                                    ' rebuilt from its cosine and sine, which the read path turns
                                    ' back into an angle.
                                    pRectTasche.WinkelVektor = New AS_Vector2d(Mathe.Cos(pBearbeitung.Angle), Mathe.Sin(pBearbeitung.Angle))
                                End If
                                If pBearbChange.NeigungChanged Then
                                    ' Reverses the read offset. Example: an entered tilt of 15 is
                                    ' stored as 105.
                                    pRectTasche.Neigung = pBearbeitung.Neigung + 90
                                End If

                                ' For poly pockets only the plane settings are applied here;
                                ' unlike the other types, no OffsetZ is written afterwards.
                                If pBearbChange.IsMitteChanged OrElse pBearbChange.IsFromBottomChanged Then
                                    pRectTasche.Ebene.SetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                                ElseIf pBearbChange.OffZChanged Then
                                    '--Do nothing
                                End If
                            End If
                        End If
                        ' Stops at the first match, so at most one item is read or changed per
                        ' call. If the loop ends without a match, control leaves the Select and
                        ' the function returns False.
                        Return True
                    End If
                Next
#End Region

#Region "Fraesungen"

            Case AS_ObjektTyp.Fraesung

                ' Same clamped downward search as for the other types.
                MinIndex = Min(pIndex, Bearbeitungen.Count - 1)

                For i As Integer = MinIndex To 0 Step -1
                    Dim pFraesLinie As AS_FraesLinie = Bearbeitungen.Item(i)
                    If pFraesLinie.Index = pIndex Then
                        If pGetProperties Then
                            ' Width, depth and the X and Y offsets are copied directly;
                            ' KorrekturTyp is derived from the correction enum below.
                            pBearbeitung.Width = pFraesLinie.Breite
                            pBearbeitung.Depth = pFraesLinie.Tiefe
                            pBearbeitung.OffsetX = pFraesLinie.OffsetX
                            pBearbeitung.ToolIndex = pFraesLinie.ToolIndex

                            pIsSeitlich = pFraesLinie.Ebene.IsSeitlich
                            pFraesLinie.Ebene.GetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                            ' Milling lines also report their Z offset into the side-plane
                            ' structure, which the write path feeds back through SetOffsetZ.
                            pBearbSeite.OffsetZ = pFraesLinie.GetOffsetZ
                            pBearbeitung.OffsetY = pFraesLinie.OffsetY
                            ' Set to 0 first, so any correction other than Right or Left, such as
                            ' Middle, reads as 0.
                            pBearbeitung.KorrekturTyp = 0
                            pBearbeitung.Neigung = pFraesLinie.Neigung - 90
                            pBearbeitung.Angle = Mathe.GetAngle(0, 0, pFraesLinie.WinkelVektor.X, pFraesLinie.WinkelVektor.Y)

                            ' Maps the correction to the number the caller edits: Right becomes 1
                            ' and Left becomes 2.
                            Select Case pFraesLinie.Korrektur
                                Case AS_FraesLinie.AS_Korrektur.Right
                                    pBearbeitung.KorrekturTyp = 1
                                Case AS_FraesLinie.AS_Korrektur.Left
                                    pBearbeitung.KorrekturTyp = 2
                            End Select

                        Else
                            ' Same IsSeitlich guard as for the other types; a mismatch leaves the
                            ' milling line unchanged.
                            If pIsSeitlich = pFraesLinie.Ebene.IsSeitlich Then
                                If pBearbChange.LengthChanged AndAlso pFraesLinie.Ebene.IsSeitlich Then
                                End If


                                If pBearbChange.DepthChanged Then
                                    pFraesLinie.Tiefe = pBearbeitung.Depth
                                End If

                                If pBearbChange.ToolindexChanged Then
                                    ' A tool change passes the whole tool description, with half
                                    ' of Diameter as the first argument. Breite is then taken over
                                    ' from Width so the stored width matches the new tool.
                                    pFraesLinie.SetToolIndex(pBearbeitung.Diameter / 2, pBearbeitung.Depth2, pBearbeitung.Depth2, pBearbeitung.Diameter2, pBearbeitung.Width, pBearbeitung.Length, pBearbeitung.FraesTyp, pBearbeitung.OffsetX, pBearbeitung.OffsetY, pBearbeitung.ToolIndex)
                                    pFraesLinie.Breite = pBearbeitung.Width
                                End If
                                If pBearbChange.OffxChanged Then
                                    pFraesLinie.OffsetX = pBearbeitung.OffsetX
                                End If
                                If pBearbChange.OffYChanged Then
                                    pFraesLinie.OffsetY = pBearbeitung.OffsetY
                                End If
                                ' The outline points depend on tool and offsets, so they are
                                ' regenerated whenever any of these three changed.
                                If pBearbChange.ToolindexChanged OrElse pBearbChange.OffxChanged OrElse pBearbChange.OffYChanged Then
                                    pFraesLinie.CreateUmrissPoints()
                                End If

                                ' IsFromBottom is set directly here and is also passed to the
                                ' plane through SetMitteUnten further down when the from-bottom
                                ' flag changed.
                                If pBearbChange.IsFromBottomChanged Then
                                    pFraesLinie.IsFromBottom = pBearbeitung.FromBottom
                                End If

                                ' The correction is reset to Middle first, then set to Right or
                                ' Left from KorrekturTyp only when the plane is not a middle side
                                ' plane. Any value other than 1 or 2 leaves it at Middle.
                                If pBearbChange.IsObenUntenTypChanged Then
                                    pFraesLinie.Korrektur = AS_FraesLinie.AS_Korrektur.Middle
                                    If Not pFraesLinie.Ebene.IsSeitlichMitte Then
                                        Select Case pBearbeitung.KorrekturTyp
                                            Case 1
                                                pFraesLinie.Korrektur = AS_FraesLinie.AS_Korrektur.Right
                                            Case 2
                                                pFraesLinie.Korrektur = AS_FraesLinie.AS_Korrektur.Left
                                        End Select
                                    End If
                                End If
                                ' Runs after the correction has been set, so the outline is
                                ' rebuilt with the new correction. For tool or offset changes this
                                ' regenerates the outline again.
                                If pBearbChange.IsObenUntenTypChanged OrElse pBearbChange.ToolindexChanged OrElse pBearbChange.OffxChanged OrElse pBearbChange.OffYChanged Then
                                    pFraesLinie.CreateUmrissPoints()
                                End If


                                ' The plane must be changed before OffsetZ is written, because
                                ' SetOffsetZ then applies the caller's offset on top of the new
                                ' plane settings.
                                If pBearbChange.IsMitteChanged OrElse pBearbChange.IsFromBottomChanged Then
                                    'Zuerst Ebene neu belegen und sicherheitshalber noch OffsetZ
                                    'danach Offset überschreiben
                                    pFraesLinie.Ebene.SetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                                    ' A middle side plane always gets the Middle correction,
                                    ' whatever KorrekturTyp says.
                                    If pFraesLinie.Ebene.IsSeitlichMitte Then
                                        pFraesLinie.Korrektur = AS_FraesLinie.AS_Korrektur.Middle
                                    End If
                                    ' Writes the Z offset again after the plane change, even if
                                    ' OffZChanged is not set, so a changed plane keeps the
                                    ' caller's offset.
                                    pFraesLinie.SetOffsetZ(pBearbSeite.OffsetZ)
                                ElseIf pBearbChange.OffZChanged Then
                                    ' With no plane change, only the offset itself is applied.
                                    pFraesLinie.SetOffsetZ(pBearbSeite.OffsetZ)
                                End If

                                ' The direction is rebuilt from the angle, as for the other types.
                                If pBearbChange.AngleChanged Then
                                    pFraesLinie.WinkelVektor = New AS_Vector2d(Mathe.Cos(pBearbeitung.Angle), Mathe.Sin(pBearbeitung.Angle))
                                End If
                                If pBearbChange.NeigungChanged Then
                                    pFraesLinie.Neigung = pBearbeitung.Neigung + 90
                                End If
                            End If
                        End If
                        Return True
                    End If
                Next
#End Region

#Region "Rechtecktaschen"

            Case AS_ObjektTyp.RechteckTasche

                ' Same clamped downward search as above.
                MinIndex = Min(pIndex, Bearbeitungen.Count - 1)

                For i As Integer = MinIndex To 0 Step -1
                    Dim pRectTasche As AS_RechteckTasche = Bearbeitungen.Item(i)
                    If pRectTasche.Index = pIndex Then
                        If pGetProperties Then
                            pBearbeitung.Width = pRectTasche.Breite
                            pBearbeitung.Depth = pRectTasche.Tiefe
                            ' Rectangular pockets also report Length, as Laenge, and their
                            ' through-milling flag.
                            pBearbeitung.Length = pRectTasche.Laenge
                            pBearbeitung.IsDrillThrough = pRectTasche.IsMillThrough
                            pIsSeitlich = pRectTasche.Ebene.IsSeitlich
                            pRectTasche.Ebene.GetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                            ' The Z offset comes from the item and goes into the side-plane
                            ' structure, as for milling lines.
                            pBearbSeite.OffsetZ = pRectTasche.GetOffsetZ

                            pBearbeitung.Angle = Mathe.GetAngle(0, 0, pRectTasche.WinkelVektor.X, pRectTasche.WinkelVektor.Y)
                            pBearbeitung.Neigung = pRectTasche.Neigung - 90

                            ' Default 0 covers Middle and any other value; only Right and Left map
                            ' to 1 and 2.
                            pBearbeitung.KorrekturTyp = 0
                            Select Case pRectTasche.Korrektur
                                Case AS_RechteckTasche.AS_Korrektur.Right
                                    pBearbeitung.KorrekturTyp = 1
                                Case AS_RechteckTasche.AS_Korrektur.Left
                                    pBearbeitung.KorrekturTyp = 2
                            End Select

                        Else
                            ' Writes only while the plane's IsSeitlich equals the value passed in.
                            If pIsSeitlich = pRectTasche.Ebene.IsSeitlich Then
                                If pBearbChange.WidthChanged Then
                                    pRectTasche.Breite = pBearbeitung.Width
                                End If
                                If pBearbChange.LengthChanged Then
                                    pRectTasche.Laenge = pBearbeitung.Length
                                End If
                                If pBearbChange.DepthChanged Then
                                    pRectTasche.Tiefe = pBearbeitung.Depth
                                End If
                                If pBearbChange.IsDrillTroughChanged Then
                                    pRectTasche.IsMillThrough = pBearbeitung.IsDrillThrough
                                End If

                                ' Same correction rule as for milling lines: reset to Middle, then
                                ' Right or Left only on a plane that is not a middle side plane.
                                If pBearbChange.IsObenUntenTypChanged Then
                                    pRectTasche.Korrektur = AS_RechteckTasche.AS_Korrektur.Middle
                                    If Not pRectTasche.Ebene.IsSeitlichMitte Then
                                        Select Case pBearbeitung.KorrekturTyp
                                            Case 1
                                                pRectTasche.Korrektur = AS_RechteckTasche.AS_Korrektur.Right
                                            Case 2
                                                pRectTasche.Korrektur = AS_RechteckTasche.AS_Korrektur.Left
                                        End Select
                                    End If
                                End If
                                If pBearbChange.AngleChanged Then
                                    pRectTasche.WinkelVektor = New AS_Vector2d(Mathe.Cos(pBearbeitung.Angle), Mathe.Sin(pBearbeitung.Angle))
                                End If
                                If pBearbChange.NeigungChanged Then
                                    pRectTasche.Neigung = pBearbeitung.Neigung + 90
                                End If

                                ' Plane first, then the middle-plane correction rule, then the
                                ' offset, so the final offset and correction fit the new plane.
                                If pBearbChange.IsMitteChanged OrElse pBearbChange.IsFromBottomChanged Then
                                    'Zuerst Ebene neu belegen und sicherheitshalber noch OffsetZ
                                    'danach Offset überschreiben
                                    pRectTasche.Ebene.SetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                                    If pRectTasche.Ebene.IsSeitlichMitte Then
                                        pRectTasche.Korrektur = AS_RechteckTasche.AS_Korrektur.Middle
                                    End If
                                    ' The Z offset is rewritten after every plane change, not only
                                    ' when OffZChanged is set.
                                    pRectTasche.SetOffsetZ(pBearbSeite.OffsetZ)

                                ElseIf pBearbChange.OffZChanged Then
                                    pRectTasche.SetOffsetZ(pBearbSeite.OffsetZ)
                                End If


                            End If
                        End If
                        Return True
                    End If
                Next
#End Region

#Region "Bohrungen"

            Case AS_ObjektTyp.Bohrung

                ' Same clamped downward search as above.
                MinIndex = Min(pIndex, Bearbeitungen.Count - 1)

                For i As Integer = MinIndex To 0 Step -1
                    Dim pRectTasche As AS_Bohrung = Bearbeitungen.Item(i)
                    If pRectTasche.Index = pIndex Then
                        If pGetProperties Then

                            ' For drillings the caller's Width field carries the diameter DN.
                            pBearbeitung.Width = pRectTasche.DN
                            pBearbeitung.Depth = pRectTasche.Tiefe
                            pBearbeitung.IsDrillThrough = pRectTasche.IsDrillThrough
                            pIsSeitlich = pRectTasche.Ebene.IsSeitlich
                            pRectTasche.Ebene.GetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                            ' Drillings have no correction, so KorrekturTyp is not written on this
                            ' path.
                            pBearbSeite.OffsetZ = pRectTasche.GetOffsetZ

                            pBearbeitung.Neigung = pRectTasche.Neigung - 90
                            pBearbeitung.Angle = Mathe.GetAngle(0, 0, pRectTasche.WinkelVektor.X, pRectTasche.WinkelVektor.Y)

                        Else
                            ' Writes only while the plane's IsSeitlich equals the value passed in.
                            If pIsSeitlich = pRectTasche.Ebene.IsSeitlich Then
                                If pBearbChange.WidthChanged Then
                                    pRectTasche.DN = pBearbeitung.Width
                                    ' The circle geometry depends on DN and is rebuilt right after
                                    ' each diameter change.
                                    pRectTasche.CreateCircle()
                                End If
                                If pBearbChange.AngleChanged Then
                                    pRectTasche.WinkelVektor = New AS_Vector2d(Mathe.Cos(pBearbeitung.Angle), Mathe.Sin(pBearbeitung.Angle))
                                End If
                                If pBearbChange.NeigungChanged Then
                                    pRectTasche.Neigung = pBearbeitung.Neigung + 90
                                End If
                                If pBearbChange.DepthChanged Then
                                    pRectTasche.Tiefe = pBearbeitung.Depth
                                End If
                                If pBearbChange.IsDrillTroughChanged Then
                                    pRectTasche.IsDrillThrough = pBearbeitung.IsDrillThrough
                                End If

                                ' Plane first, then the Z offset; drillings have no correction to
                                ' reset on a middle side plane.
                                If pBearbChange.IsMitteChanged OrElse pBearbChange.IsFromBottomChanged Then
                                    'Zuerst Ebene neu belegen und sicherheitshalber noch OffsetZ
                                    'danach Offset überschreiben
                                    pRectTasche.Ebene.SetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                                    pRectTasche.SetOffsetZ(pBearbSeite.OffsetZ)

                                ElseIf pBearbChange.OffZChanged Then
                                    pRectTasche.SetOffsetZ(pBearbSeite.OffsetZ)
                                End If

                            End If
                        End If
                        Return True
                    End If
                Next
#End Region

#Region "Saegeschnitte"

            Case AS_ObjektTyp.SaegeSchnitt

                ' Same clamped downward search as above.
                MinIndex = Min(pIndex, Bearbeitungen.Count - 1)

                For i As Integer = MinIndex To 0 Step -1
                    Dim pRectTasche As AS_SaegeSchnitt = Bearbeitungen.Item(i)
                    If pRectTasche.Index = pIndex Then
                        If pGetProperties Then

                            pBearbeitung.Width = pRectTasche.SchnittBreite
                            pBearbeitung.Depth = pRectTasche.Tiefe
                            ' Length is read through Getlength; the write path sets it only for
                            ' side planes.
                            pBearbeitung.Length = pRectTasche.Getlength
                            ' IsWidthSet reports whether an explicit cut width is stored. A width
                            ' at or below IdentischToleranz, such as 0, counts as not set.
                            If pRectTasche.SchnittBreite > AS_Static.IdentischToleranz Then
                                pBearbeitung.IsWidthSet = True
                            Else
                                pBearbeitung.IsWidthSet = False
                            End If
                            pBearbeitung.IsDrillThrough = pRectTasche.IsCutThrough

                            ' Saw cuts report a fixed angle of 0, and the write path never changes
                            ' their direction.
                            pBearbeitung.Angle = 0.0
                            pBearbeitung.Neigung = pRectTasche.Neigung - 90
                            pIsSeitlich = pRectTasche.Ebene.IsSeitlich
                            pRectTasche.Ebene.GetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                            pBearbSeite.OffsetZ = pRectTasche.GetOffsetZ
                            pBearbeitung.KorrekturTyp = 0
                            Select Case pRectTasche.Korrektur
                                Case AS_SaegeSchnitt.AS_Korrektur.Right
                                    pBearbeitung.KorrekturTyp = 1
                                Case AS_SaegeSchnitt.AS_Korrektur.Left
                                    pBearbeitung.KorrekturTyp = 2
                            End Select
                        Else
                            ' Writes only while the plane's IsSeitlich equals the value passed in.
                            If pIsSeitlich = pRectTasche.Ebene.IsSeitlich Then
                                If pBearbChange.WidthChanged Then
                                    pRectTasche.SchnittBreite = pBearbeitung.Width
                                End If
                                ' Runs after the width update, so clearing IsWidthSet sets
                                ' SchnittBreite to 0 even if a new width was written in the same
                                ' call. On the read path this 0 then gives IsWidthSet False.
                                If pBearbChange.IsFixedWidthChanged Then
                                    If pBearbeitung.IsWidthSet Then

                                    Else
                                        pRectTasche.SchnittBreite = 0
                                    End If
                                End If
                                ' A new length is applied only when the saw cut lies on a side
                                ' plane; otherwise the length change is ignored.
                                If pBearbChange.LengthChanged AndAlso pRectTasche.Ebene.IsSeitlich Then
                                    pRectTasche.Setlength(pBearbeitung.Length)
                                End If
                                If pBearbChange.DepthChanged Then
                                    pRectTasche.Tiefe = pBearbeitung.Depth
                                End If
                                If pBearbChange.NeigungChanged Then
                                    pRectTasche.Neigung = pBearbeitung.Neigung + 90
                                End If
                                If pBearbChange.IsDrillTroughChanged Then
                                    ' The caller's drill-through flag is used as the saw cut's
                                    ' cut-through flag.
                                    pRectTasche.IsCutThrough = pBearbeitung.IsDrillThrough
                                End If

                                ' Same correction rule as for the other types: Middle by default,
                                ' Right or Left only off a middle side plane.
                                If pBearbChange.IsObenUntenTypChanged Then
                                    pRectTasche.Korrektur = AS_SaegeSchnitt.AS_Korrektur.Middle
                                    If Not pRectTasche.Ebene.IsSeitlichMitte Then
                                        Select Case pBearbeitung.KorrekturTyp
                                            Case 1
                                                pRectTasche.Korrektur = AS_SaegeSchnitt.AS_Korrektur.Right
                                            Case 2
                                                pRectTasche.Korrektur = AS_SaegeSchnitt.AS_Korrektur.Left
                                        End Select
                                    End If
                                End If

                                ' Plane first, then the middle-plane correction rule, then the Z
                                ' offset.
                                If pBearbChange.IsMitteChanged OrElse pBearbChange.IsFromBottomChanged Then
                                    'Zuerst Ebene neu belegen und sicherheitshalber noch OffsetZ
                                    'danach Offset überschreiben
                                    pRectTasche.Ebene.SetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                                    If pRectTasche.Ebene.IsSeitlichMitte Then
                                        pRectTasche.Korrektur = AS_SaegeSchnitt.AS_Korrektur.Middle
                                    End If
                                    pRectTasche.SetOffsetZ(pBearbSeite.OffsetZ)

                                ElseIf pBearbChange.OffZChanged Then
                                    pRectTasche.SetOffsetZ(pBearbSeite.OffsetZ)
                                End If


                            End If
                        End If
                        Return True
                    End If
                Next
#End Region

#Region "Zapfen"

            Case AS_ObjektTyp.Zapfen

                ' Same clamped downward search as above.
                MinIndex = Min(pIndex, Bearbeitungen.Count - 1)

                For i As Integer = MinIndex To 0 Step -1
                    Dim pZapfen As AS_Zapfen = Bearbeitungen.Item(i)
                    If pZapfen.Index = pIndex Then
                        If pGetProperties Then

                            ' FraesTyp tells the caller the tenon kind: 1 when IsZinken is set, 0
                            ' otherwise.
                            If pZapfen.IsZinken Then
                                pBearbeitung.FraesTyp = 1
                            Else
                                pBearbeitung.FraesTyp = 0
                            End If


                            pBearbeitung.Width = pZapfen.Breite
                            pBearbeitung.Depth = pZapfen.Tiefe
                            pBearbeitung.Length = pZapfen.Laenge
                            ' For tenons the drill-through flag carries WithIsPlateStaerke, and
                            ' the write path copies it back the same way.
                            pBearbeitung.IsDrillThrough = pZapfen.WithIsPlateStaerke
                            pIsSeitlich = pZapfen.Ebene.IsSeitlich
                            pZapfen.Ebene.GetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                            pBearbSeite.OffsetZ = pZapfen.GetOffsetZ
                            pBearbeitung.KorrekturTyp = 0
                            Select Case pZapfen.Korrektur
                                Case AS_Zapfen.AS_Korrektur.Right
                                    pBearbeitung.KorrekturTyp = 1
                                Case AS_Zapfen.AS_Korrektur.Left
                                    pBearbeitung.KorrekturTyp = 2
                            End Select
                        Else
                            ' Writes only while the plane's IsSeitlich equals the value passed in.
                            ' Tenons have no angle or tilt fields in either direction.
                            If pIsSeitlich = pZapfen.Ebene.IsSeitlich Then
                                If pBearbChange.WidthChanged Then
                                    pZapfen.Breite = pBearbeitung.Width
                                End If
                                If pBearbChange.LengthChanged Then
                                    pZapfen.Laenge = pBearbeitung.Length
                                End If
                                If pBearbChange.DepthChanged Then
                                    pZapfen.Tiefe = pBearbeitung.Depth
                                End If
                                If pBearbChange.IsDrillTroughChanged Then
                                    pZapfen.WithIsPlateStaerke = pBearbeitung.IsDrillThrough
                                End If

                                If pBearbChange.IsObenUntenTypChanged Then
                                    pZapfen.Korrektur = AS_Zapfen.AS_Korrektur.Middle
                                    If Not pZapfen.Ebene.IsSeitlichMitte Then
                                        Select Case pBearbeitung.KorrekturTyp
                                            Case 1
                                                pZapfen.Korrektur = AS_Zapfen.AS_Korrektur.Right
                                            Case 2
                                                pZapfen.Korrektur = AS_Zapfen.AS_Korrektur.Left
                                        End Select
                                    End If
                                End If

                                ' Plane first, then the middle-plane correction rule, then the Z
                                ' offset, as for the other types with a correction.
                                If pBearbChange.IsMitteChanged OrElse pBearbChange.IsFromBottomChanged Then
                                    'Zuerst Ebene neu belegen und sicherheitshalber noch OffsetZ
                                    'danach Offset überschreiben
                                    pZapfen.Ebene.SetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                                    If pZapfen.Ebene.IsSeitlichMitte Then
                                        pZapfen.Korrektur = AS_Zapfen.AS_Korrektur.Middle
                                    End If
                                    pZapfen.SetOffsetZ(pBearbSeite.OffsetZ)

                                ElseIf pBearbChange.OffZChanged Then
                                    pZapfen.SetOffsetZ(pBearbSeite.OffsetZ)
                                End If
                            End If
                        End If
                        ' The last branch; a tenon list without a matching Index falls through to
                        ' the end of the function and returns False.
                        Return True
                    End If
                Next
#End Region

        End Select


    End Function
#End Region

End Class
