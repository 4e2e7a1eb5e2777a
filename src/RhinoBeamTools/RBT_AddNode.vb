Imports Rhino
Imports Rhino.DocObjects
Imports Rhino.Geometry

Namespace RhinoBeamTools
Module RBT_AddNode

    ''' <summary>
    ''' Adds a point on the nodes layer (created when missing) carrying NodeData, or new node data with
    ''' the next free label when NodeData is Nothing. Unless Quiet, the node is selected and shown on
    ''' the panel, as AddBeamObject does for beams.
    ''' </summary>
    Public Function AddNode(doc As RhinoDoc, Location As Point3d, Quiet As Boolean, NodeData As RBT_NodeDataClass) As RhinoObject
        Dim _NodeAttributes As ObjectAttributes = doc.CreateDefaultAttributes
        _NodeAttributes.LayerIndex = SelteRenCommons_RH5.SelteRen.RhinoFunctions.Index(RBT_NodeDataClass.GetNodeLayer(doc, True))
        Dim _Object As RhinoObject = doc.Objects.Find(doc.Objects.AddPoint(Location, _NodeAttributes))
        If NodeData Is Nothing Then NodeData = New RBT_NodeDataClass(doc)
        NodeData.WriteToObject(_Object)
        If Quiet = False Then
            _Object.Select(True, True, True, True, True, True)
            RBT_Specific.GetRbtPanel(doc, True).UpdatePanelFrom(New List(Of RhinoObject) From {_Object}, Nothing)
        End If
        doc.Views.Redraw()
        Return _Object
    End Function

End Module
End Namespace
