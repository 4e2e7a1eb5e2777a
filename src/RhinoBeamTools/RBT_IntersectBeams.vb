Namespace RhinoBeamTools


<System.Runtime.InteropServices.Guid("ec657279-3cc2-4d14-aa2b-a395b9e51063")>
Public Class RBT_IntersectBeams
    Inherits TomKodCommons_RH5.TomKod.TomKodCommand

    Public Overrides ReadOnly Property EnglishName() As String
        Get
            Return "RBT_IntersectBeams"
        End Get
    End Property

    Protected Overrides ReadOnly Property CommandContextHelpUrl As String
        Get
            Return "https://wiki.plugin-docs.example/doku.php?id=start:plugins:rhinobeamtools:rbt-usermanual#rbt_intersectbeams"
        End Get
    End Property

    ''' <summary>
    ''' Events stay off while the solver works on the beams. The 0.001 tolerance is fixed, and no
    ''' prompt is shown.
    ''' </summary>
    Protected Overrides Function RunTkCommand(ByVal doc As Rhino.RhinoDoc, ByVal mode As Rhino.Commands.RunMode) As Rhino.Commands.Result

        ' Turning off Eventhandlers
        RBT_EventManagement.SetSelectDeselectEventsStatus(False)

        RBT_BeamIntersectionSolver.CheckIntersectBeams(doc, 0.001)

        ' Turning on Eventhandlers
        RBT_EventManagement.SetSelectDeselectEventsStatus(True)

        Return Rhino.Commands.Result.Success
    End Function

End Class


End Namespace
