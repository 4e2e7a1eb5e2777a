' Provides helpers shared by commands and the display conduit: finding the plug-in's panel and
' drawing a node annotation as a screen-space dot.
Imports Rhino
Imports Rhino.Commands
Imports Rhino.DocObjects
Imports Rhino.Geometry
Imports Rhino.UI
Imports SelteRenCommons_License.SelteRen
Module RBT_Specific

    Public Function GetRbtPanel(doc As RhinoDoc, Optional MustOpenPanel As Boolean = True) As RhinoBeamTools.RBT_Panel
        Dim panelType As Type = GetType(RhinoBeamTools.RBT_Panel)
        If MustOpenPanel Then Panels.OpenPanel(panelType.GUID)
        ' If no panel of this type is found, the user is alerted but Nothing is still returned, so
        ' callers must handle it.
        Dim rbtPanel As RhinoBeamTools.RBT_Panel = TryCast(Panels.GetPanel(panelType.GUID), RhinoBeamTools.RBT_Panel)
        If rbtPanel Is Nothing Then MsgBox("RhinoBeamTool panel could not be found", vbCritical, "Error")
        Return rbtPanel
    End Function

    Public Sub DrawDot(e As Display.DrawEventArgs, AnInf As RBT_DisplayConduit.AnnotationInfo)
        ' Draws at the stored client pixel position, not the world point, and takes the text
        ' colour from GetContrastColor of the fill colour.
        e.Display.DrawDot(CInt(AnInf.ClientLocation.X), CInt(AnInf.ClientLocation.Y), AnInf.TextDot.Text, AnInf.DisplayColor, AnInf.DisplayColor.GetContrastColor)
    End Sub

End Module
