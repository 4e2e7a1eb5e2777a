''' <summary>
''' Exercises the export and import commands on the window thread through OnUi, Run and
''' RunAnswering; RunAnswering answers each modal window from a timer and records its caption. xUnit
''' builds a new instance for each test, so every test writes into its own temporary folder, which
''' Dispose deletes, and starts with an empty _captions list. Most tests build a small frame with
''' Frame and Support, then compare documents through Signature, a sorted text of the nodes and
''' beams. Other tests reach the plug-in's modules by name through InModule, or call the
''' boundary-condition and degree-of-freedom code directly.
''' </summary>
Public Class ExportTests
    Implements IDisposable
    ''' <summary>
    ''' The folder is created when the instance is built, and the GUID in its name keeps it empty
    ''' and apart from other instances.
    ''' </summary>
    Private ReadOnly _folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "rbt-export-" & Guid.NewGuid().ToString("N"))).FullName
    ''' <summary>
    ''' Holds window captions in the order RunAnswering met them; HarmlessMistakesAreRefused
    ''' compares the whole list, so it relies on the list starting empty.
    ''' </summary>
    Private ReadOnly _captions As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        ' True removes the exported files along with the folder.
        Directory.Delete(_folder, True)
    End Sub

    <Fact>
    Public Sub ExportWritesSteel4Steel3AndRdm7Files()
        OnUi(Sub(doc)
                 Frame(doc)
                 ' The extension alone picks the format: each run answers the single save dialog
                 ' with one rooted path, and all three runs must report Success.
                 For Each ext In {".steel", ".stw", ".por"}
                     Assert.Equal(Result.Success, RunAnswering({Path.Combine(_folder, "frame" & ext)}, "RBT_Export"))
                 Next
             End Sub)
        Dim steel = File.ReadAllBytes(Path.Combine(_folder, "frame.steel"))
        ' The bytes FF FE come first, then '<' as a two-byte character, so the .steel XML is
        ' written as UTF-16 little-endian with a byte-order mark.
        Assert.Equal(New Byte() {&HFF, &HFE, AscW("<"c), 0}, steel.Take(4))
        Dim project = ReadSteel(Path.Combine(_folder, "frame.steel"))
        ' Frame gives three nodes and two beams; B and C share the support code 000111 and merge
        ' into one boundary condition, while A gets its own, so there are two.
        Assert.Equal({3, 2, 2}, {project.models.model.nodes.Length, project.models.model.beams.beam.Length, project.models.model.bcCases.bcCase.bc.Length})
        Assert.NotEmpty(project.material)
        Dim stw = File.ReadAllBytes(Path.Combine(_folder, "frame.stw"))
        Assert.Equal(AscW("["c), stw(0))
        ' The .stw text is read as UTF-8, and this tab-separated row must follow a CRLF; it is
        ' matched value by value as written.
        Assert.Contains(vbCrLf & "3" & vbTab & "4" & vbTab & "0" & vbTab & "3" & vbTab & "0", Text.Encoding.UTF8.GetString(stw))
        Dim por = File.ReadAllText(Path.Combine(_folder, "frame.por"))
        Assert.Contains("$noeuds ( 3 )", por)
        ' Each beam line carries its number, its code and its two node labels, in fixed-width
        ' columns.
        Assert.Contains("   1 RIRO     1    2 ", por)
        Assert.Contains("   2 RORO     2    3 ", por)
    End Sub

    <Fact>
    Public Sub ImportSteel4FileRebuildsAnExportedModel()
        ' exported is filled inside the first OnUi and read in the second; each OnUi creates a new
        ' document, so the import runs into an empty one.
        Dim file = Path.Combine(_folder, "frame.steel"), exported = ""
        OnUi(Sub(doc)
                 Frame(doc)
                 RunAnswering({file}, "RBT_Export")
                 exported = Signature(doc)
             End Sub)
        OnUi(Sub(doc)
                 ' The path goes in as a prompt answer on Console.In, and the single "OK" answers
                 ' the one window the import opens.
                 Assert.Equal(Result.Success, RunAnswering({"OK"}, "RBT_ImportSteel4File", file))
                 Assert.Equal(exported, Signature(doc))
             End Sub)
    End Sub

    <Fact>
    Public Sub ImportSteel4FileRenumbersNodesAlreadyInTheDocument()
        Dim file = Path.Combine(_folder, "frame.steel")
        OnUi(Sub(doc)
                 Frame(doc)
                 RunAnswering({file}, "RBT_Export")
                 Dim before = Signature(doc).Split(CChar(vbLf))
                 ' Importing into a document that already holds nodes 1 to 3 opens four windows,
                 ' each answered "OK".
                 Assert.Equal(Result.Success, RunAnswering({"OK", "OK", "OK", "OK"}, "RBT_ImportSteel4File", file))
                 ' The file's nodes 1, 2, 3 come in as 4, 5, 6, with their supports and the beams between them.
                 Dim imported = before.Select(Function(s) s.Replace("#1", "#4").Replace("#2", "#5").Replace("#3", "#6"))
                 ' Both sides are sorted line by line, so only the set of nodes and beams is
                 ' compared and not their order.
                 Assert.Equal(before.Concat(imported).OrderBy(Function(s) s), Signature(doc).Split(CChar(vbLf)).OrderBy(Function(s) s))
             End Sub)
    End Sub

    <Fact>
    Public Sub Rdm7DegreesOfFreedomNameNodesAndBeams()
        OnUi(Sub(doc)
                 ' Four unit-length beams along X give five nodes at X = 0, 1, 2, 3 and 4, and
                 ' each X is an index into codes.
                 ImportCurves(doc, New LineCurve(New Point3d(0, 0, 0), New Point3d(1, 0, 0)), New LineCurve(New Point3d(1, 0, 0), New Point3d(2, 0, 0)), New LineCurve(New Point3d(2, 0, 0), New Point3d(3, 0, 0)), New LineCurve(New Point3d(3, 0, 0), New Point3d(4, 0, 0)))
                 Dim codes = {"000010", "000000", "000111", "000001", "111111"}
                 For Each n In Nodes(doc)
                     ' For example, the node at X = 2 takes codes(2), "000111".
                     Support(n, codes(CInt(n.PointObj.PointGeometry.Location.X)))
                 Next
                 ' The expected node codes are listed in X order, one for each support code.
                 Assert.Equal({"PY", "RI", "RO", "PZ", "NU"}, Nodes(doc).OrderBy(Function(n) n.PointObj.PointGeometry.Location.X).Select(Function(n) n.GetRDM7_NodeDoF()))
                 ' A spring on TX with every other DoF fixed gives "NU", the same code as the
                 ' all-free node.
                 Assert.Equal("NU", New RBT_NodeDataClass With {.TranslationX = RBT_NodeDataClass.ConstraintType.spring, .TranslationY = 0, .TranslationZ = 0, .RotationX = 0, .RotationY = 0, .RotationZ = 0}.GetRDM7_NodeDoF())
                 Dim chain = Beams(doc).OrderBy(Function(b) b.Label1stNode).ToList()
                 ' Beams are ordered by first node label; the last two beams, which end at the
                 ' "PZ" or "NU" node, give "NULL".
                 Assert.Equal({"PYRI", "RIRO", "NULL", "NULL"}, chain.Select(Function(b) b.GetRDM7_BeamDoF(doc)))
                 chain(0).Label2ndNode = 99
                 ' A second node label with no node in the document gives "NULL" as well.
                 Assert.Equal("NULL", chain(0).GetRDM7_BeamDoF(doc))
             End Sub)
    End Sub

    <Fact>
    Public Sub Steel4PointStringsAreInMetersWithThreeFields()
        OnUi(Sub(doc)
                 ' The invariant culture makes the decimal separator '.', which the expected
                 ' strings use.
                 Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
                 ' 1500 and -250 millimetres come out in metres as 1.5 and -0.25.
                 Assert.Equal("1.5;-0.25;0", InModule("Steel4Tools", "ToSteelString", New Point3d(1500, -250, 0), UnitSystem.Millimeters, -1))
                 ' With 2 as the last argument, 1.23456 comes out as 1.23.
                 Assert.Equal("1.23;0;2", InModule("Steel4Tools", "ToSteelString", New Point3d(1.23456, 0, 2), UnitSystem.Meters, 2))
                 ' The vector (0, 3, 4) has length 5 and is written at unit length, 0;0.6;0.8.
                 Assert.Equal("0;0.6;0.8", InModule("Steel4Tools", "ToSteelString", New Vector3d(0, 3, 4), CByte(15)))
                 ' Reading converts back from metres into the given unit, so 1.5 becomes 1500
                 ' millimetres.
                 Assert.Equal(New Point3d(1500, -250, 0), InModule("Steel4Tools", "Point3DFromSteel4String", "1.5;-0.25;0", UnitSystem.Millimeters))
                 For Each malformed In {"1;2", "1;x;2", "1;2;3;4", ""}
                     ' Two fields, a non-number, four fields and an empty string all give
                     ' Point3d.Unset rather than an exception.
                     Assert.Equal(Point3d.Unset, InModule("Steel4Tools", "Point3DFromSteel4String", malformed, UnitSystem.Meters))
                 Next
             End Sub)
    End Sub

    <Fact>
    Public Sub BoundaryConditionsMergeWhenEqualAndTakeTheSmallestFreeId()
        Dim bcs As New projectModelBcCasesBcCase, F = projectModelBcCases.ConstraintType.fixed, R = projectModelBcCases.ConstraintType.free
        bcs.AddBoundaryConditions({1}, F, F, F, F, F, F, 0, 0, 0, 0, 0, 0)
        bcs.AddBoundaryConditions({2}, F, F, F, F, F, F, 0, 0, 0, 0, 0, 0)
        bcs.AddBoundaryConditions({3}, F, F, F, R, R, R, 0, 0, 0, 0, 0, 0)
        ' Nodes 1 and 2 have equal conditions and share one entry, "1,2"; node 3 frees the
        ' rotations and gets its own entry.
        Assert.Equal({"1,2", "3"}, bcs.bc.Select(Function(b) b.nodes))
        Assert.Equal({1, 2}, bcs.bc.Select(Function(b) b.id))
        bcs.bc(0).id = 3
        ' Entry ids are now 3 and 2; node 4 differs from both by its 0.5 value, so it gets a new
        ' entry with the smallest free id, 1.
        bcs.AddBoundaryConditions({4}, F, F, F, F, F, F, 0.5, 0, 0, 0, 0, 0)
        Assert.Equal({3, 2, 1}, bcs.bc.Select(Function(b) b.id))
        ' Values left unset (NaN) match too.
        bcs.AddBoundaryConditions({5}, R, R, R, R, R, R)
        bcs.AddBoundaryConditions({6}, R, R, R, R, R, R)
        Assert.Equal("5,6", bcs.bc.Last().nodes)
        ' The lookup goes by node, so node 2 finds the merged entry that was renumbered to 3.
        Assert.Equal(3, bcs.FindByNodeID(2).id)
        Dim unlisted = bcs.FindByNodeID(9)
        ' A node that no entry lists gets a result with id -1 and all six constraint types "free".
        Assert.Equal(-1, unlisted.id)
        Assert.Equal({"free", "free", "free", "free", "free", "free"}, {unlisted.tx.type, unlisted.ty.type, unlisted.tz.type, unlisted.rx.type, unlisted.ry.type, unlisted.rz.type})
    End Sub

    <Fact>
    Public Sub HarmlessMistakesAreRefused()
        OnUi(Sub(doc)
                 ' An empty path cancels after one window, and no node is created.
                 Assert.Equal(Result.Cancel, RunAnswering({"OK"}, "RBT_ImportSteel4File", ""))
                 Assert.Empty(Nodes(doc))
                 ImportCurves(doc, New LineCurve(New Point3d(0, 0, 0), New Point3d(1, 0, 0)))
                 ' Deleting one node object leaves the beam with a missing end.
                 doc.Objects.Delete(Nodes(doc)(0).PointObj, True)
                 ' The export then fails after a WARNING window and an ERROR window, in that
                 ' order, and writes no file.
                 Assert.Equal(Result.Failure, RunAnswering({"OK"}, "RBT_Export"))
                 Assert.Equal({"WARNING", "ERROR"}, _captions)
                 Assert.Empty(Directory.GetFiles(_folder))
                 Dim unreadable = Path.Combine(_folder, "text.steel")
                 File.WriteAllText(unreadable, "not a model")
                 ' A text file that does not hold a model opens two windows and ends in Failure.
                 Assert.Equal(Result.Failure, RunAnswering({"OK", "OK"}, "RBT_ImportSteel4File", unreadable))
             End Sub)
    End Sub

    <Fact>
    Public Sub FailedExportReportsFailureAndTurnsSelectionEventsBackOn()
        OnUi(Sub(doc)
                 Frame(doc)
                 ' A 300-character file name makes the export report Failure rather than throw.
                 Dim target = Path.Combine(_folder, New String("x"c, 300) & ".steel")
                 Assert.Equal(Result.Failure, RunAnswering({target}, "RBT_Export"))
                 ' A copied node shares its ID: the RDM7 numbering throws, and the events are on again.
                 Dim node = RBT_NodeDataClass.GetExistingRBTNodes(doc)(0)
                 ' Duplicating the attributes carries the node data, so two node objects now share
                 ' one ID.
                 doc.Objects.Add(node.DuplicateGeometry(), node.Attributes.Duplicate())
                 ' No windows are expected; the ArgumentException comes out through the rethrow in
                 ' Run.
                 Assert.Throws(Of ArgumentException)(Function() RunAnswering({}, "RBT_Export"))
                 ' The settings class is looked up by name in the plug-in's assembly; its
                 ' "EventHandlerEnabledStatus" value must be True after the throw.
                 Assert.True(CBool(GetType(project).Assembly.GetType("Ext_BeamCalculation.My.MySettings").GetProperty("Default").GetValue(Nothing)("EventHandlerEnabledStatus")))
             End Sub)
    End Sub

    ''' <summary>A frame A(0,0,0)-B(4,0,0)-C(4,0,3): A fixed, B and C with fixed translations only.</summary>
    Private Sub Frame(doc As RhinoDoc)
        ' A to B runs 4 along X, and B to C rises 3 along Z.
        ImportCurves(doc, New LineCurve(New Point3d(0, 0, 0), New Point3d(4, 0, 0)), New LineCurve(New Point3d(4, 0, 0), New Point3d(4, 0, 3)))
        For Each n In Nodes(doc)
            ' Only the node at the origin, A, gets "000000"; the other two get "000111".
            Support(n, If(n.PointObj.PointGeometry.Location = New Point3d(0, 0, 0), "000000", "000111"))
        Next
    End Sub

    ''' <summary>Sets a node's constraints from six digits, TX TY TZ RX RY RZ (0 fixed, 1 free, 2 spring).</summary>
    Private Sub Support(n As RBT_NodeDataClass, code As String)
        ' Each character goes through Val, so the code needs at least six digits, and any after
        ' the sixth are ignored.
        Dim c = code.Select(Function(d) CType(Val(d), RBT_NodeDataClass.ConstraintType)).ToArray()
        n.TranslationX = c(0) : n.TranslationY = c(1) : n.TranslationZ = c(2) : n.RotationX = c(3) : n.RotationY = c(4) : n.RotationZ = c(5)
        Dim o As RhinoObject = n.PointObj
        ' The data is written back to the point object; without this the document keeps the
        ' constraints it had before.
        n.WriteToObject(o)
    End Sub

    ''' <summary>Nodes ("#label (constraints)" at their location) then beams (node labels), one a line, sorted.</summary>
    Private Function Signature(doc As RhinoDoc) As String
        ' Nodes and beams are sorted separately and nodes come first, so the text does not depend
        ' on the order of objects in the document.
        Return String.Join(vbLf, Nodes(doc).Select(Function(n) n.ToString() & " @" & n.PointObj.PointGeometry.Location.ToString()).OrderBy(Function(s) s).Concat(
                                 Beams(doc).Select(Function(b) "#" & b.Label1stNode & "-#" & b.Label2ndNode).OrderBy(Function(s) s)))
    End Function

    Private Function ReadSteel(file As String) As project
        ' ReadAllText reads the byte-order mark, so the UTF-16 file is passed to the serializer as
        ' plain text.
        Return CType(New Xml.Serialization.XmlSerializer(GetType(project)).Deserialize(New StringReader(IO.File.ReadAllText(file))), project)
    End Function

    ''' <summary>Calls a member of one of the plug-in's modules (they are Friend, so by name).</summary>
    Private Function InModule(moduleName As String, member As String, ParamArray args() As Object) As Object
        ' The module type is looked up by its full name and a public static member is invoked;
        ' args must suit one of that member's overloads.
        Return GetType(project).Assembly.GetType("Ext_BeamCalculation.RhinoBeamTools." & moduleName).InvokeMember(member, Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, Nothing, Nothing, args)
    End Function

    ''' <summary>
    ''' Runs a command and answers the modal windows it opens, in turn, from a timer on the window thread:
    ''' a rooted path is typed as a file dialog's file name and accepted; any other answer is the text of
    ''' the button to click. An unexpected window is closed and fails the test. The captions are kept.
    ''' </summary>
    Private Function RunAnswering(windows As String(), name As String, ParamArray answers() As String) As Result
        ' answered holds the window handled last, so a window still open on a later tick is not
        ' answered twice; unexpected counts windows that came with no answer left.
        Dim pending As New Queue(Of String)(windows), answered As Form = Nothing, unexpected = 0
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       ' The last modal form in OpenForms is taken as the one on
                                       ' top.
                                       Dim box = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal)
                                       If box Is Nothing OrElse box Is answered Then Return
                                       answered = box
                                       _captions.Add(box.Text)
                                       ' A window with no answer left is closed, so the command
                                       ' can go on and the test fails at the end.
                                       If pending.Count = 0 Then unexpected += 1 : box.Close() : Return
                                       ' By default the accept button is clicked, which for a file
                                       ' dialog confirms the typed path.
                                       Dim answer = pending.Dequeue(), button = TryCast(box.AcceptButton, Button)
                                       If Path.IsPathRooted(answer) Then
                                           ' The file dialog must hold exactly one editable combo
                                           ' box, which takes the typed path.
                                           box.Controls.OfType(Of ComboBox).Single(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = answer
                                       Else
                                           ' First throws if no button has the answer's text, and
                                           ' the test fails.
                                           button = box.Controls.OfType(Of Button).First(Function(b) b.Text = answer)
                                       End If
                                       ' Clicked after this tick, so that a window the click opens is answered too.
                                       box.BeginInvoke(New Action(AddressOf button.PerformClick))
                                   End Sub
            ' Ticks run on this thread while the command's own modal loops pump messages.
            timer.Start()
            Try
                ' Assigning to the function name keeps the result through End Using and the checks
                ' below.
                RunAnswering = Run(name, answers)
            Catch ex As ComponentModel.Win32Exception When name = "RBT_Export"
                ' Its last line hands the written file to the system opener, which this Mono refuses.
                RunAnswering = Result.Success
            End Try
        End Using
        ' Every queued answer must have been used, and no window may have come without one.
        Assert.Empty(pending)
        Assert.Equal(0, unexpected)
    End Function

End Class
