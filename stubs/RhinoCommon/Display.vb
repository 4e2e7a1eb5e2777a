' Stand-in for the CAD host's SDK (RhinoCommon): views and display. No renderer: a redraw calls each
' enabled conduit, and the pipeline records what it is asked to draw as the view's items of its last
' redraw. The viewport is a plain top view with a scale in pixels per unit.
Imports Rhino.Geometry

Namespace Rhino.Display

    Public Enum DepthMode
        Neutral = 0
        AlwaysInFront = 1
        AlwaysInBack = 2
    End Enum

    ''' <summary>One thing drawn: its kind, text, colours and points (client points for dots).</summary>
    Public Class DrawnItem
        Public Property Kind As String
        Public Property Text As String
        Public Property Color As Drawing.Color
        Public Property TextColor As Drawing.Color
        Public Property Points As Point3d()
        ''' <summary>A shaded brep's transparency as drawn: 0 while the pipeline has transparency disabled.</summary>
        Public Property Transparency As Double
    End Class

    Public Class DisplayMaterial
        Public Sub New(diffuse As Drawing.Color, transparency As Double)
            Me.Diffuse = diffuse
            Me.Transparency = transparency
        End Sub
        Public Property Diffuse As Drawing.Color
        Public Property Transparency As Double
    End Class

    Public Class DisplayPipelineAttributes
        Public Property DisableTransparency As Boolean
    End Class

    Public Class DisplayPipeline
        Private ReadOnly _items As List(Of DrawnItem)
        Friend Sub New(items As List(Of DrawnItem))
            _items = items
        End Sub

        Public Property DepthMode As DepthMode
        Public ReadOnly Property DisplayPipelineAttributes As New DisplayPipelineAttributes

        Private Sub Record(kind As String, text As String, color As Drawing.Color, textColor As Drawing.Color, ParamArray points() As Point3d)
            _items.Add(New DrawnItem With {.Kind = kind, .Text = text, .Color = color, .TextColor = textColor, .Points = points})
        End Sub

        Public Sub DrawDot(screenX As Integer, screenY As Integer, text As String, dotColor As Drawing.Color, textColor As Drawing.Color)
            Record("Dot", text, dotColor, textColor, New Point3d(screenX, screenY, 0))
        End Sub

        Public Sub DrawBrepShaded(brep As Brep, material As DisplayMaterial)
            Record("Brep", Nothing, material.Diffuse, material.Diffuse, brep.Corners)
            _items.Last().Transparency = If(DisplayPipelineAttributes.DisableTransparency, 0, material.Transparency)
        End Sub

        ''' <summary>
        ''' Thickness and arrowSize are ignored, and only the two end points are recorded;
        ''' RhinoCommon draws the line with that thickness and an arrowhead of that size.
        ''' </summary>
        Public Sub DrawLineArrow(line As Line, color As Drawing.Color, thickness As Integer, arrowSize As Double)
            Record("Arrow", Nothing, color, color, line.From, line.To)
        End Sub

        ''' <summary>
        ''' middleJustified and height are ignored here, while RhinoCommon uses them to place and
        ''' size the text.
        ''' </summary>
        Public Sub Draw2dText(text As String, color As Drawing.Color, worldLocation As Point3d, middleJustified As Boolean, height As Integer)
            Record("Text", text, color, color, worldLocation)
        End Sub
    End Class

    Public Class DrawEventArgs
        Inherits EventArgs
        Friend Sub New(doc As RhinoDoc, viewport As RhinoViewport, display As DisplayPipeline)
            RhinoDoc = doc
            Me.Viewport = viewport
            Me.Display = display
        End Sub
        Public ReadOnly Property RhinoDoc As RhinoDoc
        Public ReadOnly Property Viewport As RhinoViewport
        Public ReadOnly Property Display As DisplayPipeline
    End Class

    Public MustInherit Class DisplayConduit
        Friend Shared ReadOnly EnabledConduits As New List(Of DisplayConduit)

        Public Property Enabled As Boolean
            Get
                Return EnabledConduits.Contains(Me)
            End Get
            Set(value As Boolean)
                EnabledConduits.Remove(Me)
                If value Then EnabledConduits.Add(Me)
            End Set
        End Property

        ''' <summary>
        ''' A redraw in this stub calls only PostDrawObjects; RhinoCommon conduits also get other
        ''' passes, such as CalculateBoundingBox, PreDrawObjects and DrawForeground, which never run
        ''' here.
        ''' </summary>
        Protected Overridable Sub PostDrawObjects(e As DrawEventArgs)
        End Sub

        Friend Sub CallPostDrawObjects(e As DrawEventArgs)
            PostDrawObjects(e)
        End Sub
    End Class

    Public Class RhinoViewport
        Private ReadOnly _doc As RhinoDoc
        Private _center As New Point3d(0, 0, 0)
        Private _scale As Double = 10
        Friend Sub New(doc As RhinoDoc)
            _doc = doc
        End Sub

        Public Property ClientSize As New Drawing.Size(800, 600)

        Public Function WorldToClient(worldPoint As Point3d) As Point2d
            Return New Point2d((worldPoint.X - _center.X) * _scale + ClientSize.Width / 2, ClientSize.Height / 2 - (worldPoint.Y - _center.Y) * _scale)
        End Function

        ''' <summary>The line through the view at a client point, from above down to the construction plane.</summary>
        Public Function ClientToWorld(clientPoint As Point2d) As Line
            Dim x = (clientPoint.X - ClientSize.Width / 2) / _scale + _center.X
            Dim y = (ClientSize.Height / 2 - clientPoint.Y) / _scale + _center.Y
            Return New Line(New Point3d(x, y, 1000), New Point3d(x, y, 0))
        End Function

        ''' <summary>
        ''' The point is ignored and the one fixed scale is returned, since this viewport is a
        ''' parallel top view; in RhinoCommon perspective views the value depends on the point's
        ''' depth.
        ''' </summary>
        Public Function GetWorldToScreenScale(pointInFrustum As Point3d, ByRef pixelsPerUnit As Double) As Boolean
            pixelsPerUnit = _scale
            Return True
        End Function

        Public Function ZoomBoundingBox(box As BoundingBox) As Boolean
            If Not box.IsValid Then Return False
            _center = New Point3d((box.Min.X + box.Max.X) / 2, (box.Min.Y + box.Max.Y) / 2, (box.Min.Z + box.Max.Z) / 2)
            Dim w = box.Max.X - box.Min.X, h = box.Max.Y - box.Min.Y
            If w > 0 OrElse h > 0 Then _scale = 0.9 * Math.Min(If(w > 0, ClientSize.Width / w, Double.MaxValue), If(h > 0, ClientSize.Height / h, Double.MaxValue))
            Return True
        End Function

        Public Function ZoomExtents() As Boolean
            Return ZoomBoundingBox(New BoundingBox(_doc.Objects.SelectMany(Function(o) {o.Geometry.GetBoundingBox(False).Min, o.Geometry.GetBoundingBox(False).Max})))
        End Function
    End Class

    Public Class RhinoView
        Private ReadOnly _doc As RhinoDoc
        Friend Sub New(doc As RhinoDoc)
            _doc = doc
            ActiveViewport = New RhinoViewport(doc)
        End Sub

        Public ReadOnly Property ActiveViewport As RhinoViewport
        ''' <summary>What the enabled conduits drew at the last redraw.</summary>
        Public ReadOnly Property DrawnItems As New List(Of DrawnItem)

        Public Sub Redraw()
            If Not _doc.Views.RedrawEnabled Then Return
            DrawnItems.Clear()
            Dim e As New DrawEventArgs(_doc, ActiveViewport, New DisplayPipeline(DrawnItems))
            For Each conduit In DisplayConduit.EnabledConduits.ToList()
                conduit.CallPostDrawObjects(e)
            Next
        End Sub
    End Class

    Public Class ViewTable
        Implements IEnumerable(Of RhinoView)
        Private ReadOnly _views As New List(Of RhinoView)

        Friend Sub New(doc As RhinoDoc)
            _views.Add(New RhinoView(doc))
        End Sub

        Public Property RedrawEnabled As Boolean = True

        Public ReadOnly Property ActiveView As RhinoView
            Get
                Return _views(0)
            End Get
        End Property

        Public Sub Redraw()
            _views.ForEach(Sub(v) v.Redraw())
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of RhinoView) Implements IEnumerable(Of RhinoView).GetEnumerator
            Return _views.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
