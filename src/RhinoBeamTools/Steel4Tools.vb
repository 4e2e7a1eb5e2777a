Imports System.IO
Imports System.Runtime.CompilerServices
Imports Rhino
Imports Rhino.Geometry
Imports SelteRenCommons_RH5.SelteRen.RhinoFunctions
Imports SelteRenCommons_License.SelteRen.SelteRen_DotNetExtensions

Namespace RhinoBeamTools
Module Steel4Tools

    ''' <summary>
    ''' Returns Nothing after a message box when the file does not exist, so callers must check for
    ''' Nothing.
    ''' </summary>
    Public Function ReadMaterialsFile(FilePath As String) As projectMaterial()
        If Not File.Exists(FilePath) Then
            MsgBox(String.Format("{0} is missing.", FilePath), MsgBoxStyle.Exclamation, "RBT ERROR")
            Return Nothing
        End If
        Return IO.File.ReadAllText(FilePath).Deserialize(Of projectMaterial())("Impossible to read the data", False, SerializationType.Xml)
    End Function


    ''' <summary>
    ''' read a 3D point coordinates in Steel4
    ''' </summary>
    ''' <param name="SteelString">string in the format x;y;z in meters</param>
    ''' <returns>Point3d or Unset point</returns>
    Public Function Point3DFromSteel4String(SteelString As String, ModelUnit As UnitSystem) As Point3d
        If String.IsNullOrWhiteSpace(SteelString) Then Return Point3d.Unset
        ' Exactly three semicolon-separated fields are required. Anything else returns
        ' Point3d.Unset.
        If SteelString.Split(";"c).Count <> 3 Then Return Point3d.Unset
        Dim cx As Double = Double.NaN
        ' TryParse uses the current culture, as ToSteelString does when writing. "1,5;0;0" reads
        ' as 1.5 only where the comma is the decimal separator.
        If Not Double.TryParse(SteelString.Split(";"c)(0), cx) Then Return Point3d.Unset
        cx = ConvertFromMeters(cx, ModelUnit)
        Dim cy As Double = Double.NaN
        If Not Double.TryParse(SteelString.Split(";"c)(1), cy) Then Return Point3d.Unset
        cy = ConvertFromMeters(cy, ModelUnit)
        Dim cz As Double = Double.NaN
        If Not Double.TryParse(SteelString.Split(";"c)(2), cz) Then Return Point3d.Unset
        cz = ConvertFromMeters(cz, ModelUnit)
        Return New Point3d(cx, cy, cz)
    End Function

    ''' <summary>
    ''' Get the string representing a location in Steel4 format
    ''' </summary>
    ''' <returns>the string of the location in the format:
    ''' x;y;z in meters
    ''' </returns>
    <Extension>
    Public Function ToSteelString(location As Point3d, ModelUnit As UnitSystem, Optional decimals As Integer = -1) As String
        ' Numbers are written with the current culture, so a string written under one culture may
        ' not read back under another.
        Dim DecimSeparator As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' -1 means no rounding.
        If decimals = -1 Then
            Return String.Format("{0};{1};{2}",
                             ConvertToMeters(location.X, ModelUnit).ToString(DecimSeparator),
                             ConvertToMeters(location.Y, ModelUnit).ToString(DecimSeparator),
                             ConvertToMeters(location.Z, ModelUnit).ToString(DecimSeparator))
        Else
            Return String.Format("{0};{1};{2}",
                             Math.Round(ConvertToMeters(location.X, ModelUnit), decimals).ToString(DecimSeparator),
                             Math.Round(ConvertToMeters(location.Y, ModelUnit), decimals).ToString(DecimSeparator),
                             Math.Round(ConvertToMeters(location.Z, ModelUnit), decimals).ToString(DecimSeparator))
        End If
    End Function


    ''' <summary>
    ''' Get the string representing a location in Steel4 format
    ''' </summary>
    ''' <returns>the string of the location in the format:
    ''' x;y;z in meters
    ''' </returns>
    <Extension>
    Public Function ToSteelString(Vector As Vector3d, Optional decimals As Byte = 15) As String
        ' Only the direction is written. The copy is scaled to length 1 and written as a point
        ' already in meters. A decimals value above 15 makes Math.Round throw.
        Dim u As New Vector3d(Vector)
        u.Unitize()
        Return New Point3d(u).ToSteelString(UnitSystem.Meters, decimals)
    End Function

End Module
End Namespace
