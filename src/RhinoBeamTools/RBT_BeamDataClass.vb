Imports Rhino
Imports Rhino.Geometry
Imports Rhino.DocObjects
Imports Rhino.DocObjects.Custom
Imports Rhino.Commands
Imports Rhino.Input
Imports Rhino.Input.Custom
Imports Rhino.UI
Imports SelteRenCommons_RH5
Namespace RhinoBeamTools
''' <summary>
''' Rhino matches stored beam data to this class by this Guid when a file is read, so changing it
''' leaves beam data in existing files unread.
''' </summary>
<System.Runtime.InteropServices.Guid("9D8AE7B5-27FA-457C-B7C1-7FF217517451")>
Public Class RBT_BeamDataClass
    Inherits UserData

#Region "PROPERTIES"
    Private _CurveObj As CurveObject
    Private _Label As Integer
    Private _Angle As Double
    Private _Label1stNode As Integer
    Private _Label2ndNode As Integer
    Private _Sets As List(Of String)

    ''' <summary>
    ''' This is the rhino object that hosts this beam
    ''' </summary>
    Public Property CurveObj() As CurveObject
        Set(ByVal value As CurveObject)
            _CurveObj = value
        End Set
        Get
            Return _CurveObj
        End Get
    End Property

    ''' <summary>
    ''' This is the label of the beam
    ''' </summary>
    Public Property Label() As Integer
        Set(ByVal value As Integer)
            _Label = value
        End Set
        Get
            Return _Label
        End Get
    End Property

    ''' <summary>
    ''' This is the angle applied to the beam for orientation
    ''' </summary>
    Public Property Angle() As Double
        Set(ByVal value As Double)
            _Angle = value
        End Set
        Get
            Return _Angle
        End Get
    End Property

    ''' <summary>
    ''' This is the label of the first node linked to this beam
    ''' </summary>
    Public Property Label1stNode() As Integer
        Set(ByVal value As Integer)
            _Label1stNode = value
        End Set
        Get
            Return _Label1stNode
        End Get
    End Property

    ''' <summary>
    ''' This is the label of the second node linked to this beam
    ''' </summary>
    Public Property Label2ndNode() As Integer
        Set(ByVal value As Integer)
            _Label2ndNode = value
        End Set
        Get
            Return _Label2ndNode
        End Get
    End Property

    ''' <summary>
    ''' Is the current beam data valid ?
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property DataIsAcceptable As Boolean
        Get
            ' A new instance from the parameterless constructor has both node labels at -1, so it
            ' is not acceptable until its nodes are set.
            If _Label < 0 Then Return False
            If _Label1stNode < 0 Then Return False
            If _Label2ndNode < 0 Then Return False
            Return True
        End Get
    End Property
    ''' <summary>
    ''' This is the list of sets linked to this beam
    ''' </summary>
    Public Property Sets As List(Of String)
        Set(ByVal value As List(Of String))
            _Sets = value
        End Set
        Get
            Return _Sets
        End Get
    End Property

#End Region

#Region "NEW"
    ''' <summary>
    ''' initiates the class
    ''' </summary>
    Sub New()
        Me.CurveObj = Nothing
        ' Rhino builds user data through this parameterless constructor when it reads a file, and
        ' Read then overwrites every field. The label scan here runs against the active document.
        Me.Label = NextAvailableBeamLabel(Rhino.RhinoDoc.ActiveDoc)
        Me.Label1stNode = -1
        Me.Label2ndNode = -1
        Me.Angle = 0
        Me.Sets = New List(Of String)
    End Sub

    ''' <summary>
    ''' This function can be used to clone an existing beamdata object into a new one
    ''' </summary>
    ''' <param name="OriginalBeamData"></param>
    ''' <remarks>This function is used by the TG command</remarks>
    Sub New(doc As Rhino.RhinoDoc, OriginalBeamData As RBT_BeamDataClass)
        ' Keeps the original label. The Sets list is passed on as the same instance, so both
        ' objects share it.
        Me.New(doc, OriginalBeamData.Label1stNode, OriginalBeamData.Label2ndNode, OriginalBeamData.Label, OriginalBeamData.Angle, OriginalBeamData.Sets)
        Me.CurveObj = OriginalBeamData.CurveObj
    End Sub

    ''' <summary>
    ''' initiates the class with given parameters
    ''' </summary>
    Sub New(doc As Rhino.RhinoDoc, Label1stNode As Integer, Label2ndNode As Integer, Optional Label As Integer = -1, Optional angle As Double = 0, Optional Sets As List(Of String) = Nothing)
        Me.CurveObj = Nothing
        ' A label of -1 means the next free label is taken from the document.
        If Label = -1 Then
            Me.Label = NextAvailableBeamLabel(doc)
        Else
            Me.Label = Label
        End If
        Me.Label1stNode = Label1stNode
        Me.Label2ndNode = Label2ndNode
        Me.Angle = angle
        If Sets Is Nothing Then
            Me.Sets = New List(Of String)
        Else
            Me.Sets = Sets
        End If
    End Sub
#End Region

#Region "GEOMETRY ORIENTATION PROPERTIES"
    ''' <summary>
    ''' This function returns the center of the beam
    ''' </summary>
    Public ReadOnly Property LocalAxesOrigin As Point3d
        Get
            Dim _Orig = Point3d.Unset
            If Me.CurveObj IsNot Nothing Then
                ' The origin is the point at half the curve length. It stays Unset while no host
                ' curve is attached.
                _Orig = Me.CurveObj.CurveGeometry.PointAtNormalizedLength(0.5)
            End If
            Return _Orig
        End Get
    End Property

    ''' <summary>Return the local X vector</summary>
    Public Function GetLocalVectorX() As Rhino.Geometry.Vector3d
        Dim _X = Vector3d.Unset
        If Me.CurveObj Is Nothing OrElse Me.LocalAxesOrigin = Point3d.Unset Then
            Return _X
        End If
        ' X points from the midpoint toward the curve end, so it follows the curve direction, and
        ' reversing a beam flips X. For a line from (0,0,0) to (4,0,0), the origin is (2,0,0) and
        ' X is (1,0,0).
        _X = New Vector3d(Me.CurveObj.CurveGeometry.PointAtEnd - Me.LocalAxesOrigin)
        _X.Unitize()
        Return _X
    End Function

    ''' <summary>Returns the local Y vector</summary>
    Public Function GetLocalVectorY() As Rhino.Geometry.Vector3d
        Dim _X = Me.GetLocalVectorX()
        If _X = Vector3d.Unset OrElse Me.LocalAxesOrigin = Point3d.Unset Then
            Return Vector3d.Unset
        End If
        Dim _Y = Vector3d.Unset
        ' A beam along world Y cannot span a plane with world Y, so a fixed world X direction is
        ' used instead: 1 means same direction and -1 means opposite.
        If _X.IsParallelTo(Vector3d.YAxis) = 1 Then
            '=VectorUp
            _Y = -Vector3d.XAxis
        ElseIf _X.IsParallelTo(Vector3d.YAxis) = -1 Then
            '= VectorDown
            _Y = Vector3d.XAxis
        Else
            ' The plane holds X and world Y, so its normal is perpendicular to both. Rotating X by
            ' +90° and -90° about that normal gives the two candidates for local Y, and the one at
            ' 90° or more from world Y is kept. For a beam along world X, the normal is (0,0,1), A
            ' is (0,1,0) and B is (0,-1,0), so local Y becomes (0,-1,0).
            Dim _Pl As New Plane(Me.LocalAxesOrigin, _X, Vector3d.YAxis)
            Dim A As New Vector3d(_X)
            A.Rotate(Math.PI / 2, _Pl.Normal)
            Dim B As New Vector3d(_X)
            B.Rotate(-Math.PI / 2, _Pl.Normal)
            If Vector3d.VectorAngle(A, Vector3d.YAxis) >= Math.PI / 2 Then
                _Y = A
            Else
                _Y = B
            End If
        End If
        _Y.Unitize()
        Dim result = _Y
        ' Angle is stored in degrees and turns local Y about local X. An Angle of 0 keeps the base
        ' orientation chosen above.
        result.Rotate(Rhino.RhinoMath.ToRadians(Me.Angle), _X)
        Return result
    End Function

    ''' <summary>Returns the local Z vector</summary>
    Public Function GetLocalVectorZ() As Rhino.Geometry.Vector3d
        Dim _X = Me.GetLocalVectorX()
        Dim _Y = Me.GetLocalVectorY()
        If _X = Vector3d.Unset OrElse _Y = Vector3d.Unset Then
            Return Vector3d.Unset
        End If
        ' The plane normal is X cross Y, so Z follows the right-hand rule. With X = (1,0,0) and Y
        ' = (0,-1,0), Z is (0,0,-1).
        Dim _Pl As New Plane(Me.LocalAxesOrigin, _X, _Y)
        Dim _Z = _Pl.Normal
        _Z.Unitize()
        Return _Z
    End Function

    ''' <summary>
    ''' This function returns a plane passing throught the section that matches the beam orientation when angle=0.
    ''' </summary>
    <Obsolete("Use GetLocalVectorX(), GetLocalVectorY(), and GetLocalVectorZ() instead.")>
    Public Function GetLocalOrientedPlan() As Rhino.Geometry.Plane
        ' These obsolete members build a frame whose normal lies along the beam, which differs
        ' from the GetLocalVector frame, so results from the two must not be mixed. CurveObj must
        ' be set before calling.
        Dim p As New Rhino.Geometry.Plane(Me.LocalAxesOrigin, New Vector3d(Me.CurveObj.CurveGeometry.PointAtEnd - Me.LocalAxesOrigin))
        p.Rotate(Rhino.RhinoMath.ToRadians(Me.Angle), p.ZAxis)
        Return p
    End Function

    <Obsolete("Use GetLocalVectorZ() instead.")>
    Public ReadOnly Property ZVector As Vector3d
        Get
            Return Me.GetLocalOrientedPlan.YAxis
        End Get
    End Property
#End Region

#Region "PREVIEW"
    ''' <summary>
    ''' This function returns a line displaying the local X axis
    ''' </summary>
    Public Function GetXAxis(LineLength As Double) As Line
        If Me.CurveObj Is Nothing OrElse Me.LocalAxesOrigin = Point3d.Unset Then
            Return Line.Unset
        End If
        'Then look for the axis vector
        Dim v = Me.GetLocalVectorX()
        If v = Vector3d.Unset Then Return Line.Unset
        v = v * LineLength
        Dim _pt = Me.LocalAxesOrigin
        _pt.Transform(Transform.Translation(v))
        Return New Line(Me.LocalAxesOrigin, _pt)
    End Function

    ''' <summary>
    ''' This function returns a line displaying the local Y axis
    ''' </summary>
    Public Function GetYAxis(LineLength As Double) As Line
        Dim v = Me.GetLocalVectorY()
        If v = Vector3d.Unset Then Return Line.Unset
        v = v * LineLength
        Dim _pt = Me.LocalAxesOrigin
        _pt.Transform(Transform.Translation(v))
        Return New Line(Me.LocalAxesOrigin, _pt)
    End Function

    ''' <summary>
    ''' This function returns a line displaying the local Z axis
    ''' </summary>
    Public Function GetZAxis(LineLength As Double) As Line
        Dim v = Me.GetLocalVectorZ()
        If v = Vector3d.Unset Then Return Line.Unset
        v = v * LineLength
        Dim _pt = Me.LocalAxesOrigin
        _pt.Transform(Transform.Translation(v))
        Return New Line(Me.LocalAxesOrigin, _pt)
    End Function

    ''' <summary>
    ''' This function returns a list of profiled rectangle breps located on the beam location
    ''' </summary>
    Public Function GetPreviewIPNBreps(height As Double, LowerWidth As Double, UpperWidth As Double, Optional DocUnit As UnitSystem = UnitSystem.Meters) As List(Of Brep)
        ' Sizes are given in meters and converted to the document unit. With the default Meters
        ' they are used unchanged.
        Dim _height As Double = SelteRen.RhinoFunctions.ConvertFromMeters(height, DocUnit)
        Dim _BotWidth As Double = SelteRen.RhinoFunctions.ConvertFromMeters(LowerWidth, DocUnit)
        Dim _TopWidth As Double = SelteRen.RhinoFunctions.ConvertFromMeters(UpperWidth, DocUnit)
        Dim _crvList As New List(Of Brep)
        ' Section plane at the start point: section x maps to local Y and section y maps to local
        ' Z. The web therefore runs along local Z, and the flanges run along local Y at plus and
        ' minus half the height. CurveObj must be set and local Y and Z must be defined.
        Dim _pl = New Plane(Me.CurveObj.CurveGeometry.PointAtStart, Me.GetLocalVectorY, Me.GetLocalVectorZ)
        Dim _path = Me.GetLocalVectorX
        ' The extrusion vector is local X scaled to the start-to-end distance, so for a line curve
        ' each strip spans the whole beam.
        _path *= Me.CurveObj.CurveGeometry.PointAtStart.DistanceTo(Me.CurveObj.CurveGeometry.PointAtEnd)

        Dim _Transfo = Transform.PlaneToPlane(Plane.WorldXY, _pl)
        Dim _crvWeb As New LineCurve(New Point3d(0, -_height / 2, 0), New Point3d(0, _height / 2, 0))
        _crvWeb.Transform(_Transfo)
        ' Three separate extruded strips are returned (web, bottom flange, top flange), not a
        ' closed solid.
        _crvList.Add(Surface.CreateExtrusion(_crvWeb, _path).ToBrep)

        ' With height 0.3 and lower width 0.15, the bottom flange runs from (-0.075,-0.15) to
        ' (0.075,-0.15) in section coordinates.
        Dim _crvBottomFlange As New LineCurve(New Point3d(-_BotWidth / 2, -_height / 2, 0), New Point3d(_BotWidth / 2, -_height / 2, 0))
        _crvBottomFlange.Transform(_Transfo)
        _crvList.Add(Surface.CreateExtrusion(_crvBottomFlange, _path).ToBrep)

        Dim _crvTopFlange As New LineCurve(New Point3d(-_TopWidth / 2, _height / 2, 0), New Point3d(_TopWidth / 2, _height / 2, 0))
        _crvTopFlange.Transform(_Transfo)
        _crvList.Add(Surface.CreateExtrusion(_crvTopFlange, _path).ToBrep)

        Return _crvList
    End Function

#End Region

#Region "OVERRIDES"
    ''' <summary>
    ''' Used to get the beam data description
    ''' </summary>
    Public Overrides ReadOnly Property Description() As String
        Get
            Return "RB Beam Properties"
        End Get
    End Property
    ''' <summary>
    ''' used to get the beam data shortname
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "#" & Me.Label
    End Function

    ''' <summary>Performs a deep copy of the User Data based on input object.</summary>
    ''' <param name="source">The object to copy from.</param>
    Protected Overrides Sub OnDuplicate(ByVal source As UserData)
        'Get the source BeamData object
        Dim _beamData = TryCast(source, RBT_BeamDataClass)

        ' Only the stored fields are copied. CurveObj is filled in later by GetRBTBeamData, and
        ' the Sets list is copied, so each beam keeps its own sets.
        If _beamData IsNot Nothing Then
            Me._Label = _beamData.Label
            Me._Label1stNode = _beamData.Label1stNode
            Me._Label2ndNode = _beamData.Label2ndNode
            Me._Angle = _beamData.Angle
            Me._Sets = New List(Of String)(_beamData.Sets)
        End If
    End Sub

    ''' <summary>
    ''' called by Rhino when a beamdata object has to be written, has to return true.
    ''' </summary>
    Public Overrides ReadOnly Property ShouldWrite() As Boolean
        Get
            ' Returning True makes Rhino save this data with the document.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Function which reads the userdata object
    ''' </summary>
    Protected Overrides Function Read(archive As Rhino.FileIO.BinaryArchiveReader) As Boolean
        ' The key names here must match those written in Write.
        Dim dictionary As Rhino.Collections.ArchivableDictionary = archive.ReadDictionary()
        If dictionary Is Nothing Then Return False
        ' The beam label and both node labels are required, so a missing key makes the read fail.
        ' The angle and sets are optional.
        If dictionary.ContainsKey("BeamLabel") = True Then Me._Label = CInt(dictionary("BeamLabel")) Else Return False
        If dictionary.ContainsKey("Label1stNode") = True Then Me._Label1stNode = CInt(dictionary("Label1stNode")) Else Return False
        If dictionary.ContainsKey("Label2ndNode") = True Then Me._Label2ndNode = CInt(dictionary("Label2ndNode")) Else Return False
        If dictionary.ContainsKey("BeamAngle") = True Then Me._Angle = CDbl(dictionary("BeamAngle")) Else Me._Angle = 0
        Me._Sets = New List(Of String)
        ' Set names are read back by splitting on ";" and dropping empty parts. A name containing
        ' ";" reloads as several sets, and an empty stored string gives no sets.
        If dictionary.ContainsKey("SetString") = True Then Me._Sets.AddRange((TryCast(dictionary("SetString"), String)).Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries))
        Return True
    End Function

    ''' <summary>
    ''' Function which writes the userdata object
    ''' </summary>
    Protected Overrides Function Write(archive As Rhino.FileIO.BinaryArchiveWriter) As Boolean
        'Write each property into a archivable dictionary
        Dim _Dictionary As New Rhino.Collections.ArchivableDictionary(1, "RBTBeamProperties")
        _Dictionary.Set("BeamLabel", Me._Label)
        _Dictionary.Set("Label1stNode", Me._Label1stNode)
        _Dictionary.Set("Label2ndNode", Me._Label2ndNode)
        _Dictionary.Set("BeamAngle", Me._Angle)
        ' Sets are joined with ";" into one string, and Read relies on that separator.
        _Dictionary.Set("SetString", String.Join(";", _Sets))
        archive.WriteDictionary(_Dictionary)
        Return True
    End Function
#End Region

#Region "SHARED FUNCTION"
    ''' <summary>
    ''' This function writes this Rhinobeamtools beamdata object to a RhinoObject
    ''' </summary>
    ''' <param name="BeamRHObject">The Rhinobject that will host the beamdata</param>
    ''' <returns>This function returns true if the user data was successfully added</returns>
    Public Function WriteToObject(ByRef BeamRHObject As RhinoObject) As Boolean
        Return WriteToObject(BeamRHObject, Me)
    End Function
    Public Shared Function WriteToObject(ByRef BeamRHObject As RhinoObject, BeamData As RBT_BeamDataClass) As Boolean
        'first make sure the object is valid
        Dim doc = If(BeamRHObject Is Nothing, Nothing, BeamRHObject.Document)
        ' Beam data is only attached to curve objects that belong to a document.
        If BeamRHObject Is Nothing OrElse BeamRHObject.ObjectType <> ObjectType.Curve OrElse doc Is Nothing Then Return False

        'We need to get the user data from the attributes
        Dim _attributes = BeamRHObject.Attributes.Duplicate()

        'make sure any RhinoToolsBeamData is removed
        If SelteRen.RhinoFunctions.ContainsDataType(_attributes.UserData, GetType(RBT_BeamDataClass)) Then
            'Search for RhinoToolsBeamData objects
            _attributes.UserData.Remove(_attributes.UserData.Find(GetType(RBT_BeamDataClass)))
        End If
        'then we can link the current userdata object to the beam
        _attributes.UserData.Add(BeamData)
        'modify the object data
        Return doc.Objects.ModifyAttributes(BeamRHObject.Id, _attributes, True)
    End Function

    ''' <summary>
    ''' This function Returns the BeamDataClass in a given beam object.
    ''' </summary>
    ''' <param name="BeamObj"></param>
    Public Shared Function GetRBTBeamData(BeamObj As RhinoObject) As RBT_BeamDataClass

        If BeamObj Is Nothing Then Return Nothing

        Try
            ' Anything other than a curve yields Nothing.
            If BeamObj.ObjectType <> ObjectType.Curve Then
                Return Nothing
            End If
        Catch ex As Exception
            RhinoApp.WriteLine(String.Format("RBT_ERROR [765]: {0}", ex.Message))
            Return Nothing
        End Try

        'This handles objects dropped from the FireFly Whale.
        '--------------
        Dim BeamData As RBT_BeamDataClass = Nothing
        Try
            ' Attribute user data is looked up first and geometry user data second, so objects
            ' that carry the data on their geometry are also recognised.
            BeamData = TryCast(BeamObj.Attributes.UserData.Find(GetType(RBT_BeamDataClass)), RBT_BeamDataClass)
        Catch ex As Exception

            BeamData = Nothing
        End Try

        '----------
        If BeamData Is Nothing Then
            Try
                BeamData = TryCast(BeamObj.Geometry.UserData.Find(GetType(RBT_BeamDataClass)), RBT_BeamDataClass)
            Catch ex As Exception

                BeamData = Nothing
            End Try

        End If
        '----------------

        If BeamData IsNot Nothing Then
            ' Each lookup reattaches the host curve so that the geometry members work on the
            ' returned data.
            BeamData.CurveObj = TryCast(BeamObj, CurveObject)
        End If
        Return BeamData

    End Function

    ''' <summary>
    ''' This function checks if the given object has a valid RBT_beamdata data attached
    ''' </summary>
    Public Shared Function HasValidRBTBeamData(Obj As RhinoObject) As Boolean
        Dim BeamData = RBT_BeamDataClass.GetRBTBeamData(Obj)
        If BeamData Is Nothing OrElse BeamData.DataIsAcceptable = False Then Return False
        Return True
    End Function
    ''' <summary>
    ''' This function returns every existing RBT beam in the current document. The returned beam objects are linecurves.
    ''' </summary>
    Public Shared Function GetExistingRBTBeams(doc As RhinoDoc) As List(Of RhinoObject)
        Dim _Result As New List(Of RhinoObject)

        'Locate every beam object from the layer
        Dim _BeamLayer = GetBeamLayer(doc, False)
        If _BeamLayer Is Nothing Then Return New List(Of RhinoObject)

        For Each _Beam In doc.Objects.FindByLayer(_BeamLayer)
            'Is this beam valid ?
            If Not RBT_BeamDataClass.HasValidRBTBeamData(_Beam) Then Continue For
            'then this beam is valid
            _Result.Add(_Beam)
        Next

        Return _Result
    End Function

    ''' <summary>
    ''' This function returns every selected RBT beam in the current document. The returned beam objects are linecurves.
    ''' </summary>
    Public Shared Function GetSelectedRBTBeams(doc As RhinoDoc) As List(Of RhinoObject)
        Dim _Result As New List(Of RhinoObject)

        'Locate every beam object from the layer
        Dim _BeamLayer = GetBeamLayer(doc, False)
        If _BeamLayer Is Nothing Then Return New List(Of RhinoObject)

        For Each _Beam In doc.Objects.FindByLayer(_BeamLayer)
            'Is this beam selected ?
            If _Beam.IsSelected(False) <= 0 Then Continue For
            If Not RBT_BeamDataClass.HasValidRBTBeamData(_Beam) Then Continue For
            'then this beam is valid
            _Result.Add(_Beam)
        Next

        Return _Result
    End Function

    ''' <summary>
    ''' This function can be used to find the first beam label not used in the model
    ''' </summary>
    Public Shared Function NextAvailableBeamLabel(doc As RhinoDoc) As Integer
        'check if there is a beam layer at all

        If GetBeamLayer(doc, False) Is Nothing Then Return 1
        ' Returns the smallest positive label not used by a valid beam: with labels 1, 2 and 4 in
        ' use, the result is 3. A label is only counted once its beam data is written to an
        ' object, so two beams created before writing could receive the same label.
        Dim _ProposedLabel As Integer = 1
        'proceed with beam collection
        Do
            Dim _LabelIsAlreadyUsed As Boolean = False
            Dim _ExistingBeams = GetExistingRBTBeams(doc)
            For Each _beam As RhinoObject In _ExistingBeams
                If GetRBTBeamData(_beam).Label = _ProposedLabel Then
                    _LabelIsAlreadyUsed = True
                End If
            Next
            If _LabelIsAlreadyUsed = False Then
                Exit Do
            Else
                _ProposedLabel = _ProposedLabel + 1
            End If
        Loop
        Return _ProposedLabel
    End Function

    ''' <summary>
    ''' This function exchange the nodes of a beamdata object. While calling this from macros, be sure to call WriteToObject afterward.
    ''' </summary>
    Public Function SwapNodes() As RBT_BeamDataClass
        ' Only the labels are swapped, and the curve is left as it is. The same instance is
        ' returned so the call can be chained.
        Dim _TempLabel = Me.Label1stNode
        Dim _TempLabel2 = Me.Label2ndNode
        Me.Label2ndNode = _TempLabel
        Me.Label1stNode = _TempLabel2
        Return Me
    End Function

    ''' <summary>
    ''' This function updates the position of every beam in the current document.
    ''' </summary>
    Public Shared Sub UpdateEveryBeamPositions(doc As RhinoDoc, Optional ItemCountLimit As Integer = 50)
        Dim _Beams = GetExistingRBTBeams(doc)
        Dim _Nodes = RBT_NodeDataClass.GetExistingRBTNodes(doc)
        ' Every beam is passed both as a beam to move and as an existing beam. With more than
        ' ItemCountLimit beams in the document, nothing is moved.
        UpdateBeamsPositions(doc, _Beams, _Nodes, _Beams, _Nodes, ItemCountLimit)
    End Sub

    ''' <summary>
    ''' This function updates the position of beams.
    ''' </summary>
    Public Shared Sub UpdateBeamsPositions(doc As RhinoDoc, BeamObjList As List(Of RhinoObject), NodeObjList As List(Of RhinoObject), ExistingBeams As List(Of RhinoObject), ExistingNodes As List(Of RhinoObject), Optional ItemCountLimit As Integer = 50)
        'disable undo and redraw
        doc.UndoRecordingEnabled = False
        doc.Views.RedrawEnabled = False

        'Disable the preselect and reselect events temporary
        Dim _ActualSelectEventStatus As Boolean = My.Settings.EventHandlerEnabledStatus
        RBT_EventManagement.SetSelectDeselectEventsStatus(False)

        ' Over the limit, the state is restored and the method returns without moving anything.
        If BeamObjList.Count > ItemCountLimit Then
            doc.UndoRecordingEnabled = True
            doc.Views.RedrawEnabled = True
            RBT_EventManagement.SetSelectDeselectEventsStatus(_ActualSelectEventStatus)
            Exit Sub
        End If

        'Then the lables of existing nodes are stored
        Dim _Locations As New List(Of LabelLocation)
        For Each _NodeObj In ExistingNodes
            Dim _PointObj = TryCast(_NodeObj.Geometry, Point)
            If _PointObj IsNot Nothing Then
                'Ok this is a point object, so we can store its label and position
                Dim _Data = RBT_NodeDataClass.GetRBTNodeData(_NodeObj)
                Dim _Loc As LabelLocation
                _Loc.Label = _Data.ID
                _Loc.Location = _PointObj.Location
                _Locations.Add(_Loc)
            End If
        Next

        ' Then we have to check for other nodes also
        Dim _BeamList As New List(Of RhinoObject)
        ' Adds every existing beam that touches one of the given nodes, once: a beam already in
        ' the list is not added again, so the limit check below counts each beam once.
        _BeamList.AddRange(BeamObjList)
        For Each _ExistingBeamObj In ExistingBeams
            If _BeamList.Contains(_ExistingBeamObj) Then Continue For
            Dim _BeamData As RBT_BeamDataClass = GetRBTBeamData(_ExistingBeamObj)
            For Each _node In NodeObjList
                Dim _NodeData = RBT_NodeDataClass.GetRBTNodeData(_node)
                If _NodeData.ID = _BeamData.Label1stNode OrElse _NodeData.ID = _BeamData.Label2ndNode Then
                    _BeamList.Add(_ExistingBeamObj)
                    Exit For
                End If
            Next
        Next

        If _BeamList.Count > ItemCountLimit Then
            doc.UndoRecordingEnabled = True
            doc.Views.RedrawEnabled = True
            RBT_EventManagement.SetSelectDeselectEventsStatus(_ActualSelectEventStatus)
            Exit Sub
        End If

        'Initiate the progress meter
        StatusBar.ShowProgressMeter(0, _BeamList.Count, String.Format("Updating beams locationss ({0})", _BeamList.Count), True, True)


        'finally, parse each object in the model near the input Nodes
        For Each _BeamObj As RhinoObject In _BeamList
            StatusBar.UpdateProgressMeter(1, False)
            Try
                'Is this object a RhinoToolBeam ?
                If _BeamObj.ObjectType = ObjectType.Curve Then
                    Dim _BeamLine = TryCast(_BeamObj.Geometry, LineCurve)
                    If _BeamLine Is Nothing Then Continue For

                    'Now we get the new position and update the curve
                    Dim _BeamData = GetRBTBeamData(_BeamObj)

                    ' A beam end whose node label is not found in the table is placed at (0,0,0).
                    Dim _pt1 As New Point3d
                    Dim _pt2 As New Point3d
                    For Each _P As LabelLocation In _Locations
                        If _P.Label = _BeamData.Label1stNode Then
                            _pt1 = _P.Location
                        ElseIf _P.Label = _BeamData.Label2ndNode Then
                            _pt2 = _P.Location
                        End If
                    Next

                    ' The curve is edited in place and then committed.
                    _BeamLine.SetStartPoint(_pt1)
                    _BeamLine.SetEndPoint(_pt2)
                    ' The color is reset to the layer color, which clears the red set by
                    ' DetectBeamsErrors. The arrowhead shows the direction from the 1st node to
                    ' the 2nd.
                    _BeamObj.Attributes.ColorSource = Rhino.DocObjects.ObjectColorSource.ColorFromLayer
                    _BeamObj.Attributes.ObjectDecoration = ObjectDecoration.EndArrowhead
                    _BeamObj.CommitChanges()
                End If
            Catch ex As Exception
                ' A failure on one beam is logged and the loop continues with the next.
                RhinoApp.WriteLine("RBT_Error: UpdateBeamsPositions()")
            End Try
        Next

        'proceed
        StatusBar.HideProgressMeter()
        ' Redraw and undo are restored only after all beams have been committed.
        doc.Views.RedrawEnabled = True
        doc.Views.Redraw()
        doc.UndoRecordingEnabled = True

        'Reenable preselect events
        RBT_EventManagement.SetSelectDeselectEventsStatus(_ActualSelectEventStatus)
    End Sub

    ''' <summary>
    ''' This function returns the beam layer. If not found, create it if the CreateMissingLayer is set to true. If the layer cannot be retrieved nor created, the function returns nothing.
    ''' </summary>
    Public Shared Function GetBeamLayer(doc As RhinoDoc, CreateMissingLayer As Boolean) As Layer
        Dim _beamLayerIndex As Integer = -1
        Try
            ' An index of -1 means the layer path was not found.
            _beamLayerIndex = SelteRen.RhinoFunctions.FindByFullPath(doc.Layers, "Beam Calculation::Beams", -1)
        Catch ex As Exception
            _beamLayerIndex = -1
        End Try

        If _beamLayerIndex = -1 Then
            ' Only when CreateMissingLayer is set are the layers created and the lookup retried.
            If CreateMissingLayer Then
                RhinoApp.WriteLine("RBT: Creating ""Beams"" layer...")
                RBT_Common.CreateRBTLayers(doc)
                _beamLayerIndex = SelteRen.RhinoFunctions.FindByFullPath(doc.Layers, "Beam Calculation::Beams", -1)
            Else
                Return Nothing
            End If
        End If
        'then return the beam layer
        Return doc.Layers(_beamLayerIndex)
    End Function

    ''' <summary>
    ''' This function detect any error or inconsistency in the hosted beamdatas. this function should be called before exporting the data or after creating/destroying/selecting/editing elements. This function returns the list of duplicated beams.
    ''' </summary>
    Public Shared Function DetectBeamsErrors(Optional doc As RhinoDoc = Nothing) As List(Of RhinoObject)
        If doc Is Nothing Then doc = RhinoDoc.ActiveDoc
        Dim _AllBeams As List(Of RhinoObject) = RBT_BeamDataClass.GetExistingRBTBeams(doc)

        'We now have to detect and remove duplicated beams 
        '-------------------------------------------------------
        RhinoApp.Write("Checking for duplicated beams... ")
        StatusBar.ShowProgressMeter(0, _AllBeams.Count, "Checking for duplicated beams (STEP1/3)", True, True)

        ' Keys are built from the sorted node labels, so A-B and B-A count as the same beam. Nodes
        ' 7 and 3 give "3-7-". The first beam found keeps its place and later ones are deleted.
        Dim _list As New List(Of String)
        For Each _BeamObj In _AllBeams
            StatusBar.UpdateProgressMeter(1, False)
            'we get the beam starting and ending node labels
            Dim _nodes As New List(Of Integer)
            Dim _beDa As RBT_BeamDataClass = RBT_BeamDataClass.GetRBTBeamData(_BeamObj)
            _nodes.Add(_beDa.Label1stNode)
            _nodes.Add(_beDa.Label2ndNode)
            _nodes.Sort()
            Dim _txt As String = ""
            For Each _Node In _nodes
                _txt = _txt & _Node & "-"
            Next
            If _list.Contains(_txt) = True Then
                RhinoApp.WriteLine("RBT: The beam between nodes {1} and {2} was duplicated and has been automatically removed: {0}", _BeamObj.Id.ToString(), _beDa.Label1stNode, _beDa.Label2ndNode)
                doc.Objects.Delete(_BeamObj, False)
            Else
                _list.Add(_txt)
            End If
        Next
        StatusBar.HideProgressMeter()
        ' The deleted duplicates leave the list, so the next steps see only the beams kept.
        _AllBeams = RBT_BeamDataClass.GetExistingRBTBeams(doc)

        'Checking for unconnected beams self-destruction
        '-----------------------------------------------
        StatusBar.ShowProgressMeter(0, _AllBeams.Count * 3, "Checking for disconnected beams (STEP2/3)", True, True)
        For Each BeamObj In _AllBeams
            StatusBar.UpdateProgressMeter(1, False)
            Dim _BeamData = RBT_BeamDataClass.GetRBTBeamData(BeamObj)
            Dim _Node1 As Boolean = Not (RBT_NodeDataClass.FindNodeObj(_BeamData.Label1stNode, doc) Is Nothing)
            Dim _Node2 As Boolean = Not (RBT_NodeDataClass.FindNodeObj(_BeamData.Label2ndNode, doc) Is Nothing)

            'We can make the beams turn red if one of, or both nodes, are missing
            If _Node1 = False Or _Node2 = False Then
                ' ColorFromObject is needed for ObjectColor to take effect.
                BeamObj.Attributes.ColorSource = ObjectColorSource.ColorFromObject
                BeamObj.Attributes.ObjectColor = System.Drawing.Color.Red
                BeamObj.CommitChanges()
            End If

            'Try to find any beams not attached to at least one node and remove it
            If _Node1 = False And _Node2 = False Then
                RhinoApp.WriteLine("RBT_Error: Since both nodes {1} and {2} were missing, the beam {0} has been automatically removed.", _BeamData.Label, _BeamData.Label1stNode, _BeamData.Label2ndNode)
                doc.Objects.Delete(BeamObj, False)
            End If
        Next
        _AllBeams = RBT_BeamDataClass.GetExistingRBTBeams(doc)
        'Finally, we can procced with duplicated detection-destruction
        '---------------------------------------------------------------
        Dim _BeamLabels As New List(Of Integer)
        Dim _ListDuplicated As New List(Of Integer)
        'Retrieve the list of beams labels
        For Each _BeamObj In _AllBeams
            StatusBar.UpdateProgressMeter(1, False)
            Dim _beDa As RBT_BeamDataClass = RBT_BeamDataClass.GetRBTBeamData(_BeamObj)

            ' A label is recorded as duplicated from its second occurrence onward.
            If _BeamLabels.Contains(_beDa.Label) Then
                _ListDuplicated.Add(_beDa.Label)
            Else
                _BeamLabels.Add(_beDa.Label)
            End If
        Next
        'Now we have to fill a list with every beam that have the same label
        Dim _ListDupliObj As New List(Of RhinoObject)
        ' Every beam carrying a duplicated label is returned, including the first one found:
        ' labels 1, 2, 2 return both beams labelled 2.
        For Each BeamObj In _AllBeams
            StatusBar.UpdateProgressMeter(1, False)
            Dim _beDa As RBT_BeamDataClass = RBT_BeamDataClass.GetRBTBeamData(BeamObj)
            If _ListDuplicated.Contains(_beDa.Label) Then _ListDupliObj.Add(BeamObj)
        Next
        StatusBar.HideProgressMeter()

        'finally, we can warn the user about the beam label duplication
        '--------------------------------------------------------------
        If _ListDupliObj.Count > 0 Then
            RhinoApp.WriteLine("RBT_Error: There are {0} beams with duplicated labels:", _ListDupliObj.Count)
            For Each bm In _ListDupliObj
                RhinoApp.WriteLine(bm.Id.ToString())
            Next
        End If
        RhinoApp.WriteLine(vbTab & "Done")
        'return the list of duplicated beamdata.
        Return _ListDupliObj
    End Function

    ''' <summary>
    ''' This function reverse the beams in the current document. Beams have to be a list of valid RBT_lineCurve.
    ''' </summary>
    Public Shared Function ReverseBeams(doc As RhinoDoc, Beams As List(Of RhinoObject)) As Rhino.Commands.Result
        RBT_Common.CreateRBTLayers(doc)

        'Disable beams preselect
        Dim _ActualSelectEventStatus As Boolean = My.Settings.EventHandlerEnabledStatus
        RBT_EventManagement.SetSelectDeselectEventsStatus(False)

        ' The whole reversal is one undo step. A zero id means no record was started, so it is
        ' ended only when nonzero.
        Dim _UndoID As UInteger = doc.BeginUndoRecord("RBT_ReverseBeam")

        'finally, parse each object in the model near the input Nodes
        Dim IsthereAnyErrors = False
        For Each _Beam As RhinoObject In Beams
            Dim _BeamCurve = TryCast(_Beam.Geometry, LineCurve)
            If _BeamCurve Is Nothing Then
                IsthereAnyErrors = True
                RhinoApp.WriteLine("RBT_Error: The function ReverseBeams() only accepts linecurves")
                Continue For
            End If

            ' When the curve cannot be reversed, its node labels stay untouched, so geometry and
            ' labels keep matching.
            If _BeamCurve.Reverse() = False Then Continue For

            'We also have to change the 1st and 2nd beamnode data in the RBT_data client
            Try
                ' Node labels are swapped to match the reversed curve, so the 1st node stays at
                ' the curve start.
                Dim _NewData = GetRBTBeamData(_Beam).SwapNodes
                _NewData.WriteToObject(_Beam)
                _Beam.Attributes.ColorSource = ObjectColorSource.ColorFromLayer
                _Beam.Attributes.ObjectDecoration = ObjectDecoration.EndArrowhead
                _Beam.CommitChanges()

            Catch ex As Exception
                IsthereAnyErrors = True
                RhinoApp.WriteLine("RBT_Error: The function ReverseBeams() failed to get the beam data")
            End Try
        Next

        'we can then refresh the active view
        doc.Views.ActiveView.Redraw()

        'proceed with undo record
        If _UndoID > 0 Then
            doc.EndUndoRecord(_UndoID)
        End If

        'Reenable beams preselect
        RBT_EventManagement.SetSelectDeselectEventsStatus(_ActualSelectEventStatus)

        ' A single failed beam makes the whole call report Failure, while the other beams stay
        ' reversed.
        If IsthereAnyErrors = False Then
            Return Rhino.Commands.Result.Success
        Else
            Return Rhino.Commands.Result.Failure
        End If

    End Function

    ''' <summary>
    ''' This sub is used to determine the local DoF of the beam formed by 2 NodeDataClass objects.
    ''' </summary>
    Public Function GetRDM7_BeamDoF(doc As RhinoDoc) As String
        'Store the available DoF status
        Dim _AvailableDoF As New List(Of String)({"RIRI", "RORI", "RIRO", "PYRI", "RIPY", "RORO", "PYPY", "PZPZ", "NULL"})

        'find the node object
        Dim _Nodeobj1 = RBT_NodeDataClass.FindNodeObj(Me.Label1stNode, doc)
        ' Returns "NULL" when either node object or its data cannot be found.
        If _Nodeobj1 Is Nothing Then Return "NULL"
        Dim _Node1 = RBT_NodeDataClass.GetRBTNodeData(_Nodeobj1)
        If _Node1 Is Nothing Then Return "NULL"

        Dim _Nodeobj2 = RBT_NodeDataClass.FindNodeObj(Me.Label2ndNode, doc)
        If _Nodeobj2 Is Nothing Then Return "NULL"
        Dim _Node2 = RBT_NodeDataClass.GetRBTNodeData(_Nodeobj2)
        If _Node2 Is Nothing Then Return "NULL"

        'if everythingis allright, then we can proceed
        '1-first check if the nodes are attached to anything
        If _Node1.RotationX = RBT_NodeDataClass.ConstraintType.free AndAlso _Node1.RotationY = RBT_NodeDataClass.ConstraintType.free AndAlso _Node1.RotationZ = RBT_NodeDataClass.ConstraintType.free AndAlso _Node1.TranslationX = RBT_NodeDataClass.ConstraintType.free AndAlso _Node1.TranslationY = RBT_NodeDataClass.ConstraintType.free AndAlso _Node1.TranslationZ = RBT_NodeDataClass.ConstraintType.free Then
            Return "NULL"
        End If

        'then we can check for any special constraint (such as pinned nodes or hinges)
        If _Node1.GetRDM7_NodeDoF() = "NU" OrElse _Node2.GetRDM7_NodeDoF() = "NU" Then
            Return "NULL"
        End If

        'then we can check for unknown beam type
        If _AvailableDoF.Contains(_Node1.GetRDM7_NodeDoF & _Node2.GetRDM7_NodeDoF) = False Then
            Return "NULL"
        End If

        'and finally, successful return
        Return _Node1.GetRDM7_NodeDoF & _Node2.GetRDM7_NodeDoF
    End Function

#End Region

#Region "BEAMS SETS"

    ''' <summary>
    ''' This function returns every existing beamdata sets in the current document
    ''' </summary>
    Public Shared Function GetExistingRBTBeamSets(Optional doc As RhinoDoc = Nothing) As List(Of String)
        ' Set names are collected in the order first seen, without repeats. A set exists only
        ' while at least one beam carries it.
        If doc Is Nothing Then doc = RhinoDoc.ActiveDoc
        Dim _SetList As New List(Of String)
        For Each _Beam As RhinoObject In RBT_BeamDataClass.GetExistingRBTBeams(doc)
            Dim _BeamData = GetRBTBeamData(_Beam)
            For Each _Name As String In _BeamData.Sets
                If _SetList.Contains(_Name) = False Then _SetList.Add(_Name)
            Next
        Next
        Return _SetList
    End Function

    ''' <summary>
    ''' This function add the current beamdata object to a set
    ''' </summary>
    Public Sub AddToSet(SetName As String)
        ' Names are compared case-sensitively. The change stays in memory until WriteToObject is
        ' called.
        If Me._Sets.Contains(SetName) = False Then Me._Sets.Add(SetName)
    End Sub

    ''' <summary>
    ''' This function removes the current beamdata object from a set
    ''' </summary>
    Public Sub RemoveFromSet(SetName As String)
        If Me._Sets.Contains(SetName) = True Then Me._Sets.Remove(SetName)
    End Sub

    ''' <summary>
    ''' This function loops into every single beamdata object and remove any given set label
    ''' </summary>
    Public Shared Sub RemoveSetEverywhere(doc As RhinoDoc, SetName As String)
        ' Every beam is rewritten, including those that did not carry the set.
        For Each _BeamObj As RhinoObject In GetExistingRBTBeams(doc)
            Dim _BeamData = RBT_BeamDataClass.GetRBTBeamData(_BeamObj)
            _BeamData.RemoveFromSet(SetName)
            _BeamData.WriteToObject(_BeamObj)
        Next
    End Sub

    ''' <summary>
    ''' This function returns every beam object liked to the given set name
    ''' </summary>
    Public Shared Function FindBeamsBySet(doc As RhinoDoc, SetName As String) As List(Of RhinoObject)
        Dim _Result As New List(Of RhinoObject)

        'Disable the beam event
        Dim _ActualSelectEventStatus As Boolean = My.Settings.EventHandlerEnabledStatus
        RBT_EventManagement.SetSelectDeselectEventsStatus(False)

        'Unselect every object
        doc.Objects.UnselectAll(False)

        'parse every beam objects
        For Each BeamObj In GetExistingRBTBeams(doc)
            'get beamdata
            Dim _BeamData = GetRBTBeamData(BeamObj)
            'check if this beam correspond to the set
            If _BeamData.Sets.Contains(SetName) Then
                _Result.Add(BeamObj)
            End If
        Next

        'Reenable beam preselection
        RBT_EventManagement.SetSelectDeselectEventsStatus(_ActualSelectEventStatus)

        Return _Result
    End Function

    ''' <summary>
    ''' This function selects every beam object liked to the given set name
    ''' </summary>
    Public Shared Sub SelectBeamsBySet(doc As RhinoDoc, SetName As String)
        'Disable the beam event
        Dim _ActualSelectEventStatus As Boolean = My.Settings.EventHandlerEnabledStatus
        RBT_EventManagement.SetSelectDeselectEventsStatus(False)

        'Unselect every object
        doc.Objects.UnselectAll(False)

        'parse every beam objects
        For Each BeamObj In GetExistingRBTBeams(doc)
            'get beamdata
            Dim _BeamData = GetRBTBeamData(BeamObj)
            'check if this beam correspond to the set
            If _BeamData.Sets.Contains(SetName) Then
                ' Only the beams of the set are left selected.
                BeamObj.Select(True, True, False, True, True, True)
            End If
        Next

        doc.Views.Redraw()

        'Reenable beam preselection
        RBT_EventManagement.SetSelectDeselectEventsStatus(_ActualSelectEventStatus)
    End Sub

    ''' <summary>
    ''' This function Create a set with a given name
    ''' </summary>
    Public Shared Function CreateSet(SetName As String) As Boolean

        'Disable the beam event
        Dim _ActualSelectEventStatus As Boolean = My.Settings.EventHandlerEnabledStatus
        RBT_EventManagement.SetSelectDeselectEventsStatus(False)

        Dim IsAcreatedSuccesfully As Boolean = False
        'Select the beams
        Dim gbo As New GetBeamObject
        gbo.SetCommandPrompt("Please select the beams for the set """ & SetName & """:")
        gbo.GeometryFilter = ObjectType.Curve
        ' At least two beams must be picked, with no upper limit. A set name exists only through
        ' the beams that carry it.
        gbo.GetMultiple(2, 0)
        gbo.EnablePreSelect(True, True)

        If gbo.CommandResult = Rhino.Commands.Result.Success Then
            For Each ObjRef As Rhino.DocObjects.ObjRef In gbo.Objects
                Dim _Data = GetRBTBeamData(ObjRef.Object)
                _Data.AddToSet(SetName)
                _Data.WriteToObject(ObjRef.Object)
            Next
            IsAcreatedSuccesfully = True
        End If

        'Reenable beam preselection
        RBT_EventManagement.SetSelectDeselectEventsStatus(_ActualSelectEventStatus)

        Return IsAcreatedSuccesfully
    End Function

    ''' <summary>
    ''' This function rename a set with a given name
    ''' </summary>
    Public Shared Function RenameSet(doc As RhinoDoc, OldSetName As String, NewSetName As String) As Boolean
        ' Rejects a name already in use, an unchanged name and an empty name, so renaming never
        ' merges two sets.
        If GetExistingRBTBeamSets(doc).Contains(NewSetName) = True OrElse NewSetName = OldSetName OrElse NewSetName = "" Then
            RhinoApp.WriteLine("RBT - This set name is not valid")
            Return False
        End If

        'parse every beamdata objects and change their set name
        Dim _MatchingBeams As New List(Of RhinoObject)
        For Each _beamObject As RhinoObject In GetExistingRBTBeams(doc)
            Dim _data = GetRBTBeamData(_beamObject)
            'Should the current beamdata object be renamed ?
            If _data.Sets.Contains(OldSetName) Then
                _data.RemoveFromSet(OldSetName)
                _data.AddToSet(NewSetName)
                'save the change into the object
                _data.WriteToObject(_beamObject)
            End If
        Next
        ' Returns True even when no beam carried the old name.
        Return True
    End Function

#End Region

#Region "USER INPUT"
    ''' <summary>
    ''' Let the user input a new beam
    ''' </summary>
    Public Shared Function AddBeamObject_UI(doc As RhinoDoc) As RhinoObject

        'first of all, make sure that is there is no existing beam layers, we create them...
        RBT_Common.CreateRBTLayers(doc)

        'The user has to pick the End point Node objects
        Dim _NodeObjects As New RBT_NodeDataClass.GetNodeObject
        _NodeObjects.SetCommandPrompt("Please select the beam nodes")
        _NodeObjects.DisablePreSelect()
        _NodeObjects.SubObjectSelect = False
        _NodeObjects.GetMultiple(2, -1)

        ' Only the first two picked nodes are used.
        If _NodeObjects.CommandResult <> Result.Success Then Return Nothing
        _NodeObjects.Object(0).Object.Select(False, True)
        _NodeObjects.Object(1).Object.Select(False, True)


        Return AddBeamObject(doc, _NodeObjects.Object(0).Object, _NodeObjects.Object(1).Object, False)

    End Function

    ''' <summary>
    ''' Add a beam object to the doc
    ''' </summary>
    Public Shared Function AddBeamObject(doc As RhinoDoc, NodeObj1 As RhinoObject, NodeObj2 As RhinoObject, Optional Quiet As Boolean = False) As RhinoObject

        'add the beam layers if they are missing
        '**************************************
        RBT_Common.CreateRBTLayers(doc)
        '**************************************

        'check if the two nodes are valid
        If NodeObj1 Is Nothing OrElse NodeObj2 Is Nothing Then Return Nothing
        Dim _Node1Data As RBT_NodeDataClass = RBT_NodeDataClass.GetRBTNodeData(NodeObj1)
        Dim _Node2Data As RBT_NodeDataClass = RBT_NodeDataClass.GetRBTNodeData(NodeObj2)
        ' Both nodes must carry valid node data.
        If RBT_NodeDataClass.HasValidRBTNodeData(NodeObj1) = False OrElse RBT_NodeDataClass.HasValidRBTNodeData(NodeObj2) = False Then Return Nothing

        'Are the two points too close ?
        If _Node1Data.PointObj.PointGeometry.Location.DistanceTo(_Node2Data.PointObj.PointGeometry.Location) < 0.1 Then Return Nothing

        'Are the two nodes the same ?
        If _Node1Data.ID = _Node2Data.ID Then Return Nothing

        'Initiate the new Beam object
        Dim _BeamAttributes As ObjectAttributes = doc.CreateDefaultAttributes
        _BeamAttributes.ObjectDecoration = ObjectDecoration.EndArrowhead
        _BeamAttributes.ColorSource = ObjectColorSource.ColorFromLayer
        ' The beam layer is created if missing, so the line always goes onto it.
        _BeamAttributes.LayerIndex = SelteRen.RhinoFunctions.Index(GetBeamLayer(doc, True))
        ' The line runs from the 1st node to the 2nd, so its direction matches the node label
        ' order.
        Dim _BeamId As Guid = doc.Objects.AddLine(_Node1Data.PointObj.PointGeometry.Location, _Node2Data.PointObj.PointGeometry.Location, _BeamAttributes)


        ' We then update the 1st node beam identification and write the node data in the node object
        Dim _Object As RhinoObject = doc.Objects.Find(_BeamId)

        ' The label is taken before the new line carries beam data, so the new line is not counted
        ' in the scan.
        Dim _BeamData As New RBT_BeamDataClass(doc, _Node1Data.ID, _Node2Data.ID, -1, 0, Nothing)
        _BeamData.WriteToObject(_Object)

        ' Both nodes record the beam label, and each node is written back to its object.
        _Node1Data.AddBeamReference(_BeamData.Label)
        _Node1Data.WriteToObject(NodeObj1)
        _Node2Data.AddBeamReference(_BeamData.Label)
        _Node2Data.WriteToObject(NodeObj2)

        'Select the beam
        If Quiet = False Then
            _Object.Select(True, True, True, True, True, True)
            'And show the main panel data
            Dim _ObjList As New List(Of RhinoObject) From {_Object}
            RBT_Specific.GetRbtPanel(doc, True).UpdatePanelFrom(Nothing, _ObjList)
        End If
        doc.Views.Redraw()
        Return _Object
    End Function

    ''' <summary>
    ''' This class is used to display only valid beam objects
    ''' </summary>
    Public Class GetBeamObject
        Inherits Rhino.Input.Custom.GetObject
        '
        Private ReadOnly doc As RhinoDoc

        ''' <summary>
        ''' The beam layer index is fixed when the getter is built. It is -1 when no beam layer
        ''' exists, and then no object passes the filter.
        ''' </summary>
        Private ReadOnly _BeamLayerIndex As Integer
        Private ReadOnly _filter As FilterType
        Private ReadOnly _BeamObjectsList As List(Of RhinoObject)


        Public Enum FilterType
            OnlyInBeamObjectsList
            NotInBeamObjectsList
            None
        End Enum

        Sub New()
            doc = RhinoDoc.ActiveDoc
            Dim _BeamLayer = GetBeamLayer(doc, False)
            Me._BeamLayerIndex = CInt(IIf(_BeamLayer Is Nothing, -1, SelteRen.RhinoFunctions.Index(_BeamLayer)))
            Me._filter = FilterType.None
            Me._BeamObjectsList = New List(Of RhinoObject)

        End Sub

        Sub New(BeamObjectsList As List(Of RhinoObject), filter As FilterType)
            doc = RhinoDoc.ActiveDoc
            Dim _BeamLayer = GetBeamLayer(doc, False)
            Me._BeamLayerIndex = CInt(IIf(_BeamLayer Is Nothing, -1, SelteRen.RhinoFunctions.Index(_BeamLayer)))
            Me._filter = filter
            Me._BeamObjectsList = BeamObjectsList

        End Sub

        ''' <summary>
        ''' This function is used to filter the beamobjects
        ''' </summary>
        Public Overrides Function CustomGeometryFilter(rhObject As RhinoObject, geometry As Rhino.Geometry.GeometryBase, componentIndex As ComponentIndex) As Boolean
            'If there is no filter activated
            If _filter = FilterType.None Then
                If rhObject Is Nothing OrElse geometry Is Nothing Then Return False
                Dim _GeoLC As LineCurve = TryCast(geometry, LineCurve)
                Dim _BeamData As RBT_BeamDataClass = RBT_BeamDataClass.GetRBTBeamData(rhObject)
                ' Without a list filter, an object passes only if it is a straight LineCurve on
                ' the beam layer with acceptable beam data.
                If _GeoLC Is Nothing OrElse (Not _GeoLC.IsLinear()) OrElse (Me._BeamLayerIndex <> rhObject.Attributes.LayerIndex) OrElse _BeamData Is Nothing OrElse _BeamData.DataIsAcceptable = False Then Return False
                Return True
            End If

            'Else, there is a filter, the beam object has to be filtered by usage
            'for intance, in the case of the macro that split beams and keep all the data, we have to delect the beams that have already been selected
            'or in the case of an end user that may feel lost that selecting node O of beam X may delect node 0 of beam X+1 in case there are connected together
            If rhObject IsNot Nothing AndAlso geometry IsNot Nothing Then
                ' With a list filter, objects are first kept or dropped by membership in the list,
                ' then the same beam checks apply.
                If ListContainsBeamobj(rhObject) And _filter = FilterType.NotInBeamObjectsList Then Return False
                If (Not ListContainsBeamobj(rhObject)) And _filter = FilterType.OnlyInBeamObjectsList Then Return False

                Dim _GeoLC As LineCurve = TryCast(geometry, LineCurve)
                Dim _BeamData As RBT_BeamDataClass = RBT_BeamDataClass.GetRBTBeamData(rhObject)
                If _GeoLC IsNot Nothing AndAlso _GeoLC.IsLinear() AndAlso Me._BeamLayerIndex = rhObject.Attributes.LayerIndex AndAlso _BeamData IsNot Nothing AndAlso _BeamData.DataIsAcceptable Then Return True
            End If
            Return False

        End Function

        ''' <summary>
        ''' This function retrieve if the beamobject is marked as selected
        ''' </summary>
        Private Function ListContainsBeamobj(BeamObject As RhinoObject) As Boolean
            For Each elt In Me._BeamObjectsList
                ' Membership is decided by object Id, not by reference.
                If elt.Id = BeamObject.Id Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' This function let the user click on every possible object
        ''' </summary>
        Public Shared Function UserSelectBeams() As List(Of RhinoObject)
            Dim _beamObjects As New List(Of RhinoObject)

            Dim _gn As New GetBeamObject
            _gn.SetCommandPrompt("Please select the beams")
            _gn.GeometryFilter = ObjectType.Curve
            ' At least one beam must be picked, with no upper limit. On cancel, an empty list is
            ' returned.
            _gn.GetMultiple(1, 0)
            _gn.EnablePreSelect(True, True)

            If _gn.CommandResult = Rhino.Commands.Result.Success Then
                For Each ObjRef As Rhino.DocObjects.ObjRef In _gn.Objects
                    _beamObjects.Add(ObjRef.Object)
                Next
            End If
            Return _beamObjects

        End Function


    End Class
    ''' <summary>
    ''' Pairs a node label with its point, used to place beam ends in UpdateBeamsPositions.
    ''' </summary>
    Private Structure LabelLocation
        Public Location As Point3d
        Public Label As Integer
    End Structure

#End Region

End Class
End Namespace
