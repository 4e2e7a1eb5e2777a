' Rhino command that merges nodes lying closer together than a tolerance the user enters.
' Selection event handlers are off during the merge, and the merge result is returned as the
' command result.
Namespace RhinoBeamTools

<System.Runtime.InteropServices.Guid("7db8877c-5fc7-425e-b794-dd9125971a40")>
Public Class RBT_MergeNodes
    Inherits TomKodCommons_RH5.TomKod.TomKodCommand


    Public Overrides ReadOnly Property EnglishName() As String
        Get
            Return "RBT_MergeDuplicateNodes"
        End Get
    End Property

    Protected Overrides ReadOnly Property CommandContextHelpUrl As String
        Get
            Return "https://wiki.plugin-docs.example/doku.php?id=start:plugins:rhinobeamtools:rbt-usermanual#rbt_mergeduplicatenodes"
        End Get
    End Property

    Protected Overrides Function RunTkCommand(ByVal doc As Rhino.RhinoDoc, ByVal mode As Rhino.Commands.RunMode) As Rhino.Commands.Result

        ' Turning off Eventhandlers
        RBT_EventManagement.SetSelectDeselectEventsStatus(False)

        'Initializing tolerance
        Dim MyTolerance As Double = 0.001

        'Setting tolerance based on user input
        If Rhino.Input.RhinoGet.GetNumber("Tolerance", True, MyTolerance) <> Rhino.Commands.Result.Success Then MyTolerance = 0.001

        Dim returnedvalue As Rhino.Commands.Result = RBT_NodeDataClass.MergeOverlappedNodes(doc, MyTolerance)

        ' Turning on Eventhandlers
        RBT_EventManagement.SetSelectDeselectEventsStatus(True)

        Return returnedvalue
    End Function

End Class

End Namespace
