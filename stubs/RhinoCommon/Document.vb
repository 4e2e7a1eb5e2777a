' Stand-in for the CAD host's SDK (RhinoCommon): the document with its object, layer and view
' tables, live objects, attributes, selection events, and user data.
Imports Rhino.Geometry
Imports Rhino.DocObjects
Imports Rhino.DocObjects.Custom
Imports Rhino.DocObjects.Tables

Namespace Rhino

    Partial Public Class RhinoDoc
        ''' <summary>The document being worked on, or read while its data is created.</summary>
        Public Shared Property ActiveDoc As RhinoDoc

        Public Shared Event SelectObjects As EventHandler(Of RhinoObjectSelectionEventArgs)
        Public Shared Event DeselectObjects As EventHandler(Of RhinoObjectSelectionEventArgs)
        Public Shared Event DeselectAllObjects As EventHandler(Of RhinoDeselectAllObjectsEventArgs)

        Private _undoSerial As UInteger

        Private Sub New()
            Objects = New ObjectTable(Me)
            Layers = New LayerTable()
            Layers.Add("Default", Drawing.Color.Black)
            Views = New Display.ViewTable(Me)
        End Sub

        ''' <summary>A new, empty document, which becomes the active one.</summary>
        Public Shared Function Create() As RhinoDoc
            ActiveDoc = New RhinoDoc
            Return ActiveDoc
        End Function

        Public ReadOnly Property Objects As ObjectTable
        Public ReadOnly Property Layers As LayerTable
        Public ReadOnly Property Views As Display.ViewTable
        Public Property Name As String
        Public Property Path As String
        Public Property ModelUnitSystem As UnitSystem = UnitSystem.Meters
        Public Property UndoRecordingEnabled As Boolean = True

        Public Function BeginUndoRecord(description As String) As UInteger
            If Not UndoRecordingEnabled Then Return 0
            _undoSerial += 1UI
            Return _undoSerial
        End Function

        ''' <summary>
        ''' No undo history is kept here, since a serial is only checked against the counter, so
        ''' nothing bracketed by these calls can be undone, unlike RhinoCommon, where the bracketed
        ''' changes become one undo step.
        ''' </summary>
        Public Function EndUndoRecord(undoRecordSerialNumber As UInteger) As Boolean
            Return undoRecordSerialNumber > 0 AndAlso undoRecordSerialNumber <= _undoSerial
        End Function

        Public Function CreateDefaultAttributes() As ObjectAttributes
            Return New ObjectAttributes
        End Function

        Friend Shared Sub OnSelectionChanged(doc As RhinoDoc, obj As RhinoObject, selected As Boolean)
            Dim e As New RhinoObjectSelectionEventArgs(doc, selected, {obj})
            If selected Then RaiseEvent SelectObjects(doc, e) Else RaiseEvent DeselectObjects(doc, e)
        End Sub

        Friend Shared Sub OnDeselectAll(doc As RhinoDoc, count As Integer)
            RaiseEvent DeselectAllObjects(doc, New RhinoDeselectAllObjectsEventArgs(doc, count))
        End Sub
    End Class

End Namespace

Namespace Rhino.DocObjects

    <Flags>
    Public Enum ObjectType
        None = 0
        Point = 1
        Curve = 4
    End Enum

    Public Enum ObjectColorSource
        ColorFromLayer = 0
        ColorFromObject = 1
    End Enum

    Public Enum ObjectDecoration
        None = 0
        EndArrowhead = 16
    End Enum

    Public Class RhinoObjectSelectionEventArgs
        Inherits EventArgs
        Public Sub New(document As RhinoDoc, selected As Boolean, objects As RhinoObject())
            Me.Document = document
            Me.Selected = selected
            RhinoObjects = objects
        End Sub
        Public ReadOnly Property Document As RhinoDoc
        Public ReadOnly Property Selected As Boolean
        Public ReadOnly Property RhinoObjects As RhinoObject()
    End Class

    Public Class RhinoDeselectAllObjectsEventArgs
        Inherits EventArgs
        Public Sub New(document As RhinoDoc, objectCount As Integer)
            Me.Document = document
            Me.ObjectCount = objectCount
        End Sub
        Public ReadOnly Property Document As RhinoDoc
        Public ReadOnly Property ObjectCount As Integer
    End Class

    Public Class ObjectAttributes
        Public Property LayerIndex As Integer
        Public Property Name As String
        Public Property ColorSource As ObjectColorSource
        Public Property ObjectColor As Drawing.Color = Drawing.Color.Black
        Public Property ObjectDecoration As ObjectDecoration
        Public ReadOnly Property UserData As New UserDataList

        ''' <summary>A copy whose user data are new instances made through OnDuplicate.</summary>
        Public Function Duplicate() As ObjectAttributes
            Dim copy = DirectCast(MemberwiseClone(), ObjectAttributes)
            copy._UserData = New UserDataList
            For Each item In UserData
                copy.UserData.Add(item.Duplicate())
            Next
            Return copy
        End Function
    End Class

    ''' <summary>A document object holding live geometry and attributes.</summary>
    Public Class RhinoObject
        Private _selected As Boolean

        Friend Sub New(document As RhinoDoc, geometry As GeometryBase, attributes As ObjectAttributes)
            Id = Guid.NewGuid()
            Me.Document = document
            Me.Geometry = geometry
            Me.Attributes = attributes
        End Sub

        Public ReadOnly Property Id As Guid
        Public ReadOnly Property Document As RhinoDoc
        Public ReadOnly Property Geometry As GeometryBase
        Public Property Attributes As ObjectAttributes
        Friend Property IsDeleted As Boolean

        Public ReadOnly Property Name As String
            Get
                Return Attributes.Name
            End Get
        End Property

        Public ReadOnly Property ObjectType As ObjectType
            Get
                If TypeOf Geometry Is Point Then Return ObjectType.Point
                If TypeOf Geometry Is Curve Then Return ObjectType.Curve
                Return ObjectType.None
            End Get
        End Property

        Public Function DuplicateGeometry() As GeometryBase
            Return Geometry.Duplicate()
        End Function

        ''' <summary>Changes made to the live geometry and attributes are kept by the document.</summary>
        Public Function CommitChanges() As Boolean
            Return Not IsDeleted
        End Function

        Public Function IsSelected(checkSubObjects As Boolean) As Integer
            Return If(_selected, 1, 0)
        End Function

        Public Function [Select]([on] As Boolean, syncHighlight As Boolean) As Integer
            If IsDeleted Then Return 0
            If _selected <> [on] Then
                _selected = [on]
                RhinoDoc.OnSelectionChanged(Document, Me, [on])
            End If
            Return IsSelected(False)
        End Function

        ''' <summary>
        ''' syncHighlight, persistentSelect and the ignore flags are all dropped, so the result is
        ''' only 0 or 1 and hidden or locked objects are selected alike; in RhinoCommon a persistent
        ''' selection gives 2, and locked or hidden objects are refused unless the matching ignore
        ''' flag is set.
        ''' </summary>
        Public Function [Select]([on] As Boolean, syncHighlight As Boolean, persistentSelect As Boolean, ignoreGripsState As Boolean, ignoreLayerLocking As Boolean, ignoreLayerVisibility As Boolean) As Integer
            Return [Select]([on], syncHighlight)
        End Function

        Friend Sub Unselect()
            _selected = False
        End Sub
    End Class

    Public Class CurveObject
        Inherits RhinoObject
        Friend Sub New(document As RhinoDoc, geometry As Curve, attributes As ObjectAttributes)
            MyBase.New(document, geometry, attributes)
        End Sub
        Public ReadOnly Property CurveGeometry As Curve
            Get
                Return DirectCast(Geometry, Curve)
            End Get
        End Property
    End Class

    Public Class PointObject
        Inherits RhinoObject
        Friend Sub New(document As RhinoDoc, geometry As Point, attributes As ObjectAttributes)
            MyBase.New(document, geometry, attributes)
        End Sub
        Public ReadOnly Property PointGeometry As Point
            Get
                Return DirectCast(Geometry, Point)
            End Get
        End Property
    End Class

    Public Class ObjRef
        Private ReadOnly _object As RhinoObject
        Public Sub New(rhinoObject As RhinoObject)
            _object = rhinoObject
        End Sub
        Public Function [Object]() As RhinoObject
            Return _object
        End Function
        Public Function Geometry() As GeometryBase
            Return _object.Geometry
        End Function
    End Class

    Public Class Layer
        Friend Table As LayerTable
        Public Property Id As Guid = Guid.NewGuid()
        Public Property Name As String
        Public Property ParentLayerId As Guid
        Public Property Color As Drawing.Color
        Public Property Index As Integer = -1

        ''' <summary>"Parent::Child" from the root layer down.</summary>
        Public ReadOnly Property FullPath As String
            Get
                Dim parent = If(Table Is Nothing, Nothing, Table.FirstOrDefault(Function(l) l.Id = ParentLayerId AndAlso ParentLayerId <> Guid.Empty))
                Return If(parent Is Nothing, Name, parent.FullPath & "::" & Name)
            End Get
        End Property
    End Class

End Namespace

Namespace Rhino.DocObjects.Tables

    Public Class LayerTable
        Implements IEnumerable(Of Layer)
        Private ReadOnly _layers As New List(Of Layer)

        Default Public ReadOnly Property Item(index As Integer) As Layer
            Get
                Return _layers(index)
            End Get
        End Property

        Public ReadOnly Property ActiveCount As Integer
            Get
                Return _layers.Count
            End Get
        End Property

        ''' <summary>
        ''' Any name is accepted, even an empty one or one already in the table, and the passed
        ''' instance itself joins the table; RhinoCommon refuses an invalid or duplicate name and
        ''' returns -1.
        ''' </summary>
        Public Function Add(layer As Layer) As Integer
            layer.Index = _layers.Count
            layer.Table = Me
            _layers.Add(layer)
            Return layer.Index
        End Function

        Public Function Add(layerName As String, layerColor As Drawing.Color) As Integer
            Return Add(New Layer With {.Name = layerName, .Color = layerColor})
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Layer) Implements IEnumerable(Of Layer).GetEnumerator
            Return _layers.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class ObjectTable
        Implements IEnumerable(Of RhinoObject)
        Private ReadOnly _doc As RhinoDoc
        Private ReadOnly _objects As New List(Of RhinoObject)

        Friend Sub New(doc As RhinoDoc)
            _doc = doc
        End Sub

        ''' <summary>Adds a copy of the geometry with the given attributes (used as they are).</summary>
        Public Function Add(geometry As GeometryBase, attributes As ObjectAttributes) As Guid
            ' The passed attributes instance becomes the new object's own, so later edits to it
            ' show in the document; RhinoCommon copies the attributes into the new object instead.
            Return AddObject(geometry.Duplicate(), attributes).Id
        End Function

        Friend Function AddObject(geometry As GeometryBase, attributes As ObjectAttributes) As RhinoObject
            If attributes Is Nothing Then attributes = _doc.CreateDefaultAttributes()
            Dim obj As RhinoObject
            If TypeOf geometry Is Curve Then
                obj = New CurveObject(_doc, DirectCast(geometry, Curve), attributes)
            ElseIf TypeOf geometry Is Point Then
                obj = New PointObject(_doc, DirectCast(geometry, Point), attributes)
            Else
                obj = New RhinoObject(_doc, geometry, attributes)
            End If
            _objects.Add(obj)
            Return obj
        End Function

        Public Function AddLine(from As Point3d, [to] As Point3d, attributes As ObjectAttributes) As Guid
            Return Add(New LineCurve(from, [to]), attributes)
        End Function

        Public Function AddCurve(curve As Curve) As Guid
            Return Add(curve, Nothing)
        End Function

        Public Function AddPoint(point As Point3d, attributes As ObjectAttributes) As Guid
            Return Add(New Point(point), attributes)
        End Function

        Public Function Find(objectId As Guid) As RhinoObject
            Return _objects.FirstOrDefault(Function(o) o.Id = objectId)
        End Function

        Public Function FindByLayer(layer As Layer) As RhinoObject()
            Return _objects.Where(Function(o) o.Attributes.LayerIndex = layer.Index).ToArray()
        End Function

        Public Function Delete(obj As RhinoObject, quiet As Boolean) As Boolean
            If obj Is Nothing OrElse Not _objects.Remove(obj) Then Return False
            obj.Unselect()
            obj.IsDeleted = True
            Return True
        End Function

        ''' <summary>The object takes the new attributes in place of its own.</summary>
        Public Function ModifyAttributes(objectId As Guid, newAttributes As ObjectAttributes, quiet As Boolean) As Boolean
            ' newAttributes becomes the object's own instance, so later edits to it reach the
            ' document without another call; RhinoCommon copies them into the object, and the
            ' caller's instance stays separate.
            Dim obj = Find(objectId)
            If obj Is Nothing OrElse newAttributes Is Nothing Then Return False
            obj.Attributes = newAttributes
            Return True
        End Function

        Public Function UnselectAll(ignorePersistentSelections As Boolean) As Integer
            Dim selected = _objects.Where(Function(o) o.IsSelected(False) > 0).ToList()
            For Each o In selected
                o.Unselect()
            Next
            If selected.Count > 0 Then RhinoDoc.OnDeselectAll(_doc, selected.Count)
            Return selected.Count
        End Function

        Public Function GetEnumerator() As IEnumerator(Of RhinoObject) Implements IEnumerable(Of RhinoObject).GetEnumerator
            Return _objects.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace

Namespace Rhino.DocObjects.Custom

    ''' <summary>Data a plug-in attaches to attributes or geometry; found again by its class.</summary>
    Public MustInherit Class UserData
        Public Overridable ReadOnly Property Description As String
            Get
                Return ""
            End Get
        End Property

        Public Overridable ReadOnly Property ShouldWrite As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable Function Read(archive As FileIO.BinaryArchiveReader) As Boolean
            Return True
        End Function

        Protected Overridable Function Write(archive As FileIO.BinaryArchiveWriter) As Boolean
            Return True
        End Function

        Protected Overridable Sub OnDuplicate(source As UserData)
        End Sub

        ''' <summary>A new instance (parameterless constructor) filled by OnDuplicate.</summary>
        Friend Function Duplicate() As UserData
            Dim copy = DirectCast(Activator.CreateInstance(Me.GetType()), UserData)
            copy.OnDuplicate(Me)
            Return copy
        End Function

        Friend Function ReadFrom(archive As FileIO.BinaryArchiveReader) As Boolean
            Return Read(archive)
        End Function

        Friend Function WriteTo(archive As FileIO.BinaryArchiveWriter) As Boolean
            Return Write(archive)
        End Function
    End Class

    Public Class UserDataList
        Implements IEnumerable(Of UserData)
        Private ReadOnly _items As New List(Of UserData)

        Public Function Add(userdata As UserData) As Boolean
            If userdata Is Nothing OrElse _items.Contains(userdata) Then Return False
            _items.Add(userdata)
            Return True
        End Function

        Public Function Remove(userdata As UserData) As Boolean
            Return _items.Remove(userdata)
        End Function

        Public Function Find(userdataType As Type) As UserData
            Return _items.FirstOrDefault(Function(u) userdataType.IsInstanceOfType(u))
        End Function

        Public Function GetEnumerator() As IEnumerator(Of UserData) Implements IEnumerable(Of UserData).GetEnumerator
            Return _items.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
