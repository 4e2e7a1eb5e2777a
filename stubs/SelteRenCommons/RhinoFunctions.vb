' Stand-in for the maker's commons library: the SelteRen helpers for the host (layers by full
' path, unit conversions, user data lookup, the host's main window).
Imports Rhino
Imports Rhino.DocObjects

Namespace SelteRenCommons_RH5.SelteRen

Public Module RhinoFunctions

    ''' <summary>
    ''' Index of the layer whose full path ("Parent::Child") is path, else notFound.
    ''' </summary>
    Public Function FindByFullPath(layers As Tables.LayerTable, path As String, Optional notFound As Integer = -1) As Integer
        For Each layer As Layer In layers
            If layer.FullPath = path Then Return layer.Index
        Next
        Return notFound
    End Function

    Public Function Index(layer As Layer) As Integer
        Return layer.Index
    End Function

    Public Function ConvertFromMeters(value As Double, unit As UnitSystem) As Double
        Return value / MetersPerUnit(unit)
    End Function

    Public Function ConvertToMeters(value As Double, unit As UnitSystem) As Double
        Return value * MetersPerUnit(unit)
    End Function

    ''' <summary>
    ''' Length of one unit in meters; a document with no unit system is taken as in meters.
    ''' </summary>
    Private Function MetersPerUnit(unit As UnitSystem) As Double
        Select Case unit
            Case UnitSystem.None, UnitSystem.Meters : Return 1
            Case UnitSystem.Millimeters : Return 0.001
            Case UnitSystem.Centimeters : Return 0.01
            Case UnitSystem.Kilometers : Return 1000
            Case UnitSystem.Inches : Return 0.0254
            Case UnitSystem.Feet : Return 0.3048
            Case Else : Throw New NotSupportedException("Unit system " & unit.ToString & " is not supported.")
        End Select
    End Function

    Public Function ContainsDataType(list As Custom.UserDataList, type As Type) As Boolean
        Return list.Find(type) IsNot Nothing
    End Function

    ''' <summary>
    ''' The host's main window, to own dialogs; Nothing when there is none.
    ''' </summary>
    Public Function RhinoMainWindowsRef() As System.Windows.Forms.IWin32Window
        Return RhinoApp.MainApplicationWindow
    End Function

End Module

End Namespace
