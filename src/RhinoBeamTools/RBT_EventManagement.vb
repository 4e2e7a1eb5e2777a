' Keeps the RBT panel in step with the document selection through Rhino's select, deselect and
' deselect-all events. SetSelectDeselectEventsStatus stores the chosen state in the settings and
' attaches or detaches the handlers. The handlers then refresh the panel from the selected nodes
' and beams, or clear it.
Imports System.Reflection
Imports Rhino.Commands
Imports Rhino.DocObjects
Imports Rhino.Geometry
Imports Rhino.Input
Imports Rhino.Input.Custom

Namespace RhinoBeamTools
Module RBT_EventManagement
    ''' <summary>
    ''' Adding and removing use the same method references, so a False call detaches what a True
    ''' call attached.
    ''' </summary>
    Public Sub SetSelectDeselectEventsStatus(ByVal EnabledStatus As Boolean)
        My.Settings.EventHandlerEnabledStatus = EnabledStatus
        If EnabledStatus Then
            AddHandler Rhino.RhinoDoc.SelectObjects, AddressOf OnSelectDeselectRhinoObjects
            AddHandler Rhino.RhinoDoc.DeselectObjects, AddressOf OnSelectDeselectRhinoObjects
            AddHandler Rhino.RhinoDoc.DeselectAllObjects, AddressOf OnDeselectAllRhinoObjects
        Else
            RemoveHandler Rhino.RhinoDoc.SelectObjects, AddressOf OnSelectDeselectRhinoObjects
            RemoveHandler Rhino.RhinoDoc.DeselectObjects, AddressOf OnSelectDeselectRhinoObjects
            RemoveHandler Rhino.RhinoDoc.DeselectAllObjects, AddressOf OnDeselectAllRhinoObjects
        End If
    End Sub

    Public Sub OnDeselectAllRhinoObjects(sender As Object, e As Rhino.DocObjects.RhinoDeselectAllObjectsEventArgs)
        ' The False argument is paired with a Nothing check, so nothing is updated when no panel
        ' is returned.
        Dim RBT_Window As RBT_Panel = RBT_Specific.GetRbtPanel(e.Document, False)
        If RBT_Window IsNot Nothing Then
            RBT_Window.UpdatePanelFrom(Nothing, Nothing)
        End If
    End Sub

    Public Sub OnSelectDeselectRhinoObjects(sender As Object, e As Rhino.DocObjects.RhinoObjectSelectionEventArgs)
        Dim ListRBTNodes As List(Of Rhino.DocObjects.RhinoObject) = RBT_NodeDataClass.GetSelectedRBTNodes(e.Document)
        Dim ListRBTBeams As List(Of Rhino.DocObjects.RhinoObject) = RBT_BeamDataClass.GetSelectedRBTBeams(e.Document)
        ' With RBT items selected, the panel is fetched with True and used without a Nothing
        ' check. Beam positions are then recomputed from the selected and all existing nodes and
        ' beams before the redraw.
        If RBT_Common.HasSelectedRBTItems(e.Document) Then
            RBT_Specific.GetRbtPanel(e.Document, True).UpdatePanelFrom(ListRBTNodes, ListRBTBeams)
            RBT_BeamDataClass.UpdateBeamsPositions(e.Document, ListRBTBeams, ListRBTNodes, RBT_BeamDataClass.GetExistingRBTBeams(e.Document), RBT_NodeDataClass.GetExistingRBTNodes(e.Document), 50)
            e.Document.Views.Redraw()
        Else
            Dim RBT_Window As RBT_Panel = RBT_Specific.GetRbtPanel(e.Document, False)
            If RBT_Window IsNot Nothing Then
                RBT_Window.UpdatePanelFrom(Nothing, Nothing)
            End If
        End If
    End Sub
End Module
End Namespace
