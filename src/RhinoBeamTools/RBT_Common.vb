' Shared helpers for the beam tools. One reports whether the current selection includes any node
' or beam object that carries valid tool data. The other makes sure the "Beam Calculation" root
' layer and its "Nodes" and "Beams" child layers exist, and wraps that layer creation in a single
' undo record.
Imports Ext_BeamCalculation.RhinoBeamTools

Namespace RhinoBeamTools

Friend Module RBT_Common

    ''' <summary>
    ''' Only objects on the node layer and the beam layer are checked, and either layer may be
    ''' absent. The first selected object with valid data ends the search with True.
    ''' </summary>
    Function HasSelectedRBTItems(doc As Rhino.RhinoDoc) As Boolean

        ' Finding if there are RBT Elements user selected

        'Collecting the Nodes
        Dim MyNodeLayer = RBT_NodeDataClass.GetNodeLayer(doc, False)
        If MyNodeLayer IsNot Nothing Then
            ' IsSelected returns a selection level rather than a Boolean, so any value above zero
            ' counts as selected.
            For Each NodeObj As Rhino.DocObjects.RhinoObject In doc.Objects.FindByLayer(MyNodeLayer)

                ' If node is seleted and contains data
                If (NodeObj.IsSelected(False) > 0) And RBT_NodeDataClass.HasValidRBTNodeData(NodeObj) = True Then Return True

            Next
        End If

        'Collecting the Beams
        Dim MyBeamLayer = RBT_BeamDataClass.GetBeamLayer(doc, False)
        If MyBeamLayer IsNot Nothing Then
            For Each BeamObj As Rhino.DocObjects.RhinoObject In doc.Objects.FindByLayer(MyBeamLayer)

                ' If beam is seleted and contains data
                If (BeamObj.IsSelected(False) > 0) And RBT_BeamDataClass.HasValidRBTBeamData(BeamObj) = True Then Return True

            Next
        End If

        'Else
        Return False

    End Function

    ''' <summary>
    ''' Each layer is added only when its full path is not found, so repeated calls leave existing
    ''' layers untouched. The children become sub-layers by taking the root's Id as their
    ''' ParentLayerId.
    ''' </summary>
    Public Sub CreateRBTLayers(doc As Rhino.RhinoDoc)

        Dim CC_UndoRecord As UInteger = doc.BeginUndoRecord("CreateRBTLayers")
        Dim ParentLayerID As Guid

        Try
            ' "Beam Calculation" is the root layer.
            Dim ParentLayerIndex As Integer = TomKodCommons_RH5.TomKod.RhinoFunctions.FindByFullPath(doc.Layers, "Beam Calculation")
            ' FindByFullPath returns -1 when nothing matches. Layers.Add then returns the new
            ' index, so ParentLayerID is set on both paths.
            If ParentLayerIndex = -1 Then
                ParentLayerIndex = doc.Layers.Add("Beam Calculation", System.Drawing.Color.Black)
            End If
            ParentLayerID = doc.Layers(ParentLayerIndex).Id

            'Creating the NODES Section
            If TomKodCommons_RH5.TomKod.RhinoFunctions.FindByFullPath(doc.Layers, "Beam Calculation::Nodes") = -1 Then
                Dim layerNodes As New Rhino.DocObjects.Layer
                layerNodes.ParentLayerId = ParentLayerID
                layerNodes.Name = "Nodes"
                layerNodes.Color = System.Drawing.Color.CadetBlue
                doc.Layers.Add(layerNodes)

            End If

            'Creating the BEAMS Section
            If TomKodCommons_RH5.TomKod.RhinoFunctions.FindByFullPath(doc.Layers, "Beam Calculation::Beams") = -1 Then

                Dim layerBeams As New Rhino.DocObjects.Layer
                layerBeams.ParentLayerId = ParentLayerID
                layerBeams.Name = "Beams"
                layerBeams.Color = System.Drawing.Color.Coral
                doc.Layers.Add(layerBeams)

            End If


        Catch ex As Exception
            If CC_UndoRecord > 0 Then doc.EndUndoRecord(CC_UndoRecord)
            MsgBox("CreateRBTLayers() function malfunctionned" + vbNewLine + vbNewLine + ex.Message, MsgBoxStyle.Exclamation, "RBT_Error")
        End Try

        If CC_UndoRecord > 0 Then doc.EndUndoRecord(CC_UndoRecord)

    End Sub

End Module

End Namespace
