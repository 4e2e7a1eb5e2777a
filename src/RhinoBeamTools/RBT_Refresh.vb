' Rhino command that merges overlapping nodes at 0.001, runs beam error detection, updates every
' beam position with 2000, and redraws, in that order. It returns Success whatever those calls
' report.
Namespace RhinoBeamTools

<System.Runtime.InteropServices.Guid("5933d46c-743e-4e4b-a8a2-ad2d26124dee")>
Public Class RBT_Refresh
    Inherits TomKodCommons_RH5.TomKod.TomKodCommand


    Public Overrides ReadOnly Property EnglishName() As String
        Get
            Return "RBT_Refresh"
        End Get
    End Property

    Protected Overrides ReadOnly Property CommandContextHelpUrl As String
        Get
            Return "https://wiki.plugin-docs.example/doku.php?id=start:plugins:rhinobeamtools:rbt-usermanual#rbt_refresh"
        End Get
    End Property

    Protected Overrides Function RunTkCommand(ByVal doc As Rhino.RhinoDoc, ByVal mode As Rhino.Commands.RunMode) As Rhino.Commands.Result

        ' doc is the active Rhino Document

        RBT_NodeDataClass.MergeOverlappedNodes(doc, 0.001)
        RBT_BeamDataClass.DetectBeamsErrors(doc)
        RBT_BeamDataClass.UpdateEveryBeamPositions(doc, 2000)
        doc.Views.Redraw()

        Return Rhino.Commands.Result.Success

    End Function

End Class

End Namespace
