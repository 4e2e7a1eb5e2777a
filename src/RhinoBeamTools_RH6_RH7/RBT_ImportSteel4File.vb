' Imports a .steel project file into the Rhino document as plug-in nodes and beams. After the user
' confirms a warning and gives a path, the file is deserialized into a project object. Every node
' is created with its boundary conditions before any beam, because each beam finds its two end
' nodes in the document. A node ID that clashes with an existing one is remapped, and the map
' carries that change into the beam pass. Finally the views are zoomed to extents and the panel is
' opened.
Imports System.IO
Imports System.Windows.Forms
Imports Rhino
Imports Rhino.Commands
Imports Rhino.DocObjects
Imports Rhino.Input
Imports SelteRenCommons_RH5.SelteRen
Imports SelteRenCommons_License.SelteRen

Namespace RhinoBeamTools_RH6_RH7
Public Class RBT_ImportSteel4File
    Inherits SelteRenCommand
    'Get Information about file
    'Get Nodes and beams and create them
    Public Overrides ReadOnly Property EnglishName() As String
        Get
            Return "RBT_ImportSteel4File"
        End Get
    End Property

    Protected Overrides ReadOnly Property CommandContextHelpUrl As String

        Get
            Return "https://wiki.selteren.com/doku.php?id=start:plugins:rhinobeamtools:rbt-usermanual#rbt_importsteel4file"
        End Get

    End Property

    Protected Overrides Function RunTkCommand(doc As RhinoDoc, mode As RunMode) As Result

        ' Cancelling the warning ends the command before any prompt is shown or the document is
        ' changed.
        If MsgBox("This command is a beta prototype. " & vbCrLf &
                  "It might have unwanted behaviours and we will decline any responsability if it causes damages to your model." & vbCrLf &
                  "SelteRen may or may not publish a proper version at a later date.", vbOKCancel, "WARNING") = vbCancel Then
            Return Result.Cancel
        End If

        Dim filePath As String = ""

        ' Interactive runs use a file dialog, while scripted runs read the path from the command
        ' line.
        If (mode = RunMode.Interactive) Then
            Dim ofd As New OpenFileDialog() With {
                .DefaultExt = "steel",
                .FilterIndex = 0,
                .Filter = "Fichiers ""Steel4"" (*.steel)|*.steel",
                .Title = "Select Save Path",
                .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments,
                .CheckFileExists = False,
                .AddExtension = True,
                .CheckPathExists = True
                }
            ' If the dialog is dismissed, filePath stays empty and the existence check below
            ' cancels the command.
            If ofd.ShowDialog(RhinoFunctions.RhinoMainWindowsRef()) = DialogResult.OK Then filePath = ofd.FileName
        Else
            RhinoGet.GetString("FilePath", False, filePath)
        End If

        ' This also catches a path that does not exist, because the dialog does not require an
        ' existing file.
        If Not (IO.File.Exists(filePath)) Then
            RhinoApp.WriteLine("No valid file path selected. Command cancelled.")
            Return Result.Cancel
        End If

        'Get Nodes
        Dim p As RhinoBeamTools.project

        p = IO.File.ReadAllText(filePath).Deserialize(Of RhinoBeamTools.project)("Impossible to read the data")
        ' An unreadable file has been reported by Deserialize and gives no project.
        If p Is Nothing Then Return Result.Failure

        RhinoApp.Write("Importing nodes... ")
        ' The document ID each of the file's node IDs was created with, so that beams join the imported nodes.
        Dim nodeIDs As New Dictionary(Of Integer, Integer)
        For Each n As RhinoBeamTools.projectModelsModelNode In p.models.model.nodes
            ' -1 is passed to the node data whenever the file's ID is already used in the
            ' document, and nd.ID is read back afterwards in either case.
            Dim nID As Integer = -1
            If RhinoBeamTools.RBT_NodeDataClass.FindNodeObj(n.id, doc) Is Nothing Then
                nID = n.id
            Else
                MsgBox($"Node with the ID {n.id} already exists. A new ID will be created.", MsgBoxStyle.Exclamation, "WARNING")
            End If
            Dim nd As New RhinoBeamTools.RBT_NodeDataClass(doc, nID, Nothing)
            nodeIDs(n.id) = nd.ID
            Dim Sn As RhinoBeamTools.projectModelBcCasesBcCaseBC = p.models.model.bcCases.bcCase.FindByNodeID(n.id)
            ' Enum.Parse throws if the type text matches no member name of the file's
            ' ConstraintType. CType then converts by underlying value, so both ConstraintType
            ' enums must number their members the same way. The same conversion repeats for all
            ' six degrees of freedom.
            nd.RotationX = CType(DirectCast([Enum].Parse(GetType(RhinoBeamTools.projectModelBcCases.ConstraintType), Sn.rx.type), RhinoBeamTools.projectModelBcCases.ConstraintType), RhinoBeamTools.RBT_NodeDataClass.ConstraintType)
            nd.RotationXVal = Sn.rx.value
            nd.RotationY = CType(DirectCast([Enum].Parse(GetType(RhinoBeamTools.projectModelBcCases.ConstraintType), Sn.ry.type), RhinoBeamTools.projectModelBcCases.ConstraintType), RhinoBeamTools.RBT_NodeDataClass.ConstraintType)
            nd.RotationYVal = Sn.ry.value
            nd.RotationZ = CType(DirectCast([Enum].Parse(GetType(RhinoBeamTools.projectModelBcCases.ConstraintType), Sn.rz.type), RhinoBeamTools.projectModelBcCases.ConstraintType), RhinoBeamTools.RBT_NodeDataClass.ConstraintType)
            nd.RotationZVal = Sn.rz.value
            nd.TranslationX = CType(DirectCast([Enum].Parse(GetType(RhinoBeamTools.projectModelBcCases.ConstraintType), Sn.tx.type), RhinoBeamTools.projectModelBcCases.ConstraintType), RhinoBeamTools.RBT_NodeDataClass.ConstraintType)
            nd.TranslationXVal = Sn.tx.value
            nd.TranslationY = CType(DirectCast([Enum].Parse(GetType(RhinoBeamTools.projectModelBcCases.ConstraintType), Sn.ty.type), RhinoBeamTools.projectModelBcCases.ConstraintType), RhinoBeamTools.RBT_NodeDataClass.ConstraintType)
            nd.TranslationYVal = Sn.ty.value
            nd.TranslationZ = CType(DirectCast([Enum].Parse(GetType(RhinoBeamTools.projectModelBcCases.ConstraintType), Sn.tz.type), RhinoBeamTools.projectModelBcCases.ConstraintType), RhinoBeamTools.RBT_NodeDataClass.ConstraintType)
            nd.TranslationZVal = Sn.tz.value
            ' The location string from the file is converted into the document's model units
            ' before the node is added.
            RhinoBeamTools.RBT_AddNode.AddNode(doc, RhinoBeamTools.Steel4Tools.Point3DFromSteel4String(n.p, doc.ModelUnitSystem), True, nd)
        Next
        RhinoApp.WriteLine("Done")

        'Get beams
        RhinoApp.Write("Importing beams... ")
        ' Beams are added only after all nodes exist, so that both end nodes can be found.
        For Each b As RhinoBeamTools.projectModelsModelBeamsBeam In p.models.model.beams.beam
            ' The map covers every node in the file, and an end ID missing from it falls back to
            ' the raw number, which can join a node already in the document. For example, if file
            ' node 5 clashes and is created as 12, a beam with n1 = 5 attaches to 12.
            Dim n1R As RhinoObject = RhinoBeamTools.RBT_NodeDataClass.FindNodeObj(If(nodeIDs.ContainsKey(b.n1), nodeIDs(b.n1), b.n1), doc)
            Dim n2R As RhinoObject = RhinoBeamTools.RBT_NodeDataClass.FindNodeObj(If(nodeIDs.ContainsKey(b.n2), nodeIDs(b.n2), b.n2), doc)
            RhinoBeamTools.RBT_BeamDataClass.AddBeamObject(doc, n1R, n2R, True)
        Next
        RhinoApp.WriteLine("Done")
        For Each v As Display.RhinoView In doc.Views
            v.ActiveViewport.ZoomExtents()
        Next
        ' Opens the panel, because MustOpenPanel defaults to True.
        RBT_Specific.GetRbtPanel(doc)

        Return Result.Success

    End Function

End Class
End Namespace
