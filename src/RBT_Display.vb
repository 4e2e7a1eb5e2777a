' Switches the plug-in's shared display conduit on or off and redraws the document's views so the
' change shows at once.
Imports Rhino
Imports Rhino.Commands

Public Class RBT_Display

    Public Shared Function DrawOverlay(Optional doc As RhinoDoc = Nothing) As Result
        RhinoBeamTools.RhinoBeamToolsPlugIn.Instance.DisplayConduit.Enabled = True
        ' With no document passed the conduit is still enabled, but the views only pick it up on
        ' their next redraw.
        doc?.Views.Redraw()
        Return Result.Success
    End Function

    Public Shared Function StopDrawingOverlay(doc As RhinoDoc) As Result
        RhinoBeamTools.RhinoBeamToolsPlugIn.Instance.DisplayConduit.Enabled = False
        doc.Views.Redraw()
        Return Result.Success
    End Function

End Class
