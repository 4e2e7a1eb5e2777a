' Exports the structural nodes and beams stored in the Rhino document as a .steel XML project, a
' tab-separated .stw text file or a .por text file, then opens the saved file with its associated
' program. RunTkCommand builds all three outputs before asking where to save. It appends .stw text
' through StartSteel3TextFilling, NodesGenerateTextOutput and BeamsGenerateTextOutput, fills a
' project model for the XML form, and renumbers nodes and beams from 1 for the .por lines made by
' the RDM7_ helpers. The extension chosen in the save dialog decides which output is written.
' Selection events are switched off for the whole run and must be switched back on at every exit.
Imports Rhino
Imports Rhino.Commands
Imports Rhino.Input
Imports Rhino.Input.Custom
Imports Rhino.UI
Imports Rhino.DocObjects
Imports SelteRenCommons_RH5.SelteRen
Imports SelteRenCommons_RH5
Imports SelteRenCommons_License.SelteRen
Imports SelteRenCommons_License
Imports System.IO
Imports System.Diagnostics
Imports System.Globalization

Imports Ext_BeamCalculation.RhinoBeamTools.Steel4Tools
Imports System.Text

Namespace RhinoBeamTools
''' <summary>
''' Rhino identifies the command by this GUID, so changing it makes Rhino treat it as a different
''' command.
''' </summary>
<System.Runtime.InteropServices.Guid("7d97752d-ddcc-4499-a5b2-a070668cc706")>
Public Class RBT_Export
  Inherits SelteRenCommand


  ''' <summary>
  ''' Field separator for the .stw rows built by the two text helpers; the .stw headers and zero
  ''' columns use vbTab directly, so changing this alone would mix separators in one file.
  ''' </summary>
  Const InLineSep As String = vbTab
  ''' <summary>
  ''' Name the command is run by in Rhino's command line.
  ''' </summary>
  Public Overrides ReadOnly Property EnglishName As String
    Get
      Return "RBT_Export"
    End Get
  End Property

  Protected Overrides ReadOnly Property CommandContextHelpUrl As String
    Get
      Return "https://wiki.selteren.com/doku.php?id=start:plugins:rhinobeamtools:rbt-usermanual#rbt_export"
    End Get
  End Property


  ''' <summary>
  ''' Every early Return below switches selection events back on itself, because the outer Catch
  ''' only runs when an exception escapes, and it then rethrows.
  ''' </summary>
  Protected Overrides Function RunTkCommand(doc As RhinoDoc, mode As RunMode) As Result
    RBT_Common.CreateRBTLayers(doc)
    'On desactive les evenements de selection dans Rhino pour eviter des actions indesirables
    RBT_EventManagement.SetSelectDeselectEventsStatus(False)
    ' An exception turns the events on again before it leaves the command.
    Try
    RhinoApp.WriteLine("Exporting data to Steel software...")

    ' The .stw text starts with a fixed header and is extended by every later .stw step; it is
    ' built even when another format is finally chosen.
    Dim Steel3TextOutput = StartSteel3TextFilling(doc)
    ' Index 0 holds an empty string so that IndexOf on a node ID gives a 1-based position: with
    ' nodes 7 then 12 the list is {"", "7", "12"} and node 12 becomes 2.
    Dim Nodeslist As List(Of String) = New List(Of String) From {""}
    Steel3TextOutput &= "[Node]" & vbCrLf & "* Label" & vbTab & "x" & vbTab & "y" & vbTab & "z" & vbTab & "dxeDOF" & vbTab & "val" & vbTab & "dyeDOF" & vbTab & "val" & vbTab & "dzeDOF" & vbTab & "val" & vbTab & "rxeDOF" & vbTab & "val" & vbTab & "ryeDOF" & vbTab & "val" & vbTab & "rzeDOF val"
    Try
      ' An exception while listing or writing nodes is shown once and ends the node loop; the
      ' export goes on with whatever rows were already appended.
      For Each ExistingNode As RhinoObject In RBT_NodeDataClass.GetExistingRBTNodes(doc)
        If ExistingNode.ObjectType = ObjectType.Point Then
          Dim point_obj = TryCast(ExistingNode.Geometry, Rhino.Geometry.Point)
          If point_obj Is Nothing Then
            RhinoApp.WriteLine("Error while casting the object: " & ExistingNode.Id.ToString())
            Continue For
          End If

          ' Appends the node's .stw row and returns its ID as text for the position lookup used by
          ' beams.
          Dim NodeID = NodesGenerateTextOutput(ExistingNode, point_obj, Steel3TextOutput)
          Nodeslist.Add(NodeID)
        Else
          RhinoApp.WriteLine("Error: This object is not a valid Node: " & ExistingNode.Id.ToString())
        End If
      Next
    Catch ex As Exception
      MsgBox(ex.Message, vbExclamation, "Error GetExistingRBTNodes()")
    End Try


    ' Same leading empty entry as Nodeslist, so a beam's position here is 1-based and is what the
    ' [Blkd] blocks write.
    Dim BeamList As List(Of String) = New List(Of String) From {""}
    'Create the Beams
    Steel3TextOutput &= vbCrLf & vbCrLf & "[Beam]" & vbCrLf & "* Label" & vbTab & "1stNode" & vbTab & "2ndNode" & vbTab & "Theta" & vbTab & "Type" & vbTab & "1stRigidEnd" & vbTab & "2ndRigidEnd" & vbTab & "DebHinges rx" & vbTab & "ry" & vbTab & "rz" & vbTab & "FinHinges rx" & vbTab & "ry" & vbTab & "rz" & vbTab & "RefAxis" & vbTab & "OverStr" & vbTab & "Hole"
    Try
      For Each ExistingBeam As RhinoObject In RBT_BeamDataClass.GetExistingRBTBeams(doc)
        If ExistingBeam.ObjectType = ObjectType.Curve Then
          ' Node positions are resolved through Nodeslist, so all nodes must be added before any
          ' beam row is built.
          Dim BeamLabel = BeamsGenerateTextOutput(ExistingBeam, Nodeslist, Steel3TextOutput)
          BeamList.Add(BeamLabel)
        Else
          RhinoApp.WriteLine("Error: This object is not a valid Beam: " & ExistingBeam.Id.ToString())
        End If
      Next
    Catch ex As Exception
      MsgBox(ex.Message, vbExclamation, "Error GetExistingRBTBeams()")
    End Try

    'Add the sets
    Steel3TextOutput &= vbCrLf & vbCrLf

    ' If reading the sets fails, the list stays empty and neither set blocks nor model sets are
    ' written.
    Dim SetsList As List(Of String) = New List(Of String)
    Try
      SetsList = RBT_BeamDataClass.GetExistingRBTBeamSets(doc)
    Catch ex As Exception
      MsgBox(ex.Message, vbExclamation, "Error GetExistingRBTBeamSets()")
    End Try

    ' One [Blkd] block per set: the set name, then the position in BeamList of each member beam; a
    ' beam labelled 5 that was exported third is written as 3.
    For Each SetName As String In SetsList
      Steel3TextOutput &= "[Blkd]" & vbCrLf
      Steel3TextOutput &= SetName & vbCrLf
      For Each ExistingBeam As RhinoObject In RBT_BeamDataClass.GetExistingRBTBeams(doc)
        Dim rbtb As RBT_BeamDataClass = RBT_BeamDataClass.GetRBTBeamData(ExistingBeam)
        If rbtb.Sets.Contains(SetName) Then
          Steel3TextOutput &= BeamList.IndexOf(rbtb.Label.ToString()).ToString() & vbCrLf
        End If
      Next
    Next

    Steel3TextOutput &= vbCrLf & vbCrLf & vbCrLf

    'Add Materials
    Dim projectMaterials As projectMaterial()
    ' Materials are read from steelMaterials.xml in the directory reported by My.Application.Info;
    ' if nothing is read the command stops here, before the save dialog.
    projectMaterials = Steel4Tools.ReadMaterialsFile(IO.Path.Combine(My.Application.Info.DirectoryPath, "steelMaterials.xml"))
    If projectMaterials Is Nothing Then
      RhinoApp.WriteLine("RBT ERROR while reading the projectMaterials")
      RBT_EventManagement.SetSelectDeselectEventsStatus(True)
      Return Result.Failure
    End If

    'Add Properties
    Dim projectBeamProperties As New projectBeamProperties(New projectBeamPropertiesH() {New projectBeamPropertiesH(New projectBeamPropertiesHTop(0.1, 0.01), New projectBeamPropertiesHBottom(0.2, 0.01), 1, "#FF20B2AA", 1, 0.15, 0.01)})

    'Create the project
    Dim ModelName = ""
    ' Only the file name part is kept; an unsaved document gives an empty model name.
    If doc.Name IsNot Nothing Then ModelName = New FileInfo(doc.Name).Name
    Dim projectModel As New projectModelsModel(ModelName)

    'Add Nodes
    Dim RBTNodesObjects As List(Of RhinoObject) = New List(Of RhinoObject)
    Try
      ' Fetched again and reused for the .por numbering further down; a failure leaves the list
      ' empty, so both stages export no nodes.
      RBTNodesObjects = RBT_NodeDataClass.GetExistingRBTNodes(doc)
    Catch ex As Exception
      MsgBox(ex.Message, vbExclamation, "RBT ERROR - GetExistingRBTNodes()")
    End Try

    For Each RBTNodeObj As RhinoObject In RBTNodesObjects
      If RBTNodeObj.ObjectType = ObjectType.Point Then
        Dim point_obj = TryCast(RBTNodeObj.Geometry, Rhino.Geometry.Point)
        If point_obj Is Nothing Then
          RhinoApp.WriteLine("RBT ERROR - while casting the object: " & RBTNodeObj.Id.ToString())
          Continue For
        End If
        Dim RBTNodeData = RBT_NodeDataClass.GetRBTNodeData(RBTNodeObj)

        ' Points without node data are skipped without a message, here and in the .por pass.
        If RBTNodeData Is Nothing Then Continue For
        'add the new Node with its unique label
        Try
          ' Node and boundary conditions are added in separate Try blocks, so a failed boundary
          ' condition still leaves the node in the model.
          projectModel.AddNode(RBTNodeData.ID, Steel4Tools.ToSteelString(point_obj.Location, doc.ModelUnitSystem, -1), "")
        Catch ex As Exception
          MsgBox(ex.Message, vbExclamation, "RBT ERROR - model.AddNode()")
        End Try

        Try
          'Add the boundary condition to our structure model
          projectModel.AddBoundaryConditions(New Integer() {RBTNodeData.ID}, RBTNodeData.TranslationX, RBTNodeData.TranslationY, RBTNodeData.TranslationZ, RBTNodeData.RotationX, RBTNodeData.RotationY, RBTNodeData.RotationZ, RBTNodeData.TranslationXVal, RBTNodeData.TranslationYVal, RBTNodeData.TranslationZVal, RBTNodeData.RotationXVal, RBTNodeData.RotationYVal, RBTNodeData.RotationZVal, RBTNodeObj.Name)
        Catch ex As Exception
          MsgBox(ex.Message, vbExclamation, "RBT ERROR - model.AddBoundaryConditions()")
        End Try

      Else
        RhinoApp.WriteLine("RBT ERROR - This object is not a valid Node: " & RBTNodeObj.Id.ToString())
      End If

    Next

    'Add Beams
    Try
      For Each ExistingBeam As RhinoObject In RBT_BeamDataClass.GetExistingRBTBeams(doc)
        If ExistingBeam.ObjectType = ObjectType.Curve Then
          Dim rbtb As RBT_BeamDataClass = RBT_BeamDataClass.GetRBTBeamData(ExistingBeam)
          ' Beams reference nodes by their stored IDs here, unlike the .stw rows which use list
          ' positions; the local Z vector is formatted by ToSteelString with 15.
          projectModel.AddBeam(rbtb.Label, rbtb.Label1stNode, rbtb.Label2ndNode, 1, Steel4Tools.ToSteelString(rbtb.GetLocalVectorZ(), 15))
        Else
          RhinoApp.WriteLine("Error: This object is not a valid Beam: " & ExistingBeam.Id.ToString())
        End If
      Next
    Catch ex As Exception
      MsgBox(ex.Message, vbExclamation, "Error GetExistingRBTBeams()")
    End Try


    'Add the sets
    For Each SetName As String In SetsList
      ' Model sets hold beam labels, whereas the .stw [Blkd] blocks hold positions.
      Dim SetBeamLabels As New List(Of Integer)
      For Each ExistingBeam As RhinoObject In RBT_BeamDataClass.GetExistingRBTBeams(doc)
        Dim rbtb As RBT_BeamDataClass = RBT_BeamDataClass.GetRBTBeamData(ExistingBeam)
        If rbtb.Sets.Contains(SetName) Then
          SetBeamLabels.Add(rbtb.Label)
        End If
      Next
      projectModel.AddSet(SetBeamLabels.ToArray, SetName, "#FFDAA520", 1)
    Next

    ' Checked after nodes, beams and sets are added and before any file is chosen, so an invalid
    ' model stops every format, .stw and .por included.
    If Not projectModel.IsValid() Then
      MsgBox("The model must contain at least two nodes and one beam!", vbExclamation, "ERROR")
      RBT_EventManagement.SetSelectDeselectEventsStatus(True)
      Return Result.Failure
    End If

    Dim ProjectFileObject = New project(projectMaterials, projectBeamProperties, projectModel, 1, "Created with Rhino Beam Tools")

    'Create NODE coordinate for text output in RDM7
    Dim RDM7NodesList As List(Of String) = New List(Of String)
    ' Maps each node ID to its sequential .por number; Dictionary.Add throws on a repeated ID, and
    ' that exception reaches the outer Catch.
    Dim RDM7NodeIDDictionary As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
    Dim StartValue = 1
    ' Same filtering as the model pass, so nodes skipped there get no number here. Example: IDs 7,
    ' 12 and 30 in iteration order become 1, 2 and 3.
    For Each RBTNodeObj As RhinoObject In RBTNodesObjects
      If RBTNodeObj.ObjectType = ObjectType.Point Then
        Dim point_obj = TryCast(RBTNodeObj.Geometry, Rhino.Geometry.Point)
        If point_obj Is Nothing Then
          RhinoApp.WriteLine("RBT ERROR - while casting the object: " & RBTNodeObj.Id.ToString())
          Continue For
        End If
        Dim RBTNodeData = RBT_NodeDataClass.GetRBTNodeData(RBTNodeObj)
        If RBTNodeData Is Nothing Then Continue For

        RDM7NodesList.Add(RDM7_Point3DToNodeString(RBTNodeData.PointObj.PointGeometry.Location, StartValue, doc.ModelUnitSystem))
        RDM7NodeIDDictionary.Add(RBTNodeData.ID, StartValue)
        StartValue += 1
      Else
        RhinoApp.WriteLine("RBT ERROR - This object is not a valid Node: " & RBTNodeObj.Id.ToString())
      End If
    Next

    'Create BEAM coordinate for text output in RDM7
    Dim RDM7BeamList As List(Of String) = New List(Of String)
    ' Beams are numbered from 1 independently of nodes.
    StartValue = 1 'reinit the StartValue
    'Add Beams
    Try
      For Each ExistingBeam As RhinoObject In RBT_BeamDataClass.GetExistingRBTBeams(doc)
        If ExistingBeam.ObjectType = ObjectType.Curve Then
          Dim rbtb As RBT_BeamDataClass = RBT_BeamDataClass.GetRBTBeamData(ExistingBeam)
          ' Both end IDs go through the dictionary, so with the mapping above a beam from node 12
          ' to node 30 is written with ends 2 and 3; an end missing from the dictionary throws
          ' KeyNotFoundException, which ends the remaining beams through the Catch below. This
          ' line uses the local Y vector, where the model uses Z.
          RDM7BeamList.Add(RDM7_Point3DToBeamString(RDM7NodeIDDictionary(rbtb.Label1stNode), RDM7NodeIDDictionary(rbtb.Label2ndNode), rbtb.GetLocalVectorY(), StartValue, doc.ModelUnitSystem, rbtb.GetRDM7_BeamDoF(doc)))
          StartValue += 1
        Else
          RhinoApp.WriteLine("Error: This object is not a valid Beam: " & ExistingBeam.Id.ToString())
        End If
      Next
    Catch ex As Exception
      MsgBox(ex.Message, vbExclamation, "Error GetExistingRBTBeams()")
    End Try

    ' Display a dialog box to select/create program file.
    Dim DocName = "UnsavedDoc"
    ' Unsaved documents default to the user's Documents folder and the name UnsavedDoc.
    Dim DocPath As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments
    If doc.Path IsNot Nothing AndAlso Not String.IsNullOrEmpty(doc.Path) Then DocPath = New FileInfo(doc.Path).DirectoryName
    ' Only the lowercase ".3dm" text is removed from the file name.
    If doc.Name IsNot Nothing AndAlso Not String.IsNullOrEmpty(doc.Name) Then DocName = New FileInfo(doc.Name).Name.Replace(".3dm", "")

    Dim ProjectFilePath As String = IO.Path.Combine(DocPath, DocName & ".steel")
    ' The filter lists .steel, .stw, then .por; AddExtension adds the selected type's extension
    ' when the typed name has none.
    Dim SaveFileBoxDialog As New System.Windows.Forms.SaveFileDialog With {
        .DefaultExt = "steel",
        .FilterIndex = 0,
        .Filter = "Fichiers ""Steel4"" (*.steel)|*.steel|Fichiers ""Steel3"" (*.stw)|*.stw|Fichiers ""RDM6-RDM7"" (*.por)|*.por",
        .Title = "Select Save Path",
        .InitialDirectory = DocPath,
        .CheckFileExists = False,
        .AddExtension = True,
        .FileName = DocName,
        .CheckPathExists = True}
    ' Shown with the Rhino main window as owner so the dialog is modal to it.
    Dim SaveFileDialogResult As System.Windows.Forms.DialogResult = SaveFileBoxDialog.ShowDialog(SelteRenCommons_RH5.SelteRen.RhinoFunctions.RhinoMainWindowsRef)
    If SaveFileDialogResult = System.Windows.Forms.DialogResult.OK Then
      ProjectFilePath = SaveFileBoxDialog.FileName
    Else
      RhinoApp.WriteLine("Cancelled by user.")
      RBT_EventManagement.SetSelectDeselectEventsStatus(True)
      Return Result.Cancel
    End If

    'Save it
    If New FileInfo(ProjectFilePath).Extension.ToLower = ".steel" Then
      Try
        ' Nil attributes are removed together with their surrounding spaces before the XML is
        ' written as UTF-16.
        Dim XmlObjectSerialised As String = ProjectFileObject.Serialize(SelteRen_DotNetExtensions.SerializationType.Xml).Replace(" xsi:nil=""true"" ", " ")
        File.WriteAllText(ProjectFilePath, XmlObjectSerialised, System.Text.Encoding.Unicode)
        RhinoApp.WriteLine("Done.")
      Catch ex As Exception
        RhinoApp.WriteLine("Failed - {0}", ex.Message)
        RBT_EventManagement.SetSelectDeselectEventsStatus(True)
        Return Result.Failure
      End Try
    ElseIf New FileInfo(ProjectFilePath).Extension.ToLower = ".stw" Then
      ' .stw and .por are written as UTF-8 without a byte order mark, replacing any existing file.
      Dim encoding As New System.Text.UTF8Encoding(False)
      RhinoApp.WriteLine("Saving file as: {0}", ProjectFilePath)
      Try
        My.Computer.FileSystem.WriteAllText(ProjectFilePath, Steel3TextOutput, False, encoding)
        RhinoApp.WriteLine("Done.")
      Catch ex As Exception
        RhinoApp.WriteLine("Failed - {0}", ex.Message)
        RBT_EventManagement.SetSelectDeselectEventsStatus(True)
        Return Result.Failure
      End Try
    ElseIf New FileInfo(ProjectFilePath).Extension.ToLower = ".por" Then
      Dim encoding As New System.Text.UTF8Encoding(False)
      RhinoApp.WriteLine("Saving file as: {0}", ProjectFilePath)
      Try
        ' The chosen file name, without its directory, goes into the .por header.
        Dim rdm7TextOutputFinal As String = RDM7_TextOutput(New FileInfo(ProjectFilePath).Name, RDM7NodesList, RDM7BeamList)
        My.Computer.FileSystem.WriteAllText(ProjectFilePath, rdm7TextOutputFinal, False, encoding)
        RhinoApp.WriteLine("Done.")
      Catch ex As Exception
        RhinoApp.WriteLine("Failed - {0}", ex.Message)
        RBT_EventManagement.SetSelectDeselectEventsStatus(True)
        Return Result.Failure
      End Try
    Else
      ' Any other extension writes nothing and returns Result.Nothing.
      RBT_EventManagement.SetSelectDeselectEventsStatus(True)
      Return Result.Nothing
    End If
    'Start the External Software with the file

    System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo() With {.FileName = ProjectFilePath, .UseShellExecute = True})

    ' Reached only after a file was written; an error from opening the file goes to the Catch
    ' below, which switches events back on and rethrows.
    RBT_EventManagement.SetSelectDeselectEventsStatus(True)
    Return Result.Success
    Catch
      RBT_EventManagement.SetSelectDeselectEventsStatus(True)
      Throw
    End Try
  End Function



  ''' <summary>
  ''' Appends one .stw beam row to ResultToFill and returns the beam label for BeamList. Node
  ''' references are positions in ListNode, and an ID not in the list is written as -1.
  ''' </summary>
  Private Function BeamsGenerateTextOutput(BeamObject As Rhino.DocObjects.RhinoObject, ListNode As List(Of String), ByRef ResultToFill As String) As String

    Dim Beam_Data As RBT_BeamDataClass = RBT_BeamDataClass.GetRBTBeamData(BeamObject)
    Dim Result As String = Beam_Data.Label.ToString()
    'Nodes' label could change between the Rhino object described here (saved if set by the user) and the export number (1,2,3,4...)
    'to avoid huge set of label numbers (ex: in a large model which underwent several modifications with label<-->id changes
    'So, at the export time, we map the ID<-->Label conversions with the ListNode index
    Result &= InLineSep & ListNode.IndexOf(Beam_Data.Label1stNode.ToString())
    Result &= InLineSep & ListNode.IndexOf(Beam_Data.Label2ndNode.ToString())
    ' The angle uses the current culture's ToString, unlike node coordinates, whose commas are
    ' replaced.
    Result &= InLineSep & Beam_Data.Angle.ToString
    'Steel3: Type: 0 = No defined Beamtype, 1 = defined in the project file
    'SectionType	Loaded	DistributedLoadWidth	ResistiveStress
    Result &= vbTab & "0" 'type (if !=0, problem can occur in Steel source file)
    Result &= vbTab & "0"
    Result &= vbTab & "0" 'FirstRigidEndAbsolute
    Result &= vbTab & "0" '2ndRigidEndAbsolute
    Result &= vbTab & "0" 'Hinges1rx
    Result &= vbTab & "0" '1ry
    Result &= vbTab & "0" '1rz
    Result &= vbTab & "0" 'Hinges2rx
    Result &= vbTab & "0" '2ry
    Result &= vbTab & "0" '2rz
    Result &= vbTab & "0" 'RefAxis
    Result &= vbTab & "0" 'Overstrength
    Result &= vbTab & "0" 'Hole
    Result &= vbTab & "0"

    ' Each row is prefixed, not suffixed, by a line break, so the section header line needs no
    ' trailing break.
    ResultToFill &= vbCrLf & Result
    'renvoie la donnée a ajouter à la liste
    Return Beam_Data.Label.ToString()
  End Function

  ''' <summary>
  ''' Appends one .stw node row: ID, coordinates in model units without conversion, then each
  ''' degree-of-freedom flag followed by its value, in the order the [Node] header names them, and
  ''' returns the ID for Nodeslist.
  ''' </summary>
  Private Function NodesGenerateTextOutput(NodeObject As Rhino.DocObjects.RhinoObject, point_obj As Rhino.Geometry.Point, ByRef ResultToFill As String) As String
    Dim Node_Data As RBT_NodeDataClass = RBT_NodeDataClass.GetRBTNodeData(NodeObject)
    Dim Result As String = Node_Data.ID.ToString()
    ' Commas become periods so that comma-decimal cultures still give a period decimal separator.
    Result &= InLineSep & point_obj.Location.X.ToString().Replace(",", ".")
    Result &= InLineSep & point_obj.Location.Y.ToString().Replace(",", ".")
    Result &= InLineSep & point_obj.Location.Z.ToString().Replace(",", ".")
    Result &= InLineSep & Node_Data.TranslationX
    Result &= InLineSep & Node_Data.TranslationXVal
    Result &= InLineSep & Node_Data.TranslationY
    Result &= InLineSep & Node_Data.TranslationYVal
    Result &= InLineSep & Node_Data.TranslationZ
    Result &= InLineSep & Node_Data.TranslationZVal
    Result &= InLineSep & Node_Data.RotationX
    Result &= InLineSep & Node_Data.RotationXVal
    Result &= InLineSep & Node_Data.RotationY
    Result &= InLineSep & Node_Data.RotationYVal
    Result &= InLineSep & Node_Data.RotationZ
    Result &= InLineSep & Node_Data.RotationZVal

    ResultToFill &= vbCrLf & Result
    'renvoie la donnée a ajouter à la liste
    Return Node_Data.ID.ToString()
  End Function


  'This method return the beginning of a .STW file to save our RBT data into
  Function StartSteel3TextFilling(doc As RhinoDoc) As String
    'We want to generate the file's header stuff
    Dim res As String = "[SteelWin File]" & vbCrLf & " 2.0001 " & vbCrLf & vbCrLf & "test empty project" & vbCrLf & vbCrLf & " 1.33 " & vbTab & " 24.2 " & vbCrLf & vbCrLf &
        "[MATERIAL]" & vbCrLf & "*name" & vbTab & "Young Modulus" & vbTab & "Poisson" & vbTab & "alpha" & vbTab & "density" & vbTab & "Re" & vbCrLf & "Mild Steel" & vbTab & " 206000 " & vbTab & " 0.3 " & vbTab & " 12 " & vbTab & " 78.5 " & vbTab & " 235 " & vbCrLf & "Alu" & vbTab & " 70000 " & vbTab & " 0.33 " & vbTab & " 23.5 " & vbTab & " 27 " & vbTab & " 125 " & vbCrLf & vbCrLf &
        "[BEAMTYPE]" & vbCrLf & "*Name" & vbTab & "Material(index)" & vbTab & "SectionType" & vbTab & "Loaded" & vbTab & "LoadedWidth" & vbTab & "StressResults" & vbCrLf & "*Section Caracteristics" & vbCrLf & "*FlangeThickness(mm)" & vbTab & "Breadth(m)" & vbTab & "UppLength(m)" & vbTab & "Height(m)" & vbTab & "LowLength(m)" & vbCrLf &
        "*UppThickness(mm)" & vbTab & "Thickness(mm)" & vbTab & "LowThickness(mm)" & vbTab & "Continuous" & vbTab & "Nb" & vbTab & "CorrType" & vbCrLf & "*CrossSection Caracteristics" & vbCrLf & "*AX(cm2)" & vbTab & "AY" & vbTab & "AZ" & vbTab & "IX(dm4)" & vbTab & "IY" & vbTab & "IZ" & vbTab & "ex(m)" & vbTab & "ey" & vbTab & "sx(m*mm)" & vbTab & "sy" & vbTab & "SZ" & vbTab & "WX(dm3)" & vbTab & "WY upper" & vbTab & "low" & vbTab & "WZ upper" & vbTab & "low" & vbCrLf & vbCrLf & "[MODEL]" & vbCrLf
    ' After the fixed header, material and beam-type tables, the [MODEL] section opens with the
    ' document name as is, or UnsavedDoc when there is none.
    If String.IsNullOrEmpty(doc.Name) Then
      res &= "UnsavedDoc" & vbCrLf & vbCrLf & vbCrLf
    Else
      res &= doc.Name & vbCrLf & vbCrLf & vbCrLf
    End If
    Return res
  End Function


  ''' <summary>
  ''' Formats one .por node line: the number, then x, y and z converted to meters in E11 notation
  ''' with en-US culture, so 1500 in a millimeter model becomes 1.50000000000E+000. The index
  ''' parameter is a String, so the Integer counter passed in is converted implicitly.
  ''' </summary>
  Function RDM7_Point3DToNodeString(p As Rhino.Geometry.Point3d, index As String, ModelUnit As Rhino.UnitSystem) As String
    'This method convert a Rhino point entry to a RDM7 compatible string
    Dim res As String = "   {0}  {1}  {2}  {3}"
    Dim x = RhinoFunctions.ConvertToMeters(p.X, ModelUnit).ToString("E11", System.Globalization.CultureInfo.GetCultureInfo("en-US"))
    Dim y = RhinoFunctions.ConvertToMeters(p.Y, ModelUnit).ToString("E11", System.Globalization.CultureInfo.GetCultureInfo("en-US"))
    Dim z = RhinoFunctions.ConvertToMeters(p.Z, ModelUnit).ToString("E11", System.Globalization.CultureInfo.GetCultureInfo("en-US"))
    Return String.Format(res, index, x, y, z)
  End Function

  ''' <summary>
  ''' Formats one .por beam line: number, DoF text, the two node numbers, then the orientation
  ''' vector scaled by the same meter conversion in E11 notation; "NULL" is written when no DoF is
  ''' given, and the trailing 11 11 is constant.
  ''' </summary>
  Function RDM7_Point3DToBeamString(n1 As Integer, n2 As Integer, v As Rhino.Geometry.Vector3d, index As String, ModelUnit As Rhino.UnitSystem, Optional ByVal DoF As String = "NULL") As String
    'This method convert a Rhino Beam entry to a RDM7 compatible string
    'First nodePositon refers the Node number in RDM7
    Dim res As String = "   {0} {1}     {2}    {3} {4}  {5}  {6} 11 11"
    Dim x = RhinoFunctions.ConvertToMeters(v.X, ModelUnit).ToString("E11", System.Globalization.CultureInfo.GetCultureInfo("en-US"))
    Dim y = RhinoFunctions.ConvertToMeters(v.Y, ModelUnit).ToString("E11", System.Globalization.CultureInfo.GetCultureInfo("en-US"))
    Dim z = RhinoFunctions.ConvertToMeters(v.Z, ModelUnit).ToString("E11", System.Globalization.CultureInfo.GetCultureInfo("en-US"))
    Return String.Format(res, index, DoF, n1, n2, x, y, z)
  End Function

  ''' <summary>
  ''' Builds the whole .por file with String.Format: {0} file name, {1} to {3} day, month and year,
  ''' {4} to {6} hour, minute and second, {7} and {9} node and beam counts, {8} and {10} the joined
  ''' lines. Any literal brace added to the template must be doubled or Format throws.
  ''' </summary>
  Function RDM7_TextOutput(fileName As String, Nodes As List(Of String), Beams As List(Of String)) As String
    Dim formatPattern As String = "
   RDM - Ossatures
   Calcul des Structures par la Méthode des Éléments Finis

   Version  - 7.04 - 5 mars 2020

   Utilisateur : SelteRen

$debut du fichier
$version
7.04
$SI unites
$nom du fichier
{0}
$date
{1} / {2} / {3}
$heure
{4} / {5} / {6}
$ossature
spatiale
$noeuds ( {7} )
{8}
   0
$poutres ( {9} )
{10}
   0
$sections
11
TYPE QUELCONQUE
NOM *
DESIGNATION *
LOGO 0
AIRE  0.00000000000E+000
IYY  0.00000000000E+000
IZZ  0.00000000000E+000
alpha  0.00000000000E+000
WPY  0.00000000000E+000
WPZ  0.00000000000E+000
TORSION  0.00000000000E+000
KYY  1.0000000
KZZ  1.0000000
IWW  0.00000000000E+000
YCISAILLEMENT  0.00000000000E+000
ZCISAILLEMENT  0.00000000000E+000
BTY  0.00000000000E+000
BTZ  0.00000000000E+000
BTW  0.00000000000E+000
///
0
$materiaux
11
NOM Acier
MOD  2.100E+011
POI 0.3000
MAS 7800.00
DIL  1.3000E-005
LIM  2.500E+008
///
0
$gpesanteur
10.000
$modes propres
nombre 1
methode sous_espace
precision 1.00000E-002
decalage_spectral 0.00000E+000
////
$maillage
20
$fin du fichier"
    ' Date parts are not zero-padded, so the 5th is written as 5; Date.Now is read separately for
    ' each part.
    Return String.Format(formatPattern, fileName, Date.Now.Day, Date.Now.Month, Date.Now.Year, Date.Now.Hour, Date.Now.Minute, Date.Now.Second, Nodes.Count, String.Join(vbCrLf, Nodes), Beams.Count, String.Join(vbCrLf, Beams))
  End Function

End Class
End Namespace
