' Rhino command that flips the ShowAnnotation setting, prints its new state, redraws the views and
' refreshes the panel's display tab. Calling it twice restores the original state.
Namespace RhinoBeamTools

<System.Runtime.InteropServices.Guid("f5f0fec0-01b9-4285-9f87-9e84215bac49")>
Public Class RBT_ShowAnnotations
    Inherits TomKodCommons_RH5.TomKod.TomKodCommand


    Public Overrides ReadOnly Property EnglishName() As String
        Get
            Return "RBT_ShowAnnotations"
        End Get
    End Property

    Protected Overrides ReadOnly Property CommandContextHelpUrl As String
        Get
            Return "https://wiki.plugin-docs.example/doku.php?id=start:plugins:rhinobeamtools:rbt-usermanual#rbt_showannotations"
        End Get
    End Property

    Protected Overrides Function RunTkCommand(ByVal doc As Rhino.RhinoDoc, ByVal mode As Rhino.Commands.RunMode) As Rhino.Commands.Result

        With My.Settings

            .ShowAnnotation = Not .ShowAnnotation

            ' The message reflects the value just toggled, not the previous one.
            If .ShowAnnotation Then
                Rhino.RhinoApp.WriteLine("RBT annotations enabled.")
            Else
                Rhino.RhinoApp.WriteLine("RBT annotations disabled.")
            End If

            doc.Views.Redraw()

            ' Refreshing the display tab on the panel in case it is active
            RBT_Specific.GetRbtPanel(doc, True).RefreshDisplayTab()

        End With

        Return Rhino.Commands.Result.Success

    End Function

End Class

End Namespace
