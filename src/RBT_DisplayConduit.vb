' Draws the plug-in's overlay after Rhino draws the scene objects: a coloured text dot beside each
' valid node and, for each beam, an optional shaded preview and purple local axis arrows. Each
' part is switched by its own user setting, and all of it is drawn in front of model geometry.
' Dots are placed in screen pixels, and axis lengths are rescaled every frame so they keep a
' constant size on screen.
Imports Rhino
Imports Rhino.Display
Imports Rhino.Geometry
Imports System.Drawing
Imports SelteRenCommons_RH5.SelteRen

Public Class RBT_DisplayConduit
    Inherits Display.DisplayConduit

    ''' <summary>
    ''' Holds one node annotation: its world and client positions, the text dot, and fill and border
    ''' colours. Drawing reads only the client position, the text and the fill colour.
    ''' </summary>
    Public Structure AnnotationInfo
        Dim Location As Point3d
        Dim ClientLocation As Point2d
        Dim TextDot As TextDot
        Dim DisplayColor As Color
        Dim BorderColor As Color
    End Structure

    Private ReadOnly Property RBT As RhinoBeamTools.RhinoBeamToolsPlugIn
        Get
            Return RhinoBeamTools.RhinoBeamToolsPlugIn.Instance
        End Get
    End Property

    Protected Overrides Sub PostDrawObjects(e As DrawEventArgs)
        'Object.ReferenceEquals - check if object is already loaded
        If Object.ReferenceEquals(RBT, Nothing) Then Return

        ' This depth mode stays in force for the rest of this frame's drawing, so geometry cannot
        ' hide the dots and arrows below.
        e.Display.DepthMode = DepthMode.AlwaysInFront

        If Not Object.ReferenceEquals(e.RhinoDoc, Nothing) Then
            'Nodes annotation
            If My.Settings.ShowAnnotation Then
                Dim Annotations As New List(Of AnnotationInfo)
                For Each rdo As DocObjects.RhinoObject In RhinoBeamTools.RBT_NodeDataClass.GetExistingRBTNodes(e.RhinoDoc)
                    Dim rbtNodeDataClass As RhinoBeamTools.RBT_NodeDataClass = RhinoBeamTools.RBT_NodeDataClass.GetRBTNodeData(rdo)
                    If RhinoBeamTools.RBT_NodeDataClass.HasValidRBTNodeData(rdo) Then
                        ' Projects the node to client pixels and shifts it along the client Y axis
                        ' by AnnotationOffset, so the dot sits beside the point rather than on top
                        ' of it.
                        Dim sPt As Point2d = New Point2d(e.Viewport.WorldToClient(rbtNodeDataClass.PointObj.PointGeometry.Location).X, e.Viewport.WorldToClient(rbtNodeDataClass.PointObj.PointGeometry.Location).Y + My.Settings.AnnotationOffset)
                        ' The client point becomes a line through the view frustum, and its far
                        ' end is the world point stored with the dot.
                        Dim WorldLine As Line = e.Viewport.ClientToWorld(sPt)
                        Dim Wpt As Point3d = WorldLine.To
                        Dim text As TextDot = New TextDot(rbtNodeDataClass.ToString(My.Settings.ShowNodesLabels, My.Settings.ShowNodesConstraints), Wpt) With {.FontHeight = My.Settings.AnnotationHeight, .FontFace = "Arial"}
                        Dim AnInf As AnnotationInfo = New AnnotationInfo
                        AnInf.BorderColor = Color.Black
                        AnInf.DisplayColor = rbtNodeDataClass.AnnotationColor
                        AnInf.TextDot = text
                        AnInf.Location = Wpt
                        AnInf.ClientLocation = sPt
                        Annotations.Add(AnInf)
                        If Not String.IsNullOrWhiteSpace(AnInf.TextDot.Text) Then
                            ' Transparency is switched off only for this dot so that it draws
                            ' opaque, and the previous setting is then restored for the rest of
                            ' the frame.
                            Dim transparencyDisabled As Boolean = e.Display.DisplayPipelineAttributes.DisableTransparency
                            e.Display.DisplayPipelineAttributes.DisableTransparency = True
                            DrawDot(e, AnInf)
                            e.Display.DisplayPipelineAttributes.DisableTransparency = transparencyDisabled
                        End If
                    End If
                Next
            End If

            For Each rdo As DocObjects.RhinoObject In RhinoBeamTools.RBT_BeamDataClass.GetExistingRBTBeams(e.RhinoDoc)
                Dim BeamData As RhinoBeamTools.RBT_BeamDataClass = RhinoBeamTools.RBT_BeamDataClass.GetRBTBeamData(rdo)
                Dim viewScale As Double = 1
                ' viewScale becomes the number of pixels per world unit at the axes origin, so
                ' dividing a pixel count by it gives a world length. For example, at 4 pixels per
                ' unit, 20 / 4 = 5 units draws an arrow 20 pixels long.
                e.Viewport.GetWorldToScreenScale(BeamData.LocalAxesOrigin, viewScale)
                If My.Settings.ShowPreview Then
                    For Each b As Brep In BeamData.GetPreviewIPNBreps(0.2, 0.25, 0.1, e.RhinoDoc.ModelUnitSystem)
                        e.Display.DrawBrepShaded(b, New Display.DisplayMaterial(Color.FromArgb(70, 160, 168), 0.65))
                    Next
                End If
                If My.Settings.ShowLocalAxis Then
                    e.Display.DrawLineArrow(BeamData.GetXAxis(20 / viewScale), Color.Purple, 1, 3 / viewScale)
                    e.Display.DrawLineArrow(BeamData.GetYAxis(20 / viewScale), Color.Purple, 1, 3 / viewScale)
                    e.Display.DrawLineArrow(BeamData.GetZAxis(20 / viewScale), Color.Purple, 1, 3 / viewScale)
                    ' The labels use a 30-pixel length, so they sit 10 pixels beyond the 20-pixel
                    ' arrow tips.
                    e.Display.Draw2dText("X", Color.Purple, BeamData.GetXAxis(30 / viewScale).To, True, 9)
                    e.Display.Draw2dText("Y", Color.Purple, BeamData.GetYAxis(30 / viewScale).To, True, 9)
                    e.Display.Draw2dText("Z", Color.Purple, BeamData.GetZAxis(30 / viewScale).To, True, 9)
                End If
            Next

        End If

    End Sub

End Class
