Imports Rhino.PlugIns

Namespace RhinoBeamTools
''' <summary>
''' The plug-in the host loads. OnLoad joins the parts: the panel, the overlay and the selection
''' handlers.
''' </summary>
Public Class RhinoBeamToolsPlugIn
    Inherits PlugIn

    Public Shared Property Instance As RhinoBeamToolsPlugIn

    Public Property DisplayConduit As RBT_DisplayConduit

    Public Sub New()
        Instance = Me
    End Sub

    Protected Overrides Function OnLoad(ByRef errorMessage As String) As LoadReturnCode
        Rhino.UI.Panels.RegisterPanel(Me, GetType(RBT_Panel), "RhinoBeamTools", Nothing)
        DisplayConduit = New RBT_DisplayConduit()
        RBT_Display.DrawOverlay()
        RBT_EventManagement.SetSelectDeselectEventsStatus(True)
        Return LoadReturnCode.Success
    End Function

End Class
End Namespace
