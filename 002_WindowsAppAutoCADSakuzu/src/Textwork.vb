''' <summary>
''' Lets the user pick lines and lightweight polylines in the running AutoCAD drawing, and writes
''' the endpoints of each straight segment they contain to the text file at Hairetsu.sFilePathD_A.
''' GetMain walks the selection twice. The first pass counts segments to size the shared Hairetsu
''' arrays. The second pass fills stLine and stPolyline with each segment's endpoints. Polylines
''' whose ends meet, or that form an axis-aligned open outline, are treated as closed, and the
''' vertex rings of the first two such polylines are kept in stPolylineRng and stPolylineRng2.
''' Errors raised after On Error jump to L0, which still empties and may rewrite the output file.
''' </summary>
Public Class Textwork
    Sub GetMain()
        Dim r As New System.Random()
        Dim i2 As Integer
        Dim numLine As Integer
        Dim numPolyline As Integer
        Dim DimCount As Integer
        Dim numLineTki As Integer
        Dim ziku As Integer
        Dim indexNo As Integer
        Dim numRng As Integer
        Dim numRng2 As Integer
        Dim sng As String
        Dim ss1 As AutoCAD.AcadSelectionSet
        Dim rn As Integer



        ' The random number from 1 to 10000 becomes the selection set name, so a fresh name is
        ' unlikely to match a set already in the document.
        rn = r.Next(1, 10001)
        sng = rn.ToString
        ' Attaches to an AutoCAD instance that is already running; this call comes before On
        ' Error, so a failure here is not routed to L0.
        Dim app As AutoCAD.AcadApplication = GetObject(, "AutoCAD.Application")
        app.Visible = True

        ' From here any runtime error jumps to L0, skipping the rest of the parsing and
        ' ss1.Delete.
        On Error GoTo L0

        ss1 = app.ActiveDocument.ModelSpace.Document.SelectionSets.Add(sng)
        ss1.SelectOnScreen()

        ' ziku ends as the index of the last segment: it starts at -1 and adds one per line plus
        ' one per polyline segment.
        ziku = -1

        For Each Entity In ss1
            If Entity.ObjectName = "AcDbLine" Then
                ziku = ziku + 1
            End If
            If Entity.ObjectName = "AcDbPolyline" Then
                ' Coordinates holds x,y pairs, so a polyline with n vertices has UBound 2n-1 and
                ' adds (DimCount-1)/2 = n-1 segments; for example, 4 vertices give UBound 7 and 3
                ' segments.
                DimCount = UBound(Entity.Coordinates)
                ziku = ziku + (DimCount - 1) / 2
            End If
        Next

        ' stLine gets one slot per counted segment and the point arrays get two, since their upper
        ' bound is ziku*2+1; closing sides added later grow stLine and stPolyline with ReDim
        ' Preserve.
        ReDim Hairetsu.stLine(ziku)
        ReDim Hairetsu.stPolyline(ziku * 2 + 1)
        ReDim Hairetsu.stPolylineRng(ziku * 2 + 1)
        ReDim Hairetsu.stPolylineRng2(ziku * 2 + 1)
        numLine = 0
        numPolyline = 0
        ' indexNo counts polylines recognised as closed: at 0 vertices go to stPolylineRng, at 1
        ' to stPolylineRng2, and at 2 or more no ring is stored.
        indexNo = 0
        ' numLineTki tracks the index of the last stored segment and sets the range of both output
        ' loops.
        numLineTki = -1

        For Each Entity In ss1
            ' オブジェクト名を取得
            If Entity.ObjectName = "AcDbLine" Then
                ' 線分の場合、座標を取得
                Hairetsu.stLine(numLine).stPoint.ptX = Entity.startpoint(0)
                Hairetsu.stLine(numLine).stPoint.ptY = Entity.startpoint(1)
                Hairetsu.stLine(numLine).enPoint.ptX = Entity.endpoint(0)
                Hairetsu.stLine(numLine).enPoint.ptY = Entity.endpoint(1)

                numLine = numLine + 1

                ' A line also fills two consecutive stPolyline slots, so stPolyline(2k) and (2k+1)
                ' hold the endpoints of stLine(k).
                Hairetsu.stPolyline(numPolyline).ptX = Entity.startpoint(0)
                Hairetsu.stPolyline(numPolyline).ptY = Entity.startpoint(1)
                Hairetsu.stPolyline(numPolyline + 1).ptX = Entity.endpoint(0)
                Hairetsu.stPolyline(numPolyline + 1).ptY = Entity.endpoint(1)

                numPolyline = numPolyline + 2
                numLineTki = numLineTki + 1

            ElseIf Entity.ObjectName = "AcDbPolyline" Then

                ' Ring counters restart for each polyline, so an open polyline's ring is
                ' overwritten by the next polyline while indexNo is unchanged.
                numRng = 0
                numRng2 = 0

                DimCount = UBound(Entity.Coordinates, 1)
                ' ポリライン・2Dポリラインの場合、座標を取得

                For a = 0 To DimCount - 3 Step 2
                    ' Each step joins vertex a/2 to the next one; with UBound 5 (3 vertices), a
                    ' runs 0 and 2, giving 2 segments.
                    Hairetsu.stLine(numLine).stPoint.ptX = Entity.Coordinates(a)
                    Hairetsu.stLine(numLine).stPoint.ptY = Entity.Coordinates(a + 1)
                    Hairetsu.stLine(numLine).enPoint.ptX = Entity.Coordinates(a + 2)
                    Hairetsu.stLine(numLine).enPoint.ptY = Entity.Coordinates(a + 3)

                    numLine = numLine + 1

                    Hairetsu.stPolyline(numPolyline).ptX = Entity.Coordinates(a)
                    Hairetsu.stPolyline(numPolyline).ptY = Entity.Coordinates(a + 1)
                    Hairetsu.stPolyline(numPolyline + 1).ptX = Entity.Coordinates(a + 2)
                    Hairetsu.stPolyline(numPolyline + 1).ptY = Entity.Coordinates(a + 3)

                    numPolyline = numPolyline + 2

                    ' Only the start vertex of each segment enters the ring, so the last vertex is
                    ' added only by the closing branches below.
                    If indexNo = 0 Then
                        Hairetsu.stPolylineRng(numRng).ptX = Entity.Coordinates(a)
                        Hairetsu.stPolylineRng(numRng).ptY = Entity.Coordinates(a + 1)
                        numRng = numRng + 1
                    ElseIf indexNo = 1 Then
                        Hairetsu.stPolylineRng2(numRng2).ptX = Entity.Coordinates(a)
                        Hairetsu.stPolylineRng2(numRng2).ptY = Entity.Coordinates(a + 1)
                        numRng2 = numRng2 + 1
                    End If
                    numLineTki = numLineTki + 1

                    'ポリラインの始点、終点を繰り返して二度取得するのを防ぐため。
                    If a = DimCount - 3 Then
                        ' On the last segment, if the last vertex equals the first within 0.0001,
                        ' the first vertex is appended again to close the ring and the polyline
                        ' counts as closed.
                        If Math.Abs(Entity.Coordinates(0) - Entity.Coordinates(UBound(Entity.Coordinates, 1) - 1)) < 0.0001 And Math.Abs(Entity.Coordinates(1) - Entity.Coordinates(UBound(Entity.Coordinates, 1))) < 0.0001 Then
                            If indexNo = 0 Then
                                Hairetsu.stPolylineRng(numRng).ptX = Entity.Coordinates(0)
                                Hairetsu.stPolylineRng(numRng).ptY = Entity.Coordinates(1)
                                numRng = numRng + 1
                            ElseIf indexNo = 1 Then
                                Hairetsu.stPolylineRng2(numRng2).ptX = Entity.Coordinates(0)
                                Hairetsu.stPolylineRng2(numRng2).ptY = Entity.Coordinates(1)
                                numRng2 = numRng2 + 1
                            End If
                            indexNo = indexNo + 1
                        ElseIf (Math.Abs(Entity.Coordinates(0) - Entity.Coordinates(2)) < 0.0001 And Math.Abs(Entity.Coordinates(1) - Entity.Coordinates(UBound(Entity.Coordinates, 1))) < 0.0001) _
                            Or (Math.Abs(Entity.Coordinates(0) - Entity.Coordinates(UBound(Entity.Coordinates, 1) - 1)) < 0.0001 And Math.Abs(Entity.Coordinates(1) - Entity.Coordinates(3)) < 0.0001) Then

                            ' Reached when the first vertex shares its X with the second and its Y
                            ' with the last, or its X with the last and its Y with the second. For
                            ' (0,0),(0,5),(10,5),(10,0), the side (10,0)-(0,0) is added as an
                            ' extra segment.
                            ReDim Preserve Hairetsu.stLine(UBound(Hairetsu.stLine, 1) + 1)
                            Hairetsu.stLine(numLine).stPoint.ptX = Entity.Coordinates(UBound(Entity.Coordinates, 1) - 1)
                            Hairetsu.stLine(numLine).stPoint.ptY = Entity.Coordinates(UBound(Entity.Coordinates, 1))
                            Hairetsu.stLine(numLine).enPoint.ptX = Entity.Coordinates(0)
                            Hairetsu.stLine(numLine).enPoint.ptY = Entity.Coordinates(1)

                            numLine = numLine + 1

                            ReDim Preserve Hairetsu.stPolyline(UBound(Hairetsu.stPolyline, 1) + 2)
                            Hairetsu.stPolyline(numPolyline).ptX = Entity.Coordinates(UBound(Entity.Coordinates, 1) - 1)
                            Hairetsu.stPolyline(numPolyline).ptY = Entity.Coordinates(UBound(Entity.Coordinates, 1))
                            Hairetsu.stPolyline(numPolyline + 1).ptX = Entity.Coordinates(0)
                            Hairetsu.stPolyline(numPolyline + 1).ptY = Entity.Coordinates(1)

                            numPolyline = numPolyline + 2

                            If indexNo = 0 Then
                                ' The last vertex, never stored as a start point, and then the
                                ' first vertex are appended to the ring.
                                Hairetsu.stPolylineRng(numRng).ptX = Entity.Coordinates(UBound(Entity.Coordinates, 1) - 1)
                                Hairetsu.stPolylineRng(numRng).ptY = Entity.Coordinates(UBound(Entity.Coordinates, 1))
                                numRng = numRng + 1
                                Hairetsu.stPolylineRng(numRng).ptX = Entity.Coordinates(0)
                                Hairetsu.stPolylineRng(numRng).ptY = Entity.Coordinates(1)
                                numRng = numRng + 1
                            ElseIf indexNo = 1 Then
                                Hairetsu.stPolylineRng2(numRng2).ptX = Entity.Coordinates(UBound(Entity.Coordinates, 1) - 1)
                                Hairetsu.stPolylineRng2(numRng2).ptY = Entity.Coordinates(UBound(Entity.Coordinates, 1))
                                numRng2 = numRng2 + 1
                                Hairetsu.stPolylineRng2(numRng2).ptX = Entity.Coordinates(0)
                                Hairetsu.stPolylineRng2(numRng2).ptY = Entity.Coordinates(1)
                                numRng2 = numRng2 + 1
                            End If
                            indexNo = indexNo + 1
                            ' The added side counts as a segment, so the output loops include it.
                            numLineTki = numLineTki + 1
                        End If
                    End If
                Next
                'ポリラインを３以上に分けた時の処理。
                If indexNo = 1 And numRng > 0 Then
                    ' After the polyline that raises indexNo to 1, stPolylineRng is trimmed to
                    ' exactly the vertices written; stPolylineRng2 is trimmed the same way when
                    ' indexNo reaches 2.
                    ReDim Preserve Hairetsu.stPolylineRng(numRng - 1)
                ElseIf indexNo = 2 And numRng2 > 0 Then
                    ReDim Preserve Hairetsu.stPolylineRng2(numRng2 - 1)
                End If
            End If
        Next

        ss1.Delete()

L0:

        ' Rings that were never closed are emptied; ReDim to -1 leaves zero-length arrays, so with
        ' one closed polyline only stPolylineRng keeps data.
        If indexNo = 1 Then
            ReDim Hairetsu.stPolylineRng2(-1)
        ElseIf indexNo = 0 Then
            ReDim Hairetsu.stPolylineRng(-1)
            ReDim Hairetsu.stPolylineRng2(-1)
        End If

        ' Truncates the file first, so it stays empty when no segment was found.
        Call IO.File.WriteAllText(Hairetsu.sFilePathD_A, String.Empty)

        If ziku <> -1 Then

            ' Eight strings per segment; for example, numLineTki 1 (two segments) gives 16
            ' entries, with segment k at indices 8k to 8k+7.
            ReDim Hairetsu.sArrayD_A((numLineTki + 1) * 8 - 1)
            numLine = 0
            '線分の書き込み
            For i2 = 0 To numLineTki

                ' Slots 0 to 3 of each record take the segment's start and end X and Y from
                ' stLine.
                Hairetsu.sArrayD_A(numLine) = Hairetsu.stLine(i2).stPoint.ptX.ToString
                Hairetsu.sArrayD_A(numLine + 1) = Hairetsu.stLine(i2).stPoint.ptY.ToString
                Hairetsu.sArrayD_A(numLine + 2) = Hairetsu.stLine(i2).enPoint.ptX.ToString
                Hairetsu.sArrayD_A(numLine + 3) = Hairetsu.stLine(i2).enPoint.ptY.ToString

                numLine = numLine + 8

            Next

            numLine = 0
            For i2 = 0 To numLineTki

                ' Slots 4 to 7 repeat the same coordinates from stPolyline(2k) and (2k+1),
                ' converted to text implicitly.
                Hairetsu.sArrayD_A(numLine + 4) = Hairetsu.stPolyline(i2 * 2).ptX
                Hairetsu.sArrayD_A(numLine + 5) = Hairetsu.stPolyline(i2 * 2).ptY
                Hairetsu.sArrayD_A(numLine + 6) = Hairetsu.stPolyline(i2 * 2 + 1).ptX
                Hairetsu.sArrayD_A(numLine + 7) = Hairetsu.stPolyline(i2 * 2 + 1).ptY

                numLine = numLine + 8

            Next

            ' Writes one value per line using the platform's default encoding.
            Call IO.File.WriteAllLines(Hairetsu.sFilePathD_A, Hairetsu.sArrayD_A, System.Text.Encoding.Default)

        End If

    End Sub

End Class
