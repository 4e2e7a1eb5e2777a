' Finds where beams cross and splits them at those points, one crossing per pass, until
' FindBeamIntersections reports none. CheckIntersectBeams drives the loop. On each pass
' BreakNextIntersection gets a fresh list built from the current document, acts only on its first
' entry, and reports whether it split anything. A crossing inside both beams gets a new node and
' splits both beams. A crossing at one beam's end reuses that end's node label and splits only the
' other beam.
Imports Rhino
Imports Rhino.DocObjects
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace RhinoBeamTools
Module RBT_BeamIntersectionSolver
    ''' <summary>
    ''' One crossing found by FindBeamIntersections. A beam left as Nothing is not split. A
    ''' non-empty NodeIntersectionLabel names an existing node to reuse, while an empty one asks for
    ''' a new node at Intersection.
    ''' </summary>
    Public Structure IntersectedBeam
        Public FirstBeam As RhinoObject
        Public SecondBeam As RhinoObject
        Public Intersection As Point3d
        Public NodeIntersectionLabel As String
    End Structure

    ''' <summary>
    ''' Tolerance is used both for the line-line test and as the distance within which a crossing
    ''' counts as a beam end.
    ''' </summary>
    Public Sub CheckIntersectBeams(doc As RhinoDoc, Optional Tolerance As Double = 0.001)
        doc.Objects.UnselectAll(False)
        RBT_Common.CreateRBTLayers(doc)
        Dim iCount As Integer = 0
        Dim bBeamSplit As Boolean = True
        ' Each pass splits at most one crossing and then rescans, so iCount is the number of
        ' passes that split something.
        While bBeamSplit
            bBeamSplit = BreakNextIntersection(doc, Tolerance)
            If bBeamSplit Then
                iCount += 1
            End If
        End While
        RhinoApp.WriteLine(iCount & " beam intersections were fixed")
        RBT_BeamDataClass.UpdateEveryBeamPositions(doc, 50)

        doc.Views.Redraw()
    End Sub

    ''' <summary>
    ''' Tests every ordered pair with i ≠ j, so each pair is seen twice with roles swapped. Where
    ''' beam A ends on beam B, one entry has A as FirstBeam and the other has A as SecondBeam, and
    ''' both entries split only B. A pair whose crossing lies at an end of both beams adds no entry.
    ''' </summary>
    Private Function FindBeamIntersections(doc As RhinoDoc, Tolerance As Double) As List(Of IntersectedBeam)
        Dim ListIntersections As List(Of IntersectedBeam) = New List(Of IntersectedBeam)

        Dim ListRBTBeams As List(Of RhinoObject) = RBT_BeamDataClass.GetExistingRBTBeams(doc)

        For i As Integer = 0 To ListRBTBeams.Count - 1
            For j As Integer = 0 To ListRBTBeams.Count - 1
                If Not i = j Then
                    Dim line1 As LineCurve = TryCast(ListRBTBeams(i).Geometry, LineCurve)
                    Dim line2 As LineCurve = TryCast(ListRBTBeams(j).Geometry, LineCurve)
                    Dim BeamLine1 = line1.Line
                    Dim BeamLine2 = line2.Line
                    Dim Param1 As Double = 0
                    Dim Param2 As Double = 0
                    ' With the last argument True the lines are treated as finite segments, so
                    ' only crossings within both beams' extents count. Param1 and Param2 locate
                    ' the crossing on each line.
                    If Intersection.LineLine(BeamLine1, BeamLine2, Param1, Param2, Tolerance, True) Then
                        Dim NewIntersectedBeam As IntersectedBeam
                        NewIntersectedBeam.FirstBeam = ListRBTBeams(i)
                        NewIntersectedBeam.SecondBeam = ListRBTBeams(j)
                        ' The point is taken on the first line. The second line's point may differ
                        ' from it by up to Tolerance.
                        NewIntersectedBeam.Intersection = BeamLine1.PointAt(Param1)
                        NewIntersectedBeam.NodeIntersectionLabel = ""
                        ' A crossing within Tolerance of a beam end counts as that end. In this
                        ' branch the crossing is inside both beams, so both get split.
                        If (BeamLine1.PointAt(Param1).EpsilonEquals(BeamLine1.From, Tolerance) = False AndAlso BeamLine1.PointAt(Param1).EpsilonEquals(BeamLine1.To, Tolerance) = False) AndAlso (BeamLine2.PointAt(Param2).EpsilonEquals(BeamLine2.From, Tolerance) = False AndAlso BeamLine2.PointAt(Param2).EpsilonEquals(BeamLine2.To, Tolerance) = False) Then
                            ListIntersections.Add(NewIntersectedBeam)
                        Else
                            ' The crossing is at the To end of beam i and inside beam j. Beam i's
                            ' second node already sits there, so its label is reused and only beam
                            ' j is split.
                            If (BeamLine1.PointAt(Param1).EpsilonEquals(BeamLine1.From, Tolerance) = False AndAlso BeamLine1.PointAt(Param1).EpsilonEquals(BeamLine1.To, Tolerance)) AndAlso (BeamLine2.PointAt(Param2).EpsilonEquals(BeamLine2.From, Tolerance) = False AndAlso BeamLine2.PointAt(Param2).EpsilonEquals(BeamLine2.To, Tolerance) = False) Then
                                NewIntersectedBeam.NodeIntersectionLabel = CStr(RBT_BeamDataClass.GetRBTBeamData(ListRBTBeams(i)).Label2ndNode)
                                NewIntersectedBeam.FirstBeam = Nothing
                                ListIntersections.Add(NewIntersectedBeam)
                            Else
                                ' The crossing is at the From end of beam i, so beam i's first
                                ' node is reused and only beam j is split.
                                If (BeamLine1.PointAt(Param1).EpsilonEquals(BeamLine1.From, Tolerance) AndAlso BeamLine1.PointAt(Param1).EpsilonEquals(BeamLine1.To, Tolerance) = False) AndAlso (BeamLine2.PointAt(Param2).EpsilonEquals(BeamLine2.From, Tolerance) = False AndAlso BeamLine2.PointAt(Param2).EpsilonEquals(BeamLine2.To, Tolerance) = False) Then
                                    NewIntersectedBeam.NodeIntersectionLabel = CStr(RBT_BeamDataClass.GetRBTBeamData(ListRBTBeams(i)).Label1stNode)
                                    NewIntersectedBeam.FirstBeam = Nothing
                                    ListIntersections.Add(NewIntersectedBeam)
                                Else
                                    ' The crossing is at the From end of beam j and inside beam i,
                                    ' so beam j's first node is reused and only beam i is split.
                                    If (BeamLine1.PointAt(Param1).EpsilonEquals(BeamLine1.From, Tolerance) = False AndAlso BeamLine1.PointAt(Param1).EpsilonEquals(BeamLine1.To, Tolerance) = False) AndAlso (BeamLine2.PointAt(Param2).EpsilonEquals(BeamLine2.From, Tolerance) AndAlso BeamLine2.PointAt(Param2).EpsilonEquals(BeamLine2.To, Tolerance) = False) Then
                                        NewIntersectedBeam.NodeIntersectionLabel = CStr(RBT_BeamDataClass.GetRBTBeamData(ListRBTBeams(j)).Label1stNode)
                                        NewIntersectedBeam.SecondBeam = Nothing
                                        ListIntersections.Add(NewIntersectedBeam)
                                    Else
                                        ' The crossing is at the To end of beam j, so beam j's
                                        ' second node is reused. Any combination not matched here,
                                        ' such as both beams ending at the crossing, adds nothing.
                                        If (BeamLine1.PointAt(Param1).EpsilonEquals(BeamLine1.From, Tolerance) = False AndAlso BeamLine1.PointAt(Param1).EpsilonEquals(BeamLine1.To, Tolerance) = False) AndAlso (BeamLine2.PointAt(Param2).EpsilonEquals(BeamLine2.From, Tolerance) = False AndAlso BeamLine2.PointAt(Param2).EpsilonEquals(BeamLine2.To, Tolerance)) Then
                                            NewIntersectedBeam.NodeIntersectionLabel = CStr(RBT_BeamDataClass.GetRBTBeamData(ListRBTBeams(j)).Label2ndNode)
                                            NewIntersectedBeam.SecondBeam = Nothing
                                            ListIntersections.Add(NewIntersectedBeam)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Next

        Return ListIntersections
    End Function

    ''' <summary>
    ''' Returns False only when no crossing is found. Only the first entry is handled, because a
    ''' split changes the beams that the other entries refer to.
    ''' </summary>
    Private Function BreakNextIntersection(doc As RhinoDoc, Tolerance As Double) As Boolean
        Dim ListIntersectedBeams As List(Of IntersectedBeam) = FindBeamIntersections(doc, Tolerance)
        If ListIntersectedBeams.Count = 0 Then
            Return False
        Else
            Dim NextIntersectedBeam As IntersectedBeam = ListIntersectedBeams(0)
            Dim NodeLabel As String = ""
            If String.IsNullOrEmpty(NextIntersectedBeam.NodeIntersectionLabel) Then
                'Add Node
                Dim NewNode As RhinoObject = RBT_AddNode.AddNode(doc, NextIntersectedBeam.Intersection, True, Nothing)
                ' Selecting the node raises Rhino's selection event, which the RBT_EventManagement
                ' handlers react to when they are attached.
                NewNode.Select(False, True)
                ' The node's numeric ID becomes the label. It is held as a string here and turned
                ' back into an integer with CInt when it is written to the beams.
                NodeLabel = CStr(RBT_NodeDataClass.GetRBTNodeData(NewNode).ID)
            Else
                NodeLabel = NextIntersectedBeam.NodeIntersectionLabel
            End If

            ' A beam running From→To is split at P as follows. A copy running From→P is added,
            ' with P's node as its second node and a new beam label. The original is then
            ' shortened to P→To, with P's node as its first node. For example, a beam from (0,0,0)
            ' to (10,0,0) crossed at (4,0,0) becomes a new beam 0→4 and the original 4→10.
            If Not NextIntersectedBeam.FirstBeam Is Nothing Then
                ' The copy is built before the original is shortened. If the order were reversed,
                ' the copy would duplicate the already-shortened beam.
                Dim ObjectAttributesForNewFirstBeam1 = NextIntersectedBeam.FirstBeam.Attributes.Duplicate()
                Dim NewRbtAttributes1 As RBT_BeamDataClass = Nothing
                Try
                    ' If the beam data is not found in the duplicated attributes, or NodeLabel is
                    ' not numeric, the catch sets this to Nothing and no copy is added.
                    NewRbtAttributes1 = TryCast(ObjectAttributesForNewFirstBeam1.UserData.Find(GetType(RBT_BeamDataClass)), RBT_BeamDataClass)
                    NewRbtAttributes1.Label2ndNode = CInt(NodeLabel)
                    NewRbtAttributes1.Label = RBT_BeamDataClass.NextAvailableBeamLabel(doc)
                Catch ex As Exception
                    NewRbtAttributes1 = Nothing
                End Try
                If NewRbtAttributes1 IsNot Nothing Then
                    ' Add returns the new object's Guid, and Find turns it back into the document
                    ' object so that its curve can be edited.
                    Dim addedObjFirst1 = doc.Objects.Find(doc.Objects.Add(NextIntersectedBeam.FirstBeam.DuplicateGeometry(), ObjectAttributesForNewFirstBeam1))
                    DirectCast(addedObjFirst1, CurveObject).CurveGeometry.SetEndPoint(NextIntersectedBeam.Intersection)
                    addedObjFirst1.CommitChanges()
                End If

                Dim FirstRBTBeam = RBT_BeamDataClass.GetRBTBeamData(NextIntersectedBeam.FirstBeam)
                FirstRBTBeam.Label1stNode = CInt(NodeLabel)
                ' The node label is written to the original's data before its start point is moved
                ' and committed.
                FirstRBTBeam.WriteToObject(NextIntersectedBeam.FirstBeam)
                DirectCast(NextIntersectedBeam.FirstBeam, CurveObject).CurveGeometry.SetStartPoint(NextIntersectedBeam.Intersection)
                NextIntersectedBeam.FirstBeam.CommitChanges()
            End If

            ' The second beam is split in the same way with the same NodeLabel, so the pieces of
            ' both beams meet at one node.
            If Not NextIntersectedBeam.SecondBeam Is Nothing Then
                Dim ObjectAttributesForNewSecondBeam2 = NextIntersectedBeam.SecondBeam.Attributes.Duplicate()
                Dim NewRbtAttributes2 As RBT_BeamDataClass = Nothing
                Try
                    NewRbtAttributes2 = TryCast(ObjectAttributesForNewSecondBeam2.UserData.Find(GetType(RBT_BeamDataClass)), RBT_BeamDataClass)
                    NewRbtAttributes2.Label2ndNode = CInt(NodeLabel)
                    NewRbtAttributes2.Label = RBT_BeamDataClass.NextAvailableBeamLabel(doc)
                Catch ex As Exception
                    NewRbtAttributes2 = Nothing
                End Try
                If NewRbtAttributes2 IsNot Nothing Then
                    Dim addedObjSecond2 = doc.Objects.Find(doc.Objects.Add(NextIntersectedBeam.SecondBeam.DuplicateGeometry(), ObjectAttributesForNewSecondBeam2))
                    DirectCast(addedObjSecond2, CurveObject).CurveGeometry.SetEndPoint(NextIntersectedBeam.Intersection)
                    addedObjSecond2.CommitChanges()
                End If

                Dim SecondRBTBeam = RBT_BeamDataClass.GetRBTBeamData(NextIntersectedBeam.SecondBeam)
                SecondRBTBeam.Label1stNode = CInt(NodeLabel)
                SecondRBTBeam.WriteToObject(NextIntersectedBeam.SecondBeam)
                DirectCast(NextIntersectedBeam.SecondBeam, CurveObject).CurveGeometry.SetStartPoint(NextIntersectedBeam.Intersection)
                NextIntersectedBeam.SecondBeam.CommitChanges()
            End If

            ' Every split is counted; the caller rescans and stops when none is left.
            Return True
        End If
    End Function

End Module
End Namespace
