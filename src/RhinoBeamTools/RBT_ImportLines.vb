' Rhino command that turns user-picked curves into beam and node objects. Polylines and polycurves
' are first broken into segments. Each piece is then split wherever it meets another picked curve,
' an existing beam or an existing node, and a beam is placed between nodes at each piece's ends,
' reusing any node found within 0.1. Pieces that are not linear are shown to the user as a
' temporary curve and approximated by a polyline with a segment count the user chooses. Selection
' event handlers are off for the whole run, and the temporary curves, plus the originals if the
' user asks, are deleted at the end.
Namespace RhinoBeamTools


<System.Runtime.InteropServices.Guid("1fd094ad-38a1-4382-81b8-f5cf0ccfe182")>
Public Class RBT_ImportLines
    Inherits TomKodCommons_RH5.TomKod.TomKodCommand


    ''' <summary>
    ''' Name under which the command is run from the Rhino command line.
    ''' </summary>
    Public Overrides ReadOnly Property EnglishName() As String
        Get
            Return "RBT_ImportLines"
        End Get
    End Property

    Protected Overrides ReadOnly Property CommandContextHelpUrl As String
        Get
            Return "https://wiki.plugin-docs.example/doku.php?id=start:plugins:rhinobeamtools:rbt-usermanual#rbt_importlines"
        End Get
    End Property

    ''' <summary>
    ''' Layers are created before anything is added, so node and beam creation in the later steps
    ''' has its target layers.
    ''' </summary>
    Protected Overrides Function RunTkCommand(ByVal doc As Rhino.RhinoDoc, ByVal mode As Rhino.Commands.RunMode) As Rhino.Commands.Result

        ' Turning off Eventhandlers
        RBT_EventManagement.SetSelectDeselectEventsStatus(False)

        ' Defining constants
        RBT_Common.CreateRBTLayers(doc)
        Const WantedGeomTypes As Rhino.DocObjects.ObjectType = Rhino.DocObjects.ObjectType.Curve
        ' Used both as the curve-curve intersection and overlap tolerance and as the maximum
        ' node-to-curve distance when splitting.
        Dim IntersectTolerance As Double = 0.1
        ' Default for the segment-count prompt. GetInteger writes the answer back into this
        ' variable, so each answer becomes the default for the next non-linear curve.
        Dim SplitMaxSegments As Integer = 4


        'Seleting the lines to be imported as beams
        Dim geom As New List(Of Rhino.DocObjects.RhinoObject)
        Dim gs As New Rhino.Input.Custom.GetObject
        gs.SetCommandPrompt("Please select the lines to import")
        gs.GeometryFilter = WantedGeomTypes
        ' The custom filter accepts any curve that has no valid beam data.
        gs.SetCustomGeometryFilter(AddressOf LineAndPolylinesAndCurvesGeometryFilter)
        ' At least one curve is required and there is no upper limit.
        gs.GetMultiple(1, 0)
        gs.EnablePreSelect(True, True)
        ' On cancel, the event handlers are switched back on before returning, so they are not
        ' left disabled.
        If gs.CommandResult() <> Rhino.Commands.Result.Success Then
            RBT_EventManagement.SetSelectDeselectEventsStatus(True)
            Return Rhino.Commands.Result.Failure
        End If

        'Asking if we keep the original lines of not
        Dim OriginalLineDeletion As Boolean = True
        ' The default is True ("Yes"). If the prompt does not return Success, the originals are
        ' kept.
        If Rhino.Input.RhinoGet.GetBool("Delete original lines after creating Beams? ", True, "No", "Yes", OriginalLineDeletion) <> Rhino.Commands.Result.Success Then
            OriginalLineDeletion = False
        End If


        '*****************************
        ' STEP1 - Creating the list of all objects that can pass through a selected line, but may be stopped by other geometry

        doc.Objects.UnselectAll(False)
        doc.Views.Redraw()
        Rhino.RhinoApp.Write("STEP1/5 - Building the splitting object list...")
        Rhino.UI.StatusBar.SetMessagePane("STEP1/5 - Building the splitting object list...")

        ' Picked curves are also splitters, so a picked curve is cut where it crosses another
        ' picked curve. FindIntersections skips comparisons with the curve's own source object by
        ' Id.
        Dim AllSplittingObjectsList As New List(Of Rhino.DocObjects.RhinoObject)
        Dim MyObjRefList As Rhino.DocObjects.ObjRef() = gs.Objects()
        ' Adding user selected lines (they need splitting, becase beam may exists more than 1 time on the beam line)
        For Each gsObjRef As Rhino.DocObjects.ObjRef In MyObjRefList
            AllSplittingObjectsList.Add(gsObjRef.Object())
        Next
        ' Adding existing beams (lines), becase beam may pass through a beam 
        AllSplittingObjectsList.AddRange(RBT_BeamDataClass.GetExistingRBTBeams(doc))
        ' Adding existing nodes , becase nodes may interact as penetrating supports
        AllSplittingObjectsList.AddRange(RBT_NodeDataClass.GetExistingRBTNodes(doc))
        Rhino.RhinoApp.WriteLine("     {0} splitting object listed", AllSplittingObjectsList.Count)


        '*****************************
        ' STEP2 - Adding all lines to the GeomObj internal list from the user selection (not interesecting, testing intersect parameters), not existing beam 

        Rhino.RhinoApp.Write("STEP2/5 - Building the geometry import list...")
        Rhino.UI.StatusBar.ShowProgressMeter(0, gs.ObjectCount, "STEP2/5 - Building the geometry import list...", True, True)
        Dim GeomObjListToSplit As New List(Of GeomObject)
        ' Curves that convert to a polyline become one straight piece per segment, polycurves
        ' become one piece per segment curve, and any other curve stays whole. For example, a
        ' polyline through 3 points gives 2 GeomObjects that share the same RhinoObject.
        For Each gsObjRef As Rhino.DocObjects.ObjRef In gs.Objects()
            Rhino.UI.StatusBar.UpdateProgressMeter(1, False)

            ' Checking if the selected geometry is a Single line of the user selection
            Dim TestedGeometrySingleLine As Rhino.Geometry.Curve = TryCast(gsObjRef.Geometry(), Rhino.Geometry.Curve)
            If TestedGeometrySingleLine IsNot Nothing Then
                Dim TestedGeomAsPolyline As New Rhino.Geometry.Polyline
                If TestedGeometrySingleLine.TryGetPolyline(TestedGeomAsPolyline) = True Then
                    For Each MyLineSegment As Rhino.Geometry.Line In TestedGeomAsPolyline.GetSegments
                        Dim ImportedSubLine As Rhino.Geometry.Curve = MyLineSegment.ToNurbsCurve()
                        Dim ImportedSubObject As Rhino.DocObjects.RhinoObject = gsObjRef.Object()
                        Dim NewSubObject As New GeomObject With {.Geometry = ImportedSubLine, .RhinoObject = ImportedSubObject}
                        GeomObjListToSplit.Add(NewSubObject)
                    Next
                Else
                    Dim TestedGeometryPolycurve As Rhino.Geometry.PolyCurve = TryCast(gsObjRef.Geometry(), Rhino.Geometry.PolyCurve)
                    If TestedGeometryPolycurve IsNot Nothing Then
                        For i = 0 To TestedGeometryPolycurve.SegmentCount - 1
                            Dim ImportedSubCurve As Rhino.Geometry.Curve = TestedGeometryPolycurve.SegmentCurve(i)
                            Dim ImportedSubObject As Rhino.DocObjects.RhinoObject = gsObjRef.Object()
                            Dim NewSubObject As New GeomObject With {.Geometry = ImportedSubCurve, .RhinoObject = ImportedSubObject}
                            GeomObjListToSplit.Add(NewSubObject)
                        Next
                    Else
                        Dim ImportedCurve As New GeomObject
                        ImportedCurve.Geometry = TestedGeometrySingleLine
                        ImportedCurve.RhinoObject = gsObjRef.Object()
                        GeomObjListToSplit.Add(ImportedCurve)
                    End If
                End If
            End If

        Next

        Rhino.UI.StatusBar.HideProgressMeter()
        Rhino.RhinoApp.Wait()
        Rhino.RhinoApp.WriteLine("     {0} geometry import listed", GeomObjListToSplit.Count)

        '*****************************
        ' STEP3 - Splitting all lines in the internal geometry list with all geometries in the splitting list [Add GeomObj to the CurveList]

        Dim CurveList As New List(Of Rhino.Geometry.GeometryBase)
        Rhino.RhinoApp.Write("STEP3/5 - Splitting geometry at intersection...")

        Rhino.UI.StatusBar.ShowProgressMeter(0, GeomObjListToSplit.Count, "STEP3/5 - Splitting geometry at intersection...", True, True)
        For Each GeomObjLine As GeomObject In GeomObjListToSplit
            Dim GeomLine As Rhino.Geometry.Curve = TryCast(GeomObjLine.Geometry, Rhino.Geometry.Curve)

            If GeomLine IsNot Nothing Then
                Dim IntersectionParameters As New List(Of Double)

                ' Fills IntersectionParameters with parameters on GeomLine. These can repeat,
                ' because overlaps and nodes may report the same spot.
                FindIntersections(IntersectionParameters, AllSplittingObjectsList, GeomObjLine, IntersectTolerance)

                ' With no intersections, or when Split returns nothing, the piece is kept whole.
                If IntersectionParameters.Count = 0 Then
                    CurveList.Add(GeomLine)
                Else
                    Dim SplittedCurvesList() As Rhino.Geometry.Curve = GeomLine.Split(IntersectionParameters)
                    If SplittedCurvesList Is Nothing OrElse SplittedCurvesList.Length = 0 Then
                        CurveList.Add(GeomLine)
                    Else
                        CurveList.AddRange(SplittedCurvesList)
                    End If
                End If

                ' The source object is added once per piece, so a polyline's object can appear in
                ' geom several times.
                If OriginalLineDeletion = True Then
                    geom.Add(GeomObjLine.RhinoObject)
                End If
                Rhino.UI.StatusBar.UpdateProgressMeter(1, False)
                Rhino.RhinoApp.Wait()
            End If


        Next
        Rhino.UI.StatusBar.HideProgressMeter()
        Rhino.RhinoApp.WriteLine("     {0} geometry import listed after splitting", CurveList.Count)


        '*****************************
        ' STEP4 - For each CurveList member 
        '           if line is LINEAR 'Draw beam
        '               else set polyline for backgroung AND draw beams on polyline with the current interdivision method

        Rhino.RhinoApp.Write("STEP4/5 - Drawing beams and nodes...")
        Rhino.UI.StatusBar.ShowProgressMeter(0, CurveList.Count, "STEP4/5 - Drawing beams and nodes...", True, True)
        For Each SplittedCurve As Rhino.Geometry.GeometryBase In CurveList

            Dim ResultCurve As Rhino.Geometry.Curve = TryCast(SplittedCurve, Rhino.Geometry.Curve)
            ' A straight piece becomes a single beam between its two end nodes.
            If ResultCurve.IsLinear Then


                '**************************************
                'Draw the line begin / END only

                Dim nStart As Rhino.DocObjects.RhinoObject = Nothing
                ' An existing node within 0.1 is reused, otherwise a new one is created. For
                ' example, a line from (0,0) to (10,0) split at x=4 gives pieces 0–4 and 4–10, and
                ' the second piece finds the node the first one created at 4, so both beams share
                ' it.
                If RBT_NodeDataClass.FindNodeAtLocation(doc, ResultCurve.PointAtStart, nStart, Nothing, 0.1) = False Then
                    nStart = RBT_AddNode.AddNode(doc, ResultCurve.PointAtStart, True, Nothing)
                End If

                Dim nEnd As Rhino.DocObjects.RhinoObject = Nothing
                If RBT_NodeDataClass.FindNodeAtLocation(doc, ResultCurve.PointAtEnd, nEnd, Nothing, 0.1) = False Then
                    nEnd = RBT_AddNode.AddNode(doc, ResultCurve.PointAtEnd, True, Nothing)
                End If

                RBT_BeamDataClass.AddBeamObject(doc, nStart, nEnd, True)

            Else

                '**************************************
                'Generate the Polyline to Draw the beams

                Dim FirstResultPolyline As Rhino.Geometry.PolylineCurve = Nothing

                ' Adds a selected copy of the curve and zooms to it so the user sees which curve
                ' the next prompt refers to. The copy goes into geom and is deleted in step 5.
                HighligthGeometry(SplittedCurve, geom, True)

                ' The answer is limited to 2–500. Its result is not checked, so a cancelled prompt
                ' keeps the previous count.
                Rhino.Input.RhinoGet.GetInteger("SegmentsCount", True, SplitMaxSegments, 2, 500)

                ' The user count is the main segment count and the minimum edge length is the
                ' curve length divided by that count. For example, a curve 12 long with 4 segments
                ' gives edges no shorter than 3. The Nothing arguments pass zero.
                FirstResultPolyline = ResultCurve.ToPolyline(SplitMaxSegments, Nothing, Math.PI, Nothing, Nothing, 1, ResultCurve.GetLength / SplitMaxSegments, Nothing, True)

                ' Clears the highlighted copy's selection before beams are drawn.
                doc.Objects.UnselectAll(True)
                ' DrawBeamsOnPolyline returns False only when no polyline was produced. That piece
                ' is then skipped, and the progress meter is not advanced for it.
                If DrawBeamsOnPolyline(doc, FirstResultPolyline, True) = False Then
                    Continue For
                End If

            End If

            Rhino.UI.StatusBar.UpdateProgressMeter(1, False)
            Rhino.RhinoApp.Wait()
        Next

        Rhino.UI.StatusBar.HideProgressMeter()
        Rhino.RhinoApp.WriteLine("     Done")

        '*****************************
        ' STEP5 - Removing geom from the garbage collector and updating the Screen

        Rhino.RhinoApp.Write("STEP5/5 - Deleting {0} temporary objects...", geom.Count)
        ' Deletes the highlight copies always, and the picked originals only when deletion was
        ' chosen.
        For Each x In geom
            doc.Objects.Delete(x, True)
        Next
        Rhino.RhinoApp.WriteLine("     Done")

        doc.Views.Redraw()

        RBT_EventManagement.SetSelectDeselectEventsStatus(True)

        Return Rhino.Commands.Result.Success

    End Function


    ''' <summary>
    ''' Collects parameters on the tested curve where it meets objects in the splitting list. Curve
    ''' objects go through CurveCurve, point objects go through ClosestPoint, and all other object
    ''' types are ignored. Parameters are appended unsorted and may repeat.
    ''' </summary>
    Private Sub FindIntersections(ByRef IntersectParameters As List(Of Double), ByRef SplittingObjectList As List(Of Rhino.DocObjects.RhinoObject), ByRef TestedObjectRef As GeomObject, tolerance As Double)

        Dim TestedCurve As Rhino.Geometry.Curve = TryCast(TestedObjectRef.Geometry, Rhino.Geometry.Curve)
        If TestedCurve IsNot Nothing Then
            For Each SplittingObjectItem As Rhino.DocObjects.RhinoObject In SplittingObjectList
                If SplittingObjectItem.ObjectType = Rhino.DocObjects.ObjectType.Curve Then
                    'Case Curve (Mostly Result from Beam interaction)
                    Dim SplittingObjectItem_Curve As Rhino.Geometry.Curve = TryCast(SplittingObjectItem.Geometry, Rhino.Geometry.Curve)
                    ' Skipping the same object and Beam that only overlap full 1A
                    If SplittingObjectItem.Id <> TestedObjectRef.RhinoObject.Id Then
                        ' The same tolerance serves as both the intersection and the overlap
                        ' tolerance.
                        Dim events As Rhino.Geometry.Intersect.CurveIntersections = Rhino.Geometry.Intersect.Intersection.CurveCurve(TestedCurve, SplittingObjectItem_Curve, tolerance, tolerance)
                        For Each ev As Rhino.Geometry.Intersect.IntersectionEvent In events
                            ' An overlap contributes both of its ends: PointA and PointA2 are its
                            ' start and end on the tested curve, projected back to parameters.
                            If ev.IsOverlap = True Then

                                Dim t As Double = 0
                                TestedCurve.ClosestPoint(ev.PointA, t, tolerance)
                                IntersectParameters.Add(t)
                                TestedCurve.ClosestPoint(ev.PointA2, t, tolerance)
                                IntersectParameters.Add(t)

                            ElseIf ev.IsPoint = True Then
                                IntersectParameters.Add(ev.ParameterA)
                            End If
                        Next
                    End If

                ElseIf SplittingObjectItem.ObjectType = Rhino.DocObjects.ObjectType.Point Then
                    ' Skipping the same object
                    ' Cas of 01A only  no overlap case only point event
                    Dim SplittingObjectItem_Point As Rhino.Geometry.Point = TryCast(SplittingObjectItem.Geometry, Rhino.Geometry.Point)
                    If SplittingObjectItem.Id <> TestedObjectRef.RhinoObject.Id Then
                        Dim t As Double
                        ' With a maximum distance, ClosestPoint succeeds only for nodes within
                        ' tolerance. For example, a node 0.05 from the curve adds a parameter,
                        ' while one 0.2 away is ignored.
                        If TestedCurve.ClosestPoint(SplittingObjectItem_Point.Location, t, tolerance) = True Then
                            IntersectParameters.Add(t)
                        End If
                    End If

                End If

            Next
        End If

    End Sub


    ''' <summary>
    ''' Each straight segment of the polyline becomes a beam between reused or new end nodes, using
    ''' the same 0.1 node search as the straight-piece path. Segments that are not straight are only
    ''' reported. The function returns False only for a Nothing polyline, and True otherwise, even
    ''' when messages were printed.
    ''' </summary>
    Private Function DrawBeamsOnPolyline(doc As Rhino.RhinoDoc, MyPolyline As Rhino.Geometry.PolylineCurve, FeedBack As Boolean) As Boolean
        'Initial Tests
        If MyPolyline Is Nothing Then
            If FeedBack = True Then Rhino.RhinoApp.WriteLine("Error 28 - DrawBeamsOnPolyline() [Polyline is nothing] ")
            Return False
        End If

        'Get the subsegment curves
        If MyPolyline.DuplicateSegments.GetLength(0) > 0 Then
            Dim MyCurves() As Rhino.Geometry.Curve = MyPolyline.DuplicateSegments()
            For Each SubCurve As Rhino.Geometry.Curve In MyCurves
                If SubCurve.IsLinear = True Then

                    Dim nStart As Rhino.DocObjects.RhinoObject = Nothing
                    If RBT_NodeDataClass.FindNodeAtLocation(doc, SubCurve.PointAtStart, nStart, Nothing, 0.1) = False Then
                        nStart = RBT_AddNode.AddNode(doc, SubCurve.PointAtStart, True, Nothing)
                    End If
                    Dim nEnd As Rhino.DocObjects.RhinoObject = Nothing
                    If RBT_NodeDataClass.FindNodeAtLocation(doc, SubCurve.PointAtEnd, nEnd, Nothing, 0.1) = False Then
                        nEnd = RBT_AddNode.AddNode(doc, SubCurve.PointAtEnd, True, Nothing)
                    End If

                    RBT_BeamDataClass.AddBeamObject(doc, nStart, nEnd, True)


                Else
                    If FeedBack = True Then Rhino.RhinoApp.WriteLine("Error 30 - DrawBeamsOnPolyline() [Sub-object is not linear.] ")
                End If
            Next
        Else
            ' With no segments, a single beam is drawn from the polyline's start point to its end
            ' point.
            If FeedBack = True Then Rhino.RhinoApp.WriteLine("Error 32 - DrawBeamsOnPolyline() [Polyline is not segmented] ")

            Dim nStart As Rhino.DocObjects.RhinoObject = Nothing
            If RBT_NodeDataClass.FindNodeAtLocation(doc, MyPolyline.PointAtStart, nStart, Nothing, 0.1) = False Then
                nStart = RBT_AddNode.AddNode(doc, MyPolyline.PointAtStart, True, Nothing)
            End If
            Dim nEnd As Rhino.DocObjects.RhinoObject = Nothing
            If RBT_NodeDataClass.FindNodeAtLocation(doc, MyPolyline.PointAtEnd, nEnd, Nothing, 0.1) = False Then
                nEnd = RBT_AddNode.AddNode(doc, MyPolyline.PointAtEnd, True, Nothing)
            End If

            RBT_BeamDataClass.AddBeamObject(doc, nStart, nEnd, True)

        End If

        Return True

    End Function

    ''' <summary>
    ''' Works on the active document rather than a passed one. Any exception, for instance when the
    ''' geometry is not a curve, is caught and only reported when FeedBack is True.
    ''' </summary>
    Private Sub HighligthGeometry(ObjGeometry As Rhino.Geometry.GeometryBase, ByRef GarbageCollector As List(Of Rhino.DocObjects.RhinoObject), Optional FeedBack As Boolean = True)
        Try
            Dim doc As Rhino.RhinoDoc = Rhino.RhinoDoc.ActiveDoc
            doc.Objects.UnselectAll(True)

            Dim PlineCrv As Rhino.Geometry.Curve = TryCast(ObjGeometry, Rhino.Geometry.Curve)

            Dim oId As Guid = doc.Objects.AddCurve(PlineCrv)
            Dim RhObj = doc.Objects.Find(oId)
            RhObj.Select(True, True, False, True, True, True)

            'Used for garbage collection
            GarbageCollector.Add(RhObj)

            doc.Views.ActiveView.ActiveViewport.ZoomBoundingBox(ObjGeometry.GetBoundingBox(False))
            doc.Views.ActiveView.Redraw()

        Catch ex As Exception
            If FeedBack = True Then Rhino.RhinoApp.WriteLine("Error 39 - HighligthGeometry()")
        End Try

    End Sub

    ''' <summary>
    ''' Rejects any object on the beam layer or the node layer. Of the remaining objects, it accepts
    ''' curves that are linear or are polylines.
    ''' </summary>
    Private Shared Function LineAndPolylinesGeometryFilter(rhObject As Rhino.DocObjects.RhinoObject, geometry As Rhino.Geometry.GeometryBase, componentIndex As Rhino.Geometry.ComponentIndex) As Boolean
        ' Declaring the Document

        Dim doc = Rhino.RhinoDoc.ActiveDoc

        ' Rejecting Beam Data & Node Data
        Dim BeamLayer As Rhino.DocObjects.Layer = RBT_BeamDataClass.GetBeamLayer(doc, False)
        If BeamLayer IsNot Nothing Then
            If rhObject.Attributes.LayerIndex = TomKodCommons_RH5.TomKod.RhinoFunctions.Index(BeamLayer) Then Return False
        End If
        Dim NodeLayer As Rhino.DocObjects.Layer = RBT_NodeDataClass.GetNodeLayer(doc, False)
        If NodeLayer IsNot Nothing Then
            If rhObject.Attributes.LayerIndex = TomKodCommons_RH5.TomKod.RhinoFunctions.Index(NodeLayer) Then Return False
        End If

        ' Else Accepting Rhino Single Lines and PolyLines
        If TypeOf (geometry) Is Rhino.Geometry.Curve Then
            If TryCast(geometry, Rhino.Geometry.Curve).IsLinear Then Return True
        End If
        If TypeOf (geometry) Is Rhino.Geometry.Curve Then

            ' Rebuilding the polyline from segment
            Dim myCurv As Rhino.Geometry.Curve = TryCast(geometry, Rhino.Geometry.Curve)
            If myCurv.IsPolyline Then Return True
        End If

        Return False
    End Function



    ''' <summary>
    ''' Accepts any curve that does not carry valid beam data, whatever its layer.
    ''' </summary>
    Private Shared Function LineAndPolylinesAndCurvesGeometryFilter(rhObject As Rhino.DocObjects.RhinoObject, geometry As Rhino.Geometry.GeometryBase, componentIndex As Rhino.Geometry.ComponentIndex) As Boolean

        'Rejecting Objects that are Not Curves
        If (TypeOf (geometry) Is Rhino.Geometry.Curve) = False Then Return False

        ' Rejecting Beams
        If RBT_BeamDataClass.HasValidRBTBeamData(rhObject) = True Then Return False


        Return True

    End Function


    ''' <summary>
    ''' Pairs one piece of geometry with the document object it came from, so splitting can skip
    ''' that object and deletion can find it. Several entries may share one object.
    ''' </summary>
    Private Structure GeomObject
        Dim Geometry As Rhino.Geometry.GeometryBase
        Dim RhinoObject As Rhino.DocObjects.RhinoObject
    End Structure

End Class


End Namespace
