''' <summary>
''' Tests the beam-calculation plug-in's commands and data helpers against a document that each test
''' builds inside OnUi. Nodes are added through the plug-in's own node routine, found by reflection.
''' Beams are added through RBT_BeamDataClass.AddBeamObject. Commands run either with their answers
''' supplied or through RhinoApp.RunScript, with the answer lines placed on Console.In, which the
''' command-line stub reads. Results are checked as node and beam counts, the node labels kept in
''' beam data, and beam ends written as sorted "x,y x,y" strings by Segs, which also asserts that
''' each line lies on its nodes.
''' </summary>
Public Class CommandTests

    <Fact>
    Public Sub ImportLinesSplitsCrossingCurvesIntoBeamsAndNodes()
        OnUi(Sub(doc)
                 ' The third curve only touches the first at an end: nothing to split there.
                 ImportCurves(doc, New LineCurve(New Point3d(0, 0, 0), New Point3d(10, 0, 0)), New LineCurve(New Point3d(5, -5, 0), New Point3d(5, 5, 0)), New LineCurve(New Point3d(10, 0, 0), New Point3d(10, 5, 0)))
                 ' The first two lines cross at (5,0). The distinct points are (0,0), (10,0),
                 ' (5,-5), (5,5), (5,0) and (10,5), giving six nodes. The pieces are two, two and
                 ' one, giving five beams. So 11 objects means no input curve is left.
                 Assert.Equal(6, Nodes(doc).Count)
                 Assert.Equal(5, Beams(doc).Count)
                 Assert.Equal(11, doc.Objects.Count())
                 Assert.Equal("Beam Calculation::Nodes", doc.Layers(RBT_NodeDataClass.GetNodeLayer(doc, False).Index).FullPath)
             End Sub)
    End Sub

    <Fact>
    Public Sub ImportLinesTakesPolylineBySegmentAndCurvedPieceAsSegmentsCountBeamsKeepingOriginals()
        OnUi(Sub(doc)
                 Dim pline = doc.Objects.AddCurve(New PolylineCurve({New Point3d(0, 0, 0), New Point3d(10, 0, 0), New Point3d(10, 10, 0), New Point3d(0, 10, 0)}))
                 Dim arc = doc.Objects.AddCurve(New ArcCurve(New Arc(New Plane(New Point3d(30, 0, 0), New Vector3d(1, 0, 0), New Vector3d(0, 1, 0)), 5, Math.PI)))
                 ' The answers are both curve ids, No, and 3. The arc runs from (35,0) through
                 ' (30,5) to (25,0), and its three 60-degree pieces meet at (32.5,4.33) and
                 ' (27.5,4.33), since 5 times sin 60 is 4.33.
                 Run("RBT_ImportLines", pline.ToString() & " " & arc.ToString(), "No", "3")
                 Assert.Equal({"0,0 10,0", "0,10 10,10", "10,0 10,10", "25,0 27.5,4.33", "27.5,4.33 32.5,4.33", "35,0 32.5,4.33"}, Segs(doc))
                 Assert.Equal(8, Nodes(doc).Count)
                 Assert.NotNull(doc.Objects.Find(pline))
                 Assert.NotNull(doc.Objects.Find(arc))
                 ' 16 is 8 nodes (4 polyline vertices and 4 arc points), plus 6 beams, plus both
                 ' original curves, which the No answer keeps.
                 Assert.Equal(16, doc.Objects.Count())
             End Sub)
    End Sub

    <Fact>
    Public Sub IntersectBeamsAddsNodeAtCrossingAndReusesEndNodesLyingOnBeams()
        OnUi(Sub(doc)
                 Beam(doc, Node(doc, 2, 5), Node(doc, 2, 0))
                 Beam(doc, Node(doc, 8, 0), Node(doc, 8, 5))
                 Beam(doc, Node(doc, 0, 0), Node(doc, 10, 0))
                 Beam(doc, Node(doc, 5, -5), Node(doc, 5, 5))
                 ' An end a hair (within the tolerance) across a beam is that end, not a crossing.
                 Beam(doc, Node(doc, 7, 5), Node(doc, 7, -0.000001))
                 ' The beam (0,0)-(10,0) is cut at x = 2, 5, 7 and 8 into five pieces, and
                 ' (5,-5)-(5,5) is cut at (5,0) into two, giving ten beams. Only (5,0) is a new
                 ' point, so ten nodes become 11.
                 Assert.Equal(Result.Success, Run("RBT_IntersectBeams"))
                 Assert.Equal(11, Nodes(doc).Count)
                 Assert.Equal({"0,0 2,0", "2,0 2,5", "2,0 5,0", "5,-5 5,0", "5,0 5,5", "5,0 7,0", "7,0 7,5", "7,0 8,0", "8,0 10,0", "8,0 8,5"}, Segs(doc))
             End Sub)
    End Sub

    <Fact>
    Public Sub MergeDuplicateNodesKeepsDefaultToleranceOnEnterAndRelabelsBeams()
        OnUi(Sub(doc)
                 Dim a = Node(doc, 0, 0), near = Node(doc, 0, 0.0005), far = Node(doc, 0, 0.05), b = Node(doc, 10, 0)
                 Dim bn = Beam(doc, b, near), bf = Beam(doc, far, b)
                 ' The empty answer keeps the default tolerance, which merges near (0.0005 away)
                 ' into a but not far (0.05 away). Beams then carry the kept node's label.
                 Run("RBT_MergeDuplicateNodes", "")
                 Assert.Equal(3, Nodes(doc).Count)
                 Assert.Equal(Label(a), Data(bn).Label2ndNode)
                 Assert.Equal(Label(far), Data(bf).Label1stNode)
                 ' A tolerance of 0.1 takes far too, leaving only a and b.
                 Run("RBT_MergeDuplicateNodes", "0.1")
                 Assert.Equal(2, Nodes(doc).Count)
                 Assert.Equal(Label(a), Data(bf).Label1stNode)
                 ' A chain: the middle node is merged into the first; the last, too far from the first, stays.
                 Dim c1 = Node(doc, 20, 0), c2 = Node(doc, 20, 0.0008), c3 = Node(doc, 20, 0.0016)
                 Dim bc = Beam(doc, c3, b), last = Label(c3)
                 ' c2 is 0.0008 from both c1 and c3, and c3 is 0.0016 from c1. Keeping c3 shows
                 ' that merging is judged against the kept node c1, so the default tolerance
                 ' covers 0.0008 but not 0.0016.
                 Run("RBT_MergeDuplicateNodes", "")
                 Assert.Equal(4, Nodes(doc).Count)
                 Assert.Equal(last, Data(bc).Label1stNode)
             End Sub)
    End Sub

    <Fact>
    Public Sub RefreshMergesDeletesDuplicateAndOrphanBeamsKeepsHalfConnectedAndMovesBeamsOntoNodes()
        OnUi(Sub(doc)
                 Dim a = Node(doc, 0, 0), b = Node(doc, 10, 0), a2 = Node(doc, 0, 0.0005), d = Node(doc, 0, 10)
                 Dim e = Node(doc, 20, 0), f = Node(doc, 20, 10), g = Node(doc, 30, 0)
                 Dim ab = Beam(doc, a, b)
                 Beam(doc, b, a)
                 Dim ad = Beam(doc, a2, d)
                 Beam(doc, e, f)
                 Dim dg = Beam(doc, d, g)
                 ' Deleting e, f and g leaves beam ef with no node and dg with only d.
                 For Each n In {e, f, g}
                     doc.Objects.Delete(n, True)
                 Next
                 DirectCast(b.Geometry, Point).Location = New Point3d(12, 0, 0)
                 ' Refresh is expected to merge a2 into a, drop the reversed copy of ab and the
                 ' orphan ef, keep the half-connected dg, and move ab's end onto b's new location
                 ' (12,0).
                 Run("RBT_Refresh")
                 Assert.Equal(3, Nodes(doc).Count)
                 Assert.Equal({ab.Id, ad.Id, dg.Id}, RBT_BeamDataClass.GetExistingRBTBeams(doc).Select(Function(o) o.Id))
                 Assert.Equal(Label(a), Data(ad).Label1stNode)
                 Assert.Equal(New Point3d(12, 0, 0), DirectCast(ab.Geometry, LineCurve).Line.To)
                 ' Each of the three beams counts once against the limit.
                 DirectCast(b.Geometry, Point).Location = New Point3d(14, 0, 0)
                 RBT_BeamDataClass.UpdateEveryBeamPositions(doc, 3)
                 Assert.Equal(New Point3d(14, 0, 0), DirectCast(ab.Geometry, LineCurve).Line.To)
             End Sub)
    End Sub

    <Fact>
    Public Sub DetectBeamsErrorsColoursBeamsMissingANodeRedAndReturnsDuplicatedLabels()
        OnUi(Sub(doc)
                 Dim a = Node(doc, 0, 0), b = Node(doc, 10, 0), c = Node(doc, 10, 10)
                 Dim ab = Beam(doc, a, b), bc = Beam(doc, b, c), ca = Beam(doc, c, a)
                 Dim copy = Data(ca)
                 copy.Label = Data(bc).Label
                 copy.WriteToObject(ca)
                 ' After c is deleted, both bc and ca lack a node, and ca also shares bc's label.
                 doc.Objects.Delete(c, True)
                 ' A copied beam (same label, same nodes) is deleted as a duplicate, and so not reported.
                 doc.Objects.Add(ab.DuplicateGeometry(), ab.Attributes.Duplicate())
                 ' The list is in creation order, bc before ca. Only bc's colour is checked: red,
                 ' taken from the object, while ab keeps its layer colour.
                 Assert.Equal({bc.Id, ca.Id}, RBT_BeamDataClass.DetectBeamsErrors(doc).Select(Function(o) o.Id))
                 Assert.Equal(ObjectColorSource.ColorFromObject, bc.Attributes.ColorSource)
                 Assert.Equal(Drawing.Color.Red.ToArgb(), bc.Attributes.ObjectColor.ToArgb())
                 Assert.Equal(ObjectColorSource.ColorFromLayer, ab.Attributes.ColorSource)
             End Sub)
    End Sub

    <Fact>
    Public Sub ReverseBeamReversesTypedOrPreselectedBeamsAndSwapsTheirNodes()
        OnUi(Sub(doc)
                 Dim a = Node(doc, 0, 0), b = Node(doc, 10, 0), c = Node(doc, 10, 10)
                 Dim ab = Beam(doc, a, b), bc = Beam(doc, b, c)
                 ' ab is named by its typed id. bc then goes through preselection, so the second
                 ' run needs no answer.
                 Run("RBT_ReverseBeam", ab.Id.ToString())
                 bc.Select(True, True)
                 Run("RBT_ReverseBeam")
                 ' Both lines now run the other way, and each beam's first and second node labels
                 ' are swapped to match.
                 Assert.Equal({"10,0 0,0", "10,10 10,0"}, {ab, bc}.Select(Function(o) Ends(DirectCast(o.Geometry, LineCurve).Line)))
                 Assert.Equal({Label(b), Label(a)}, {Data(ab).Label1stNode, Data(ab).Label2ndNode})
                 Assert.Equal({Label(c), Label(b)}, {Data(bc).Label1stNode, Data(bc).Label2ndNode})
             End Sub)
    End Sub

    <Fact>
    Public Sub ShowAnnotationsFlipsNodeDotsAndTheDisplayTab()
        OnUi(Sub(doc)
                 Node(doc, 0, 0)
                 UI.Panels.OpenPanel(GetType(RBT_Panel).GUID)
                 ' Node labels are switched on so that showing annotations draws a dot for the
                 ' node, and the panel is opened first so that its check box exists.
                 Settings()("ShowNodesLabels") = True
                 ' The starting state is read rather than assumed, and the two runs check the flip
                 ' in both directions.
                 Dim before = CBool(Settings()("ShowAnnotation"))
                 For i = 1 To 2
                     Run("RBT_ShowAnnotations")
                     Assert.Equal(Not before, CBool(Settings()("ShowAnnotation")))
                     Assert.Equal(Not before, doc.Views.ActiveView.DrawnItems.Any(Function(d) d.Kind = "Dot"))
                     Assert.Equal(Not before, DirectCast(Panel().Controls.Find("CheckBoxEnableNodesAnnotations", True)(0), CheckBox).Checked)
                     before = Not before
                 Next
             End Sub)
    End Sub

    <Fact>
    Public Sub LicenceRefusesHostCommandsAndTypedKeys()
        OnUi(Sub(doc)
                 Node(doc, 0, 0)
                 Node(doc, 0, 0.0005)
                 ' RunScript goes through the command's licence check, which the stub server
                 ' always refuses. So Refresh's merge never happens, and the nodes 0.0005 apart
                 ' stay two.
                 Assert.False(RhinoApp.RunScript("RBT_Refresh", False))
                 Assert.Equal(2, Nodes(doc).Count)
                 ' The licence command reads this key from Console.In through GetString. The
                 ' refusal makes RunScript return False here too.
                 Console.SetIn(New StringReader("ABCD-EFGH-1234" & vbLf))
                 Assert.False(RhinoApp.RunScript("RBT_License", False))
             End Sub)
    End Sub

    <Fact>
    Public Sub AddBeamObjectUIJoinsTwoTypedNodesAndRefusesOne()
        OnUi(Sub(doc)
                 Dim a = Node(doc, 0, 0), b = Node(doc, 10, 0)
                 ' The typed line on Console.In is the node selection. A single node id gives
                 ' Nothing, and Assert.Single below confirms that no beam was added.
                 Console.SetIn(New StringReader(a.Id.ToString() & vbLf))
                 Assert.Null(RBT_BeamDataClass.AddBeamObject_UI(doc))
                 Console.SetIn(New StringReader(a.Id.ToString() & " " & b.Id.ToString() & vbLf))
                 Dim beam = RBT_BeamDataClass.AddBeamObject_UI(doc)
                 Assert.Equal({Label(a), Label(b)}, {Data(beam).Label1stNode, Data(beam).Label2ndNode})
                 Assert.Equal("0,0 10,0", Ends(DirectCast(beam.Geometry, LineCurve).Line))
                 Assert.Single(Beams(doc))
             End Sub)
    End Sub

    <Fact>
    Public Sub DetectNodesErrorsListsNodesSharingALabel()
        OnUi(Sub(doc)
                 Dim a = Node(doc, 0, 0)
                 Node(doc, 10, 0)
                 Dim dup = Node(doc, 20, 0, Label(a))
                 ' b's label is unique and so is left out. The two nodes sharing a's label are
                 ' listed in creation order.
                 Assert.Equal({a.Id, dup.Id}, RBT_NodeDataClass.DetectNodesErrors(doc).Select(Function(o) o.Id))
             End Sub)
    End Sub

    <Fact>
    Public Sub NextAvailableLabelsStartAtOneAndReuseGaps()
        OnUi(Sub(doc)
                 Assert.Equal(1, RBT_BeamDataClass.NextAvailableBeamLabel(doc))
                 Dim n = {Node(doc, 0, 0), Node(doc, 10, 0), Node(doc, 20, 0), Node(doc, 30, 0)}
                 Dim b = {Beam(doc, n(0), n(1)), Beam(doc, n(1), n(2)), Beam(doc, n(2), n(3))}
                 doc.Objects.Delete(n(1), True)
                 doc.Objects.Delete(b(1), True)
                 ' The first free beam label on an empty document is 1. After four nodes and three
                 ' beams are labelled and the second of each is deleted, the gap 2 is returned
                 ' rather than the next higher label.
                 Assert.Equal(2, RBT_NodeDataClass.NextAvailableNodeLabel(doc))
                 Assert.Equal(2, RBT_BeamDataClass.NextAvailableBeamLabel(doc))
             End Sub)
    End Sub

    ' Set-up through the plug-in's own (Friend) RBT_AddNode.AddNode, quiet; label -1 takes the next free one.
    Private Shared Function Node(doc As RhinoDoc, x As Double, y As Double, Optional label As Integer = -1) As RhinoObject
        ' GetMethod without binding flags finds only a public method, so AddNode must stay Public,
        ' and Shared since Invoke gets no target. Renaming the type or its namespace breaks this
        ' at run time, not at compile time.
        Dim addNode = GetType(RBT_Refresh).Assembly.GetType("Ext_BeamCalculation.RhinoBeamTools.RBT_AddNode").GetMethod("AddNode")
        Return DirectCast(addNode.Invoke(Nothing, {doc, New Point3d(x, y, 0), True, New RBT_NodeDataClass(doc, label)}), RhinoObject)
    End Function

    ' The plug-in's (Friend) My.Settings.
    Private Shared Function Settings() As System.Configuration.ApplicationSettingsBase
        ' Default is read as a shared property with no target. The returned settings object is
        ' then indexed by setting name, which yields an Object.
        Return DirectCast(GetType(RBT_Refresh).Assembly.GetType("Ext_BeamCalculation.My.MySettings").GetProperty("Default").GetValue(Nothing), System.Configuration.ApplicationSettingsBase)
    End Function

    Private Shared Function Beam(doc As RhinoDoc, n1 As RhinoObject, n2 As RhinoObject) As RhinoObject
        Return RBT_BeamDataClass.AddBeamObject(doc, n1, n2, True)
    End Function

    Private Shared Function Label(node As RhinoObject) As Integer
        ' The node data's ID is the label that beams store as Label1stNode and Label2ndNode.
        Return RBT_NodeDataClass.GetRBTNodeData(node).ID
    End Function

    Private Shared Function Data(beam As RhinoObject) As RBT_BeamDataClass
        Return RBT_BeamDataClass.GetRBTBeamData(beam)
    End Function

    ' "x,y x,y", rounded to 0.01 (+ 0.0 turns -0 into 0).
    Private Shared Function Ends(l As Line) As String
        ' Invariant formatting keeps "." as the decimal separator in any culture. For example,
        ' 4.330127 gives 4.33, and -0.000001 rounds to -0, which prints as 0 after adding 0.0.
        Return String.Join(" ", {l.From, l.To}.Select(Function(p) FormattableString.Invariant($"{Math.Round(p.X, 2) + 0.0},{Math.Round(p.Y, 2) + 0.0}")))
    End Function

    ''' <summary>Every beam as "x,y x,y" between its two nodes (lower x+y first), sorted; each beam's line must lie on its nodes.</summary>
    Private Shared Function Segs(doc As RhinoDoc) As String()
        ' Ordinal sorting and putting the end with the lower x+y first make the strings
        ' independent of creation order and beam direction. A beam from (2,5) to (2,0) has sums 7
        ' and 2, so it reads "2,0 2,5".
        Return RBT_BeamDataClass.GetExistingRBTBeams(doc).Select(Function(o)
                                                                      Dim l = DirectCast(o.Geometry, LineCurve).Line
                                                                      ' Each end must lie within 1e-6 of the node its
                                                                      ' label names, so every Segs call also checks the
                                                                      ' labels against the geometry.
                                                                      Assert.True(l.From.DistanceTo(RBT_NodeDataClass.FindNodePoint(Data(o).Label1stNode, doc).Location) < 0.000001)
                                                                      Assert.True(l.To.DistanceTo(RBT_NodeDataClass.FindNodePoint(Data(o).Label2ndNode, doc).Location) < 0.000001)
                                                                      Return Ends(If(l.From.X + l.From.Y <= l.To.X + l.To.Y, l, New Line(l.To, l.From)))
                                                                  End Function).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
    End Function

End Class
