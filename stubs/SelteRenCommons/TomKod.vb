' Stand-in for the maker's commons library: the TomKod command bases (licence checked before
' every command, and the licence command) and the TomKod layer helpers.
Imports Rhino.Commands
Imports SelteRenCommons_License.SelteRen

Namespace TomKodCommons_RH5.TomKod

''' <summary>
''' A command that runs only behind the licence check; the command's own work is RunTkCommand.
''' </summary>
Public MustInherit Class TomKodCommand
    Inherits Rhino.Commands.Command

    Protected Overrides Function RunCommand(doc As Rhino.RhinoDoc, mode As RunMode) As Result
        If Not LicenceServer.Check(Nothing) Then
            Rhino.RhinoApp.WriteLine("{0}: {1} The command is refused.", EnglishName, LicenceServer.Refusal)
            Return Result.Failure
        End If
        Return RunTkCommand(doc, mode)
    End Function

    Protected MustOverride Function RunTkCommand(doc As Rhino.RhinoDoc, mode As RunMode) As Result

End Class

''' <summary>
''' The licence command: asks for a key and sends it to the licence server.
''' </summary>
Public MustInherit Class TomKod_Command_Template_License
    Inherits Rhino.Commands.Command

    Protected Overrides Function RunCommand(doc As Rhino.RhinoDoc, mode As RunMode) As Result
        Dim key As String = ""
        If Rhino.Input.RhinoGet.GetString("LicenceKey", False, key) <> Result.Success Then Return Result.Cancel
        If LicenceServer.Check(key) Then Return Result.Success
        Rhino.RhinoApp.WriteLine(LicenceServer.Refusal)
        Return Result.Failure
    End Function

End Class

Public Module RhinoFunctions

    Public Function FindByFullPath(layers As Rhino.DocObjects.Tables.LayerTable, path As String, Optional notFound As Integer = -1) As Integer
        Return SelteRenCommons_RH5.SelteRen.RhinoFunctions.FindByFullPath(layers, path, notFound)
    End Function

    Public Function Index(layer As Rhino.DocObjects.Layer) As Integer
        Return SelteRenCommons_RH5.SelteRen.RhinoFunctions.Index(layer)
    End Function

End Module

End Namespace
