' Stand-in for the maker's commons library: the SelteRen .NET extensions (XML serialization of
' objects, and the contrast colour of a colour).
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization

Namespace SelteRenCommons_License.SelteRen

Public Module SelteRen_DotNetExtensions

    Public Enum SerializationType
        Xml
    End Enum

    ''' <summary>
    ''' obj as XML text, UTF-16 as written to a string.
    ''' </summary>
    <Extension>
    Public Function Serialize(Of T)(obj As T, type As SerializationType) As String
        Using writer As New IO.StringWriter()
            Call New XmlSerializer(GetType(T)).Serialize(writer, obj)
            Return writer.ToString()
        End Using
    End Function

    ''' <summary>
    ''' The object read from the XML text. When it cannot be read, errorMessage is shown in a
    ''' message box (unless silent) and Nothing is returned.
    ''' </summary>
    <Extension>
    Public Function Deserialize(Of T)(text As String, errorMessage As String, Optional silent As Boolean = False, Optional type As SerializationType = SerializationType.Xml) As T
        Try
            Using reader As New IO.StringReader(text)
                Return CType(New XmlSerializer(GetType(T)).Deserialize(reader), T)
            End Using
        Catch ex As Exception
            If Not silent Then MsgBox(errorMessage, MsgBoxStyle.Exclamation)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Black on a light colour, white on a dark one (by perceived brightness).
    ''' </summary>
    <Extension>
    Public Function GetContrastColor(c As System.Drawing.Color) As System.Drawing.Color
        Dim brightness As Double = (299.0 * c.R + 587.0 * c.G + 114.0 * c.B) / 1000.0
        Return If(brightness >= 128, System.Drawing.Color.Black, System.Drawing.Color.White)
    End Function

End Module

End Namespace
