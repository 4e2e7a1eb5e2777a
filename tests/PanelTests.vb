Imports System.Reflection
Imports System.Configuration

''' <summary>The panel driven as a user does (controls by reflection), selection, overlay, document file; then their rules.</summary>
Public Class PanelTests

#Region "Helpers"
    ''' <summary>
    ''' The panel's controls are private fields named with a leading underscore, read by reflection
    ''' from the panel that Panel() returns.
    ''' </summary>
    Private Shared Function Ctl(Of T)(name As String) As T
        Return DirectCast(GetType(RBT_Panel).GetField("_" & name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Panel()), T)
    End Function

    ''' <summary>Clicks a control (OnClick: PerformClick needs a shown window) with these answers on Console.In.</summary>
    Private Shared Sub Click(name As String, ParamArray answers() As String)
        ' Answers go onto Console.In before the click, so any prompts the handler raises read them
        ' in order.
        Console.SetIn(New StringReader(String.Join(vbLf, answers) & vbLf))
        ' OnClick is protected, so it is invoked by reflection on the control from Ctl.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Ctl(Of Control)(name), {EventArgs.Empty})
    End Sub

    Private Shared Sub Check(name As String, value As Boolean)
        ' Starting from the opposite value, the click flips the box to value and runs the panel's
        ' click handler.
        Ctl(Of CheckBox)(name).Checked = Not value
        Click(name)
    End Sub

    ''' <summary>Selects only these objects in the document and lets the panel's timer run.</summary>
    Private Shared Sub Pick(doc As RhinoDoc, ParamArray objects() As RhinoObject)
        ' Clearing the selection first makes objects the whole selection.
        doc.Objects.UnselectAll(False)
        For Each o In objects
            o.Select(True, True)
        Next
        ' 400 ms gives the panel's timer time to see the new selection.
        Pump(400)
    End Sub

    Private Shared Sub PickDoF(index As Integer, radio As String)
        ' The row is selected before the click, so the handler reads the new index.
        Ctl(Of ListBox)("NodeListBoxDOF").SelectedIndex = index
        Click("NodeListBoxDOF")
        ' Checked is set before the click for the same reason.
        Ctl(Of RadioButton)(radio).Checked = True
        Click(radio)
    End Sub

    ''' <summary>Mono raises tab events only once the control has a window (as in the host).</summary>
    Private Shared Sub ShowTab(name As String)
        Dim tabs = Ctl(Of TabControl)("TabControlPanel")
        ' Reading Handle creates the window if it does not exist yet.
        If Not tabs.IsHandleCreated Then tabs.Handle.ToInt64()
        ' Going through TabNodes first makes the final selection a change, so the tab event fires
        ' even if name was already selected.
        tabs.SelectedTab = Ctl(Of TabPage)("TabNodes")
        tabs.SelectedTab = Ctl(Of TabPage)(name)
    End Sub

    Private Shared Function L(x1 As Double, y1 As Double, x2 As Double, y2 As Double, Optional z2 As Double = 0) As Curve
        ' Only the end point can be lifted by z2; the start is always at z = 0.
        Return New LineCurve(New Point3d(x1, y1, 0), New Point3d(x2, y2, z2))
    End Function

    Private Shared Function NodeObjs(doc As RhinoDoc) As List(Of RhinoObject)
        Return RBT_NodeDataClass.GetExistingRBTNodes(doc)
    End Function

    Private Shared Function BeamObjs(doc As RhinoDoc) As List(Of RhinoObject)
        Return RBT_BeamDataClass.GetExistingRBTBeams(doc)
    End Function

    Private Shared Function Ids(ParamArray objects() As RhinoObject) As String
        Return String.Join(" ", objects.Select(Function(o) o.Id.ToString()))
    End Function

    Private Shared Function Codes(doc As RhinoDoc) As String
        ' ToString(False, True) gives only the constraint name or code, such as "Fixed" or
        ' "t201.r111".
        Return String.Join(",", Nodes(doc).Select(Function(n) n.ToString(False, True)))
    End Function

    Private Shared Function SetsOf(doc As RhinoDoc) As String
        ' Beams are joined by '|' and their sets by ';'; a beam in no set gives an empty field, so
        ' three such beams give "||".
        Return String.Join("|", Beams(doc).Select(Function(b) String.Join(";", b.Sets)))
    End Function

    Private Shared Function V(v3 As Vector3d) As String
        ' Adding 0.0 after rounding turns -0 into 0, so a component never prints as "-0".
        Return String.Join(",", {v3.X, v3.Y, v3.Z}.Select(Function(c) (Math.Round(c, 6) + 0.0).ToString()))
    End Function

    Private Shared Function Settings() As ApplicationSettingsBase
        Return DirectCast(GetType(RBT_Panel).Assembly.GetType("Ext_BeamCalculation.My.MySettings").GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
    End Function

    ''' <summary>The settings' defaults, shown on the panel.</summary>
    Private Shared Sub Defaults()
        ' Each Name=Value pair is converted to the property's type; colours are looked up by name.
        For Each p In "ShowAnnotation=True ShowNodesLabels=True ShowNodesConstraints=True ShowPreview=False ShowLocalAxis=True AnnotationHeight=10 AnnotationOffset=20 ColorFree=Green ColorFixed=Red ColorRotationFixed=Orange ColorTranslationFixed=Blue ColorOthers=Gray".Split(" "c)
            Dim kv = p.Split("="c), t = Settings().Properties(kv(0)).PropertyType
            Settings()(kv(0)) = If(t Is GetType(Drawing.Color), Drawing.Color.FromName(kv(1)), Convert.ChangeType(kv(1), t))
        Next
        ' With no panel loaded yet, only the settings change.
        Panel()?.RefreshDisplayTab()
    End Sub
#End Region

#Region "Panel tabs, selection, overlay and saved data"
    <Fact>
    Public Sub NodesTabShowsVariousAndWritesDoFsToEverySelectedNode()
        OnUi(Sub(doc)
            ImportCurves(doc, L(0, 0, 10, 0))
            Dim n = NodeObjs(doc)
            Pick(doc, n(0))
            ' Fixing only node 1 makes the two nodes differ, so the pair shows "various".
            Click("ButtonAllFixed")
            Pick(doc, n(0), n(1))
            Assert.Equal("Selected Nodes list: 1, 2", Ctl(Of Control)("TextBoxSelectedNodes").Text)
            Assert.Equal("Trans. /x  -  various", Ctl(Of ListBox)("NodeListBoxDOF").Items(0))
            ' Row 4 holds RY: both nodes get a spring there, and the value 2.5 goes to each of
            ' them.
            PickDoF(4, "RadioButtonSpring")
            Ctl(Of NumericUpDown)("NUD_ConstraintValue").Value = 2.5D
            ' Only RY changed: node 1 keeps fixed translations and node 2 free ones, so they read
            ' t000.r020 and t111.r121.
            Assert.Equal("t000.r020 2.5,t111.r121 2.5", String.Join(",", Nodes(doc).Select(Function(d) d.ToString(False, True) & " " & d.RotationYVal)))
            ' An arrow key moves the selection between KeyDown and KeyUp: the DoF shown is the one reached (RX, various).
            Dim key = Sub(name As String) GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Ctl(Of ListBox)("NodeListBoxDOF"), {New KeyEventArgs(Keys.Up)})
            key("OnKeyDown")
            Ctl(Of ListBox)("NodeListBoxDOF").SelectedIndex = 3
            key("OnKeyUp")
            ' The rows met between the two keys show "various", so no radio button stays checked.
            Assert.False(Ctl(Of RadioButton)("RadioButtonSpring").Checked)
            Click("ButtonRotFixed")
            ' Rotations are fixed on both: node 1 is now fully fixed, and node 2 reads
            ' RotationFixed.
            Assert.Equal("Fixed,RotationFixed", Codes(doc))
            Click("ButtonTransFixed")
            Assert.Equal("Fixed,Fixed", Codes(doc))
            Click("ButtonAllFixed")
            ' Clicked when both nodes are already fully fixed, the button frees them.
            Assert.Equal("Free,Free", Codes(doc))
        End Sub)
    End Sub

    <Fact>
    Public Sub BeamsTabShowsNodesZVectorAngleWritesTheAngleAndReverses()
        OnUi(Sub(doc)
            ImportCurves(doc, L(0, 0, 10, 0), L(10, 0, 10, 10))
            Dim b = BeamObjs(doc)
            Dim shown = Function() String.Join("|", {"Label1stNode", "Label2ndNode", "LabelZVector", "NUD_Angle"}.Select(Function(c) Ctl(Of Control)(c).Text))
            Pick(doc, b(0))
            ' A horizontal beam along +X shows local Z as 0;0;-1 and an angle of 0.00°.
            Assert.Equal("1|2|0;0;-1|0.00°", shown())
            ' With one beam picked, the new angle goes to that beam alone, so picking both then
            ' shows Various.
            Ctl(Of NumericUpDown)("NUD_Angle").Value = 30
            Pick(doc, b(0), b(1))
            Assert.Equal("*Various*|*Various*|*Various*|Various", shown())
            ' With both beams picked, the new angle goes to both.
            Ctl(Of NumericUpDown)("NUD_Angle").Value = 45
            Assert.Equal({45.0, 45.0}, Beams(doc).Select(Function(d) d.Angle))
            Pick(doc, b(0))
            ' Reversing swaps the node labels and the curve direction, so the start point becomes
            ' (10,0,0).
            Click("ButtonReverse")
            Assert.Equal("2|1", shown().Substring(0, 3))
            Assert.Equal(New Point3d(10, 0, 0), DirectCast(b(0).Geometry, Curve).PointAtStart)
            ' Node 3 is the far end of the second beam.
            doc.Objects.Delete(RBT_NodeDataClass.FindNodeObj(3, doc), True)
            Pick(doc, b(1))
            Assert.Equal("3 -MISSING!", Ctl(Of Label)("Label2ndNode").Text)
        End Sub)
    End Sub

    <Fact>
    Public Sub SetManagerAddsRenamesEditsRemovesSetsAndSelectsTheirBeams()
        OnUi(Sub(doc)
            ImportCurves(doc, L(0, 0, 10, 0), L(10, 0, 10, 10), L(10, 10, 0, 10))
            Dim b = BeamObjs(doc)
            Pick(doc, b(0))
            ShowTab("TabPageSetManager")
            ' With nothing selected, the set buttons take the set name and beam ids from the
            ' answers.
            doc.Objects.UnselectAll(False)
            Click("ButtonAddSet", "S1", Ids(b(0), b(1)))
            Assert.Equal("S1|S1|", SetsOf(doc))
            Click("ButtonAddBeamsToSet", Ids(b(2)))
            Click("ButtonRemoveBeamsFromSet", Ids(b(0)))
            Click("ButtonRenameSet", "S2")
            ' S1 held beams 1 and 2; adding 3 and removing 1 leaves beams 2 and 3, now in set S2.
            Assert.Equal("|S2|S2", SetsOf(doc))
            Dim sets = Ctl(Of ListBox)("ListBoxSets")
            ' Clearing the index first makes choosing 0 a change that the panel handles.
            sets.SelectedIndex = -1
            doc.Objects.UnselectAll(False)
            sets.SelectedIndex = 0
            ' Choosing the set selects its beams, 2 and 3, and nothing else.
            Assert.Equal({False, True, True}, b.Select(Function(o) o.IsSelected(False) > 0))
            Click("ButtonRemSet")
            ' Removing the set takes it off every beam and out of the list.
            Assert.Equal("||", SetsOf(doc))
            Assert.Empty(sets.Items)
        End Sub)
    End Sub

    <Fact>
    Public Sub DisplayTabSavesSettingsAndRedraws()
        OnUi(Sub(doc)
            ImportCurves(doc, L(0, 0, 10, 0))
            Pick(doc, NodeObjs(doc)(0))
            ' Defaults gives every setting a known start before the checks and clicks.
            Defaults()
            Check("CheckBoxShowPreview", True)
            Check("CheckBoxShowAxis", False)
            Check("CheckBoxShowNodesConstraints", False)
            Ctl(Of NumericUpDown)("NUD_TextHeight").Value = 12
            Ctl(Of NumericUpDown)("NUD_TextOffset").Value = -5
            Click("ButtonColorFreeNodes", "#102030")
            ' Reload reads the stored values back, so the checks below see only what was saved.
            Settings().Reload()
            Dim saved = Function() String.Join(" ", "ShowPreview ShowLocalAxis ShowNodesConstraints AnnotationHeight AnnotationOffset".Split(" "c).Select(Function(s) Settings()(s).ToString())) & " " & Drawing.ColorTranslator.ToHtml(Settings()("ColorFree"))
            Assert.Equal("True False False 12 -5 #102030", saved())
            ' A new panel loads the stored settings and saves none of its designer values over them.
            Call New RBT_Panel().Dispose()
            Assert.Equal("True False False 12 -5 #102030", saved())
            Dim items = doc.Views.ActiveView.DrawnItems
            ' The overlay holds two node dots and three Breps.
            Assert.Equal("Dot Dot Brep Brep Brep", String.Join(" ", items.Select(Function(i) i.Kind)))
            Assert.Equal("#1 #102030", items(0).Text & " " & Drawing.ColorTranslator.ToHtml(items(0).Color))
            ' Settings outlive this test, so the defaults are put back for the others.
            Defaults()
        End Sub)
    End Sub

    <Fact>
    Public Sub SelectingNodesOpensThePanelOnThemAndMovesTheirBeamsDeselectingAllClearsIt()
        OnUi(Sub(doc)
            ImportCurves(doc, L(0, 0, 10, 0))
            Dim n = NodeObjs(doc)
            Pick(doc, BeamObjs(doc)(0))
            Dim tabs = Ctl(Of TabControl)("TabControlPanel")
            tabs.SelectedTab = Ctl(Of TabPage)("TabBeams")
            ' Node 2 is moved before it is picked, and picking it carries the beam's end to the
            ' new spot.
            DirectCast(n(1).Geometry, Point).Location = New Point3d(10, 5, 0)
            Pick(doc, n(1))
            ' Picking a node switches the panel from the Beams tab to the Nodes tab.
            Assert.Same(Ctl(Of TabPage)("TabNodes"), tabs.SelectedTab)
            Assert.Equal("Selected Nodes list: 2", Ctl(Of Control)("TextBoxSelectedNodes").Text)
            Assert.Equal(New Point3d(10, 5, 0), DirectCast(BeamObjs(doc)(0).Geometry, Curve).PointAtEnd)
            doc.Objects.UnselectAll(False)
            Pump(400)
            ' With nothing selected, both texts go back to their empty messages.
            Assert.Equal("No Selected Nodes No Selected Beams", Ctl(Of Control)("TextBoxSelectedNodes").Text & " " & Ctl(Of TextBox)("TextBoxSelectedBeams").Text)
        End Sub)
    End Sub

    <Fact>
    Public Sub OverlayDrawsNodeDotsBeamAxesAndThePreview()
        OnUi(Sub(doc)
            ImportCurves(doc, L(0, 0, 10, 0))
            Defaults()
            Settings()("ShowPreview") = True
            Dim node = Nodes(doc)(0)
            ' All six DoFs of node 1 are fixed, so its dot is named Fixed and drawn red.
            node.TranslationX = 0 : node.TranslationY = 0 : node.TranslationZ = 0 : node.RotationX = 0 : node.RotationY = 0 : node.RotationZ = 0
            node.WriteToObject(NodeObjs(doc)(0))
            doc.Views.Redraw()
            Dim items = doc.Views.ActiveView.DrawnItems
            ' Defaults are put back before the checks, so a failing check leaves no changed
            ' settings behind.
            Defaults()
            Assert.Equal("Dot #1  (Fixed) Red|Dot #2  (Free) Green", String.Join("|", items.Where(Function(i) i.Kind = "Dot").Select(Function(i) i.Kind & " " & i.Text & " " & i.Color.Name)))
            ' The local axes give three arrows, each with a text X, Y or Z.
            Assert.Equal("Arrow Arrow Arrow Text X Text Y Text Z", String.Join(" ", items.Where(Function(i) i.Kind = "Arrow" OrElse i.Kind = "Text").Select(Function(i) (i.Kind & " " & i.Text).Trim())))
            ' The three Breps are drawn at transparency 0.65.
            Assert.Equal({0.65, 0.65, 0.65}, items.Where(Function(i) i.Kind = "Brep").Select(Function(i) i.Transparency))
            Ext_BeamCalculation.RBT_Display.StopDrawingOverlay(doc)
            Dim stopped = doc.Views.ActiveView.DrawnItems.Count
            ' The overlay is turned back on after the count is taken, so the following tests still
            ' draw.
            Ext_BeamCalculation.RBT_Display.DrawOverlay(doc)
            Assert.Equal(0, stopped)
        End Sub)
    End Sub

    <Fact>
    Public Sub NodeAndBeamDataAreSavedReadBackAndDuplicated()
        OnUi(Sub(doc)
            ImportCurves(doc, L(0, 0, 10, 0))
            Dim node = Nodes(doc)(0)
            node.TranslationX = RBT_NodeDataClass.ConstraintType.spring : node.TranslationXVal = 3.5
            node.WriteToObject(NodeObjs(doc)(0))
            Dim beam = Beams(doc)(0)
            beam.Angle = 30 : beam.AddToSet("S")
            beam.WriteToObject(BeamObjs(doc)(0))
            Dim file = Path.Combine(Path.GetTempPath(), "PanelTests.rbtdoc")
            doc.SaveAs(file)
            Dim opened = RhinoDoc.Open(file)
            Dim show = Function(n As RBT_NodeDataClass, b As RBT_BeamDataClass) String.Join(" ", n.ID, n.ToString(False, True), n.TranslationXVal, b.Label, b.Label1stNode, b.Label2ndNode, b.Angle, String.Join(";", b.Sets))
            ' The spring value, angle and set survive saving and reopening the document.
            Assert.Equal("1 t211.r111 3.5 1 1 2 30 S", show(Nodes(opened)(0), Beams(opened)(0)))
            ' Duplicating the attributes copies the user data attached to them.
            Dim copyN = NodeObjs(opened)(0).Attributes.Duplicate().UserData.Find(GetType(RBT_NodeDataClass))
            Dim copyB = BeamObjs(opened)(0).Attributes.Duplicate().UserData.Find(GetType(RBT_BeamDataClass))
            Assert.Equal("1 t211.r111 3.5 1 1 2 30 S", show(copyN, copyB))
            DirectCast(copyB, RBT_BeamDataClass).AddToSet("T")
            ' The copy has its own set list, so adding T to it leaves the opened beam with S
            ' alone.
            Assert.Equal({"S"}, Beams(opened)(0).Sets)
        End Sub)
    End Sub
#End Region

#Region "Constraint codes, local axes, DoF edits and set names"
    <Fact>
    Public Sub NodeConstraintCodesNameFourPatternsWithTheirColoursAndDigitsOtherwise()
        OnUi(Sub(doc)
            Defaults()
            ' Each entry gives six digits, the expected name and colour; four patterns have names,
            ' and the rest show their digits as tXXX.rYYY in Gray, even 9.
            For Each c In {"111111 Free Green", "000000 Fixed Red", "111000 RotationFixed Orange", "000111 TranslationFixed Blue", "023111 t023.r111 Gray", "990111 t990.r111 Gray"}
                ' Take(6) reads only the six digits; the rest of the string is compared as text.
                Dim d = c.Take(6).Select(Function(ch) CType(CShort(ch.ToString()), RBT_NodeDataClass.ConstraintType)).ToArray()
                Dim n As New RBT_NodeDataClass With {.ID = 7, .TranslationX = d(0), .TranslationY = d(1), .TranslationZ = d(2), .RotationX = d(3), .RotationY = d(4), .RotationZ = d(5)}
                Assert.Equal(c.Substring(7), n.ToString(True, True).Replace("#7  (", "").Replace(")", "") & " " & n.AnnotationColor.Name)
                ' ToString(True, False) gives only "#7", ToString(False, False) a single space,
                ' and ToString(False, True) the name or code.
                Assert.Equal("#7| |" & c.Split(" "c)(1), n.ToString(True, False) & "|" & n.ToString(False, False) & "|" & n.ToString(False, True))
            Next
        End Sub)
    End Sub

    <Fact>
    Public Sub BeamLocalAxesFollowTheBeamWithWorldYAndVerticalCasesAndTheAngle()
        OnUi(Sub(doc)
            ' Five beams: along +X, +Y and -Y, along +X again, and a vertical one along +Z.
            ImportCurves(doc, L(0, 0, 4, 0), L(10, 0, 10, 4), L(20, 4, 20, 0), L(30, 0, 34, 0), L(40, 0, 40, 0, 4))
            Dim b = Beams(doc).OrderBy(Function(d) d.LocalAxesOrigin.X).ToList()
            ' The fourth beam by origin X is turned by 90 degrees.
            b(3).Angle = 90
            ' Local Y is world Y where it stays perpendicular; turning the fourth beam by 90 swaps
            ' its Y and Z, and the vertical beam takes X along +Z.
            Assert.Equal({"1,0,0 0,-1,0 0,0,-1", "0,1,0 -1,0,0 0,0,1", "0,-1,0 1,0,0 0,0,1", "1,0,0 0,0,-1 0,1,0", "0,0,1 0,-1,0 1,0,0"},
                         b.Select(Function(d) V(d.GetLocalVectorX()) & " " & V(d.GetLocalVectorY()) & " " & V(d.GetLocalVectorZ())))
        End Sub)
    End Sub

    <Fact>
    Public Sub EditingOneDoFKeepsEachNodesOwnValueOfTheOthers()
        OnUi(Sub(doc)
            ImportCurves(doc, L(0, 0, 10, 0))
            Dim n = NodeObjs(doc)
            For i = 0 To 1
                Dim d = Nodes(doc)(i)
                ' Each node gets a TX spring of its own, 2 for the first and 3 for the second.
                d.TranslationX = RBT_NodeDataClass.ConstraintType.spring : d.TranslationXVal = i + 2
                d.WriteToObject(n(i))
            Next
            Pick(doc, n(0), n(1))
            ' Row 1 holds TY; fixing it writes only that DoF, so each node keeps its own TX spring
            ' value.
            PickDoF(1, "RadioButtonFixed")
            Assert.Equal("t201.r111 2,t201.r111 3", String.Join(",", Nodes(doc).Select(Function(d) d.ToString(False, True) & " " & d.TranslationXVal)))
        End Sub)
    End Sub

    <Fact>
    Public Sub EmptyOrTakenSetNamesAreRejected()
        OnUi(Sub(doc)
            ImportCurves(doc, L(0, 0, 10, 0), L(10, 0, 10, 10))
            Dim b = BeamObjs(doc)
            Pick(doc, b(0))
            ShowTab("TabPageSetManager")
            doc.Objects.UnselectAll(False)
            Click("ButtonAddSet", "", Ids(b(0), b(1)))
            ' An empty set name puts neither beam in a set.
            Assert.Equal("|", SetsOf(doc))
            Click("ButtonAddSet", "S", Ids(b(0), b(1)))
            Click("ButtonAddSet", "S", Ids(b(0), b(1)))
            ' A second add with the taken name S still leaves one S in the list.
            Assert.Equal({"S"}, Ctl(Of ListBox)("ListBoxSets").Items.Cast(Of String))
            ' Renaming to an empty name is refused with False.
            Assert.False(RBT_BeamDataClass.RenameSet(doc, "S", ""))
        End Sub)
    End Sub
#End Region

End Class
