' Stand-in for the CAD host's SDK (RhinoCommon): command-line input. Each prompt is printed and one
' line is read from standard input (Console.In). An empty line keeps the default where the call
' accepts nothing; "Cancel" or the end of input cancels.
Imports Rhino.Commands
Imports Rhino.DocObjects
Imports Rhino.Geometry

Namespace Rhino.Input

    Public Module RhinoGet
        ''' <summary>The typed line, or Nothing when cancelled.</summary>
        Friend Function ReadAnswer(prompt As String) As String
            Console.Write(prompt & ": ")
            Dim line = Console.In.ReadLine()
            If line Is Nothing OrElse line.Trim().Equals("Cancel", StringComparison.OrdinalIgnoreCase) Then Return Nothing
            Return line.Trim()
        End Function

        Public Function GetString(prompt As String, acceptNothing As Boolean, ByRef outputString As String) As Result
            Do
                Dim line = ReadAnswer(prompt)
                If line Is Nothing Then Return Result.Cancel
                If line <> "" Then
                    outputString = line
                    Return Result.Success
                End If
                If acceptNothing Then Return Result.Nothing
            Loop
        End Function

        Public Function GetNumber(prompt As String, acceptNothing As Boolean, ByRef outputNumber As Double) As Result
            Do
                Dim line = ReadAnswer(String.Format("{0} <{1}>", prompt, outputNumber))
                If line Is Nothing Then Return Result.Cancel
                If line = "" AndAlso acceptNothing Then Return Result.Success
                Dim value As Double
                If Double.TryParse(line, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value) Then
                    outputNumber = value
                    Return Result.Success
                End If
            Loop
        End Function

        Public Function GetInteger(prompt As String, acceptNothing As Boolean, ByRef outputNumber As Integer, lowerLimit As Integer, upperLimit As Integer) As Result
            Do
                Dim line = ReadAnswer(String.Format("{0} <{1}>", prompt, outputNumber))
                If line Is Nothing Then Return Result.Cancel
                If line = "" AndAlso acceptNothing Then Return Result.Success
                Dim value As Integer
                If Integer.TryParse(line, value) AndAlso value >= lowerLimit AndAlso value <= upperLimit Then
                    outputNumber = value
                    Return Result.Success
                End If
            Loop
        End Function

        Public Function GetBool(prompt As String, acceptNothing As Boolean, offPrompt As String, onPrompt As String, ByRef boolValue As Boolean) As Result
            Do
                Dim line = ReadAnswer(String.Format("{0} ({1}/{2}) <{3}>", prompt, offPrompt, onPrompt, If(boolValue, onPrompt, offPrompt)))
                If line Is Nothing Then Return Result.Cancel
                If line = "" AndAlso acceptNothing Then Return Result.Success
                If line.Equals(offPrompt, StringComparison.OrdinalIgnoreCase) OrElse line.Equals(onPrompt, StringComparison.OrdinalIgnoreCase) Then
                    boolValue = line.Equals(onPrompt, StringComparison.OrdinalIgnoreCase)
                    Return Result.Success
                End If
            Loop
        End Function
    End Module

End Namespace

Namespace Rhino.Input.Custom

    Public Delegate Function GetObjectGeometryFilter(rhObject As RhinoObject, geometry As GeometryBase, componentIndex As ComponentIndex) As Boolean

    Public Enum GetResult
        Cancel = 1
        [Object] = 11
    End Enum

    ''' <summary>
    ''' Picks document objects: the preselected ones first (unless preselection is off), else the
    ''' object ids typed on one line. Only objects passing the geometry and custom filters count;
    ''' fewer than the minimum cancels.
    ''' </summary>
    Public Class GetObject
        Private _prompt As String = "Select objects"
        Private _filter As GetObjectGeometryFilter
        Private _preSelect As Boolean = True
        Private _objects As New List(Of ObjRef)
        Private _result As Result = Result.Cancel

        Public Property GeometryFilter As ObjectType
        ''' <summary>
        ''' Both settings are only stored by this stub and never read by GetMultiple, whereas
        ''' RhinoCommon's GetObject uses them to allow picking sub-objects and whole groups.
        ''' </summary>
        Public Property SubObjectSelect As Boolean = True
        Public Property GroupSelect As Boolean

        Public Sub SetCommandPrompt(prompt As String)
            _prompt = prompt
        End Sub

        Public Sub SetCustomGeometryFilter(filter As GetObjectGeometryFilter)
            _filter = filter
        End Sub

        Public Overridable Function CustomGeometryFilter(rhObject As RhinoObject, geometry As GeometryBase, componentIndex As ComponentIndex) As Boolean
            Return _filter Is Nothing OrElse _filter(rhObject, geometry, componentIndex)
        End Function

        ''' <summary>
        ''' The second argument is ignored in this stub; in RhinoCommon it decides whether
        ''' preselected objects that fail the filters are quietly skipped or make the get fail.
        ''' </summary>
        Public Sub EnablePreSelect(enable As Boolean, ignoreUnacceptablePreselectedObjects As Boolean)
            _preSelect = enable
        End Sub

        Public Sub DisablePreSelect()
            _preSelect = False
        End Sub

        Private Function Accepts(obj As RhinoObject) As Boolean
            ' The custom filter always gets ComponentIndex.Unset here, since this stub selects
            ' whole objects only, unlike RhinoCommon, which can pass the index of a picked
            ' sub-object.
            Return obj IsNot Nothing AndAlso (GeometryFilter = ObjectType.None OrElse (obj.ObjectType And GeometryFilter) <> 0) AndAlso CustomGeometryFilter(obj, obj.Geometry, ComponentIndex.Unset)
        End Function

        ''' <summary>A maximum of 0 takes any number; a negative one takes exactly the minimum.</summary>
        Public Function GetMultiple(minimumNumber As Integer, maximumNumber As Integer) As GetResult
            Dim doc = RhinoDoc.ActiveDoc
            Dim maximum = If(maximumNumber < 0, minimumNumber, maximumNumber)
            Dim picked = If(_preSelect, doc.Objects.Where(Function(o) o.IsSelected(False) > 0 AndAlso Accepts(o)).ToList(), New List(Of RhinoObject))
            If picked.Count < Math.Max(1, minimumNumber) Then
                picked.Clear()
                ' Objects are named by their ids on one typed line in this stub, where
                ' RhinoCommon's GetObject has the user pick them in the viewports.
                Dim line = RhinoGet.ReadAnswer(_prompt)
                If line IsNot Nothing Then
                    For Each token In line.Split({" "c, ","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
                        Dim id As Guid
                        If Not Guid.TryParse(token, id) Then Continue For
                        Dim obj = doc.Objects.Find(id)
                        If Accepts(obj) AndAlso Not picked.Contains(obj) Then picked.Add(obj)
                    Next
                End If
            End If
            If maximum > 0 AndAlso picked.Count > maximum Then picked = picked.Take(maximum).ToList()
            _objects = picked.Select(Function(o) New ObjRef(o)).ToList()
            _result = If(picked.Count >= Math.Max(1, minimumNumber), Result.Success, Result.Cancel)
            If _result <> Result.Success Then _objects.Clear()
            Return If(_result = Result.Success, GetResult.Object, GetResult.Cancel)
        End Function

        Public Function CommandResult() As Result
            Return _result
        End Function

        Public Function Objects() As ObjRef()
            Return _objects.ToArray()
        End Function

        Public Function [Object](index As Integer) As ObjRef
            Return _objects(index)
        End Function

        Public ReadOnly Property ObjectCount As Integer
            Get
                Return _objects.Count
            End Get
        End Property
    End Class

End Namespace
