' Stand-in for the CAD host's SDK (RhinoCommon): the archive classes user data write themselves
' with, and the host's saving and opening of a document file (layers, objects with geometry,
' attributes and user data; user data found again by their class's Guid attribute).
Imports System.IO
Imports System.Runtime.InteropServices
Imports Rhino.Geometry
Imports Rhino.DocObjects
Imports Rhino.DocObjects.Custom

Namespace Rhino.Collections

    Public Class ArchivableDictionary
        Inherits Dictionary(Of String, Object)

        Public Sub New()
        End Sub

        Public Sub New(version As Integer, name As String)
            Me.Version = version
            Me.Name = name
        End Sub

        Public Property Version As Integer
        Public Property Name As String

        Public Overloads Sub [Set](key As String, value As Object)
            Me(key) = value
        End Sub
    End Class

End Namespace

Namespace Rhino.FileIO

    Public Class BinaryArchiveWriter
        Friend ReadOnly Writer As BinaryWriter
        Friend Sub New(writer As BinaryWriter)
            Me.Writer = writer
        End Sub

        ''' <summary>
        ''' Only Integer, Short, Double and Boolean values are written with their own type. Every
        ''' other value goes through CStr and comes back from ReadDictionary as a String, whereas
        ''' RhinoCommon's archive keeps many more types as themselves, such as Guid and Point3d.
        ''' </summary>
        Public Sub WriteDictionary(dictionary As Collections.ArchivableDictionary)
            Writer.Write(dictionary.Version)
            Writer.Write(If(dictionary.Name, ""))
            Writer.Write(dictionary.Count)
            For Each entry In dictionary
                Writer.Write(entry.Key)
                Select Case True
                    Case TypeOf entry.Value Is Integer : Writer.Write("I"c) : Writer.Write(CInt(entry.Value))
                    Case TypeOf entry.Value Is Short : Writer.Write("S"c) : Writer.Write(CShort(entry.Value))
                    Case TypeOf entry.Value Is Double : Writer.Write("D"c) : Writer.Write(CDbl(entry.Value))
                    Case TypeOf entry.Value Is Boolean : Writer.Write("B"c) : Writer.Write(CBool(entry.Value))
                    Case Else : Writer.Write("T"c) : Writer.Write(CStr(entry.Value))
                End Select
            Next
        End Sub
    End Class

    Public Class BinaryArchiveReader
        Friend ReadOnly Reader As BinaryReader
        Friend Sub New(reader As BinaryReader)
            Me.Reader = reader
        End Sub

        Public Function ReadDictionary() As Collections.ArchivableDictionary
            Dim dictionary As New Collections.ArchivableDictionary(Reader.ReadInt32(), Reader.ReadString())
            For i = 1 To Reader.ReadInt32()
                Dim key = Reader.ReadString()
                Select Case Reader.ReadChar()
                    Case "I"c : dictionary(key) = Reader.ReadInt32()
                    Case "S"c : dictionary(key) = Reader.ReadInt16()
                    Case "D"c : dictionary(key) = Reader.ReadDouble()
                    Case "B"c : dictionary(key) = Reader.ReadBoolean()
                    Case Else : dictionary(key) = Reader.ReadString()
                End Select
            Next
            Return dictionary
        End Function
    End Class

End Namespace

Namespace Rhino

    Partial Public Class RhinoDoc

        ''' <summary>Writes the document file: layers, then each object with its user data.</summary>
        Public Function SaveAs(path As String) As Boolean
            ' This writes its own binary layout headed by the text RBTDOC1, not a 3dm file as
            ' RhinoCommon does. It returns True whenever it finishes, and a failed write throws
            ' instead of giving False.
            Using w As New BinaryWriter(File.Create(path))
                w.Write("RBTDOC1")
                w.Write(CInt(ModelUnitSystem))
                w.Write(Layers.ActiveCount)
                For Each l In Layers
                    w.Write(l.Id.ToString()) : w.Write(l.Name) : w.Write(l.ParentLayerId.ToString()) : w.Write(l.Color.ToArgb())
                Next
                Dim objects = Me.Objects.ToList()
                w.Write(objects.Count)
                For Each o In objects
                    WriteGeometry(w, o.Geometry)
                    Dim a = o.Attributes
                    w.Write(a.LayerIndex) : w.Write(If(a.Name, "")) : w.Write(CInt(a.ColorSource)) : w.Write(a.ObjectColor.ToArgb()) : w.Write(CInt(a.ObjectDecoration))
                    Dim written = a.UserData.Where(Function(u) u.ShouldWrite).ToList()
                    w.Write(written.Count)
                    For Each u In written
                        ' Each entry is its class Guid and a length-prefixed block the data wrote itself.
                        Using block As New MemoryStream
                            u.WriteTo(New FileIO.BinaryArchiveWriter(New BinaryWriter(block)))
                            w.Write(u.GetType().GUID.ToString())
                            w.Write(CInt(block.Length))
                            w.Write(block.ToArray())
                        End Using
                    Next
                Next
            End Using
            Me.Path = System.IO.Path.GetFullPath(path)
            Name = System.IO.Path.GetFileName(path)
            Return True
        End Function

        ''' <summary>Reads a document file into a new document, which is the active one while its data is created.</summary>
        Public Shared Function Open(path As String) As RhinoDoc
            Dim doc = Create()
            doc.Path = System.IO.Path.GetFullPath(path)
            doc.Name = System.IO.Path.GetFileName(path)
            Using r As New BinaryReader(File.OpenRead(path))
                If r.ReadString() <> "RBTDOC1" Then Throw New InvalidDataException(path & " is not a document file")
                doc.ModelUnitSystem = CType(r.ReadInt32(), UnitSystem)
                Dim layerCount = r.ReadInt32()
                For i = 0 To layerCount - 1
                    Dim l As New Layer With {.Id = Guid.Parse(r.ReadString()), .Name = r.ReadString(), .ParentLayerId = Guid.Parse(r.ReadString()), .Color = Drawing.Color.FromArgb(r.ReadInt32())}
                    ' Only the Id of the first stored layer is applied, to the document's existing
                    ' layer 0. Its name, parent and colour are not restored, as RhinoCommon would
                    ' restore them when opening a file.
                    If i = 0 Then doc.Layers(0).Id = l.Id Else doc.Layers.Add(l)
                Next
                For i = 1 To r.ReadInt32()
                    Dim geometry = ReadGeometry(r)
                    Dim a As New ObjectAttributes With {.LayerIndex = r.ReadInt32(), .Name = r.ReadString(), .ColorSource = CType(r.ReadInt32(), ObjectColorSource), .ObjectColor = Drawing.Color.FromArgb(r.ReadInt32()), .ObjectDecoration = CType(r.ReadInt32(), ObjectDecoration)}
                    For j = 1 To r.ReadInt32()
                        Dim typeId = Guid.Parse(r.ReadString())
                        Dim block = r.ReadBytes(r.ReadInt32())
                        Dim dataType = FindUserDataType(typeId)
                        If dataType Is Nothing Then Continue For
                        Dim data = DirectCast(Activator.CreateInstance(dataType), UserData)
                        If data.ReadFrom(New FileIO.BinaryArchiveReader(New BinaryReader(New MemoryStream(block)))) Then a.UserData.Add(data)
                    Next
                    doc.Objects.AddObject(geometry, a)
                Next
            End Using
            Return doc
        End Function

        Private Shared Function FindUserDataType(typeId As Guid) As Type
            For Each assembly In AppDomain.CurrentDomain.GetAssemblies()
                Dim types As Type()
                Try
                    types = assembly.GetTypes()
                Catch ex As Reflection.ReflectionTypeLoadException
                    types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
                End Try
                For Each t In types
                    If GetType(UserData).IsAssignableFrom(t) AndAlso Not t.IsAbstract AndAlso t.IsDefined(GetType(GuidAttribute), False) AndAlso t.GUID = typeId Then Return t
                Next
            Next
            Return Nothing
        End Function

        Private Shared Sub WriteGeometry(w As BinaryWriter, g As GeometryBase)
            Select Case True
                Case TypeOf g Is Point
                    w.Write("Point") : WritePoint(w, DirectCast(g, Point).Location)
                Case TypeOf g Is LineCurve
                    Dim l = DirectCast(g, LineCurve).Line
                    w.Write("Line") : WritePoint(w, l.From) : WritePoint(w, l.To)
                Case TypeOf g Is ArcCurve
                    Dim a = DirectCast(g, ArcCurve).Arc
                    w.Write("Arc") : WritePoint(w, a.Plane.Origin) : WritePoint(w, New Point3d(a.Plane.XAxis)) : WritePoint(w, New Point3d(a.Plane.YAxis)) : w.Write(a.Radius) : w.Write(a.Angle)
                Case TypeOf g Is PolyCurve
                    Dim c = DirectCast(g, PolyCurve)
                    w.Write("PolyCurve") : w.Write(c.SegmentCount)
                    For i = 0 To c.SegmentCount - 1
                        WriteGeometry(w, c.SegmentCurve(i))
                    Next
                Case TypeOf g Is Curve
                    Dim polyline As Polyline = Nothing
                    DirectCast(g, Curve).TryGetPolyline(polyline)
                    w.Write("Polyline") : w.Write(polyline.Count)
                    polyline.ForEach(Sub(p) WritePoint(w, p))
                Case Else
                    ' Geometry other than points and curves, such as meshes and breps, throws
                    ' here, while RhinoCommon saves it in the file.
                    Throw New NotSupportedException("This geometry cannot be saved")
            End Select
        End Sub

        Private Shared Function ReadGeometry(r As BinaryReader) As GeometryBase
            Select Case r.ReadString()
                Case "Point" : Return New Point(ReadPoint(r))
                Case "Line" : Return New LineCurve(ReadPoint(r), ReadPoint(r))
                Case "Arc" : Return New ArcCurve(New Arc(New Plane(ReadPoint(r), ReadPoint(r) - New Point3d(0, 0, 0), ReadPoint(r) - New Point3d(0, 0, 0)), r.ReadDouble(), r.ReadDouble()))
                Case "PolyCurve"
                    Dim c As New PolyCurve
                    For i = 1 To r.ReadInt32()
                        c.Append(DirectCast(ReadGeometry(r), Curve))
                    Next
                    Return c
                Case Else
                    Return New PolylineCurve(Enumerable.Range(0, r.ReadInt32()).Select(Function(i) ReadPoint(r)).ToList())
            End Select
        End Function

        Private Shared Sub WritePoint(w As BinaryWriter, p As Point3d)
            w.Write(p.X) : w.Write(p.Y) : w.Write(p.Z)
        End Sub

        Private Shared Function ReadPoint(r As BinaryReader) As Point3d
            Return New Point3d(r.ReadDouble(), r.ReadDouble(), r.ReadDouble())
        End Function

    End Class

End Namespace
