' Stores the support conditions of a structural node as user data on a Rhino point object, keeps
' the node's label and the labels of beams that use it, and saves and loads all of this with the
' document through an archivable dictionary. The shared helpers reach nodes only through the point
' objects on the "Beam Calculation::Nodes" layer, and they read each node's data with
' GetRBTNodeData. Labels act as the node's identity: beams point to nodes by label, new labels are
' the lowest free number, and merging or error checks compare labels. Changes to a node's data
' become part of the document only after WriteToObject puts the instance back into the object's
' attributes.
Imports Rhino
Imports Rhino.Collections
Imports Rhino.Commands
Imports Rhino.DocObjects
Imports Rhino.DocObjects.Custom
Imports Rhino.FileIO
Imports Rhino.Geometry
Imports Rhino.Input
Imports Rhino.Input.Custom
Imports Rhino.UI
Imports SelteRenCommons_RH5.SelteRen.RhinoFunctions
Imports Ext_BeamCalculation.RhinoBeamTools.RBT_Common
Imports Ext_BeamCalculation.RhinoBeamTools.RBT_BeamDataClass

Namespace RhinoBeamTools
''' <summary>
''' Rhino uses this Guid to match saved user data to this class when a file is read. Changing it
''' would leave node data in existing files unmatched.
''' </summary>
<System.Runtime.InteropServices.Guid("1C8AF40B-847E-4880-9E42-3A07A33C76B9")>
Public Class RBT_NodeDataClass
    Inherits UserData
    ''' <summary>
    ''' Runtime link to the point that carries this data. GetRBTNodeData fills it in, and it is not
    ''' saved to the archive.
    ''' </summary>
    Private _PointObj As PointObject
    ''' <summary>
    ''' The node's label. -1 means no label has been given yet, and DataIsAcceptable treats any
    ''' negative value as invalid.
    ''' </summary>
    Private _Label As Integer
    ''' <summary>
    ''' Labels of beams attached to this node. The Add helpers keep it free of duplicates, but the
    ''' property setter and the constructors do not check for them.
    ''' </summary>
    Private _BeamReferences As List(Of Integer)
    ''' <summary>
    ''' The six constraint fields hold the kind of support for each degree of freedom. The six Val
    ''' fields that follow hold the matching numeric values.
    ''' </summary>
    Private _TransX As ConstraintType
    Private _TransY As ConstraintType
    Private _TransZ As ConstraintType
    Private _RotX As ConstraintType
    Private _RotY As ConstraintType
    Private _RotZ As ConstraintType
    Private _TransXVal As Double
    Private _TransYVal As Double
    Private _TransZVal As Double
    Private _RotXVal As Double
    Private _RotYVal As Double
    Private _RotZVal As Double
    ''' <summary>
    ''' Changed as a side effect of ToString(ShowLabel, ShowConstraints), and neither saved nor
    ''' copied.
    ''' </summary>
    Private _AnnotationColor As System.Drawing.Color

#Region "Constructors"
    ''' <summary>
    ''' Parameterless constructor needed by Rhino to create the instance before Read fills it. Until
    ''' then the label stays -1, so the node counts as invalid.
    ''' </summary>
    Public Sub New()
        Me.PointObj = Nothing
        _BeamReferences = New List(Of Integer)
        _Label = -1
        _TransX = ConstraintType.free
        _TransY = ConstraintType.free
        _TransZ = ConstraintType.free
        _RotX = ConstraintType.free
        _RotY = ConstraintType.free
        _RotZ = ConstraintType.free
        _TransXVal = 0.0
        _TransYVal = 0.0
        _TransZVal = 0.0
        _RotXVal = 0.0
        _RotYVal = 0.0
        _RotZVal = 0.0
        Me.BeamReferences = New List(Of Integer)
    End Sub

    ''' <summary>
    ''' Copy constructor. It passes on the original's label and beam labels, so the copy has the
    ''' same identity and no new label is drawn. The beam list is copied into a new list through the
    ''' chained constructor. If the original's label is -1, the chained constructor picks the next
    ''' free label instead.
    ''' </summary>
    Public Sub New(doc As RhinoDoc, OriginalData As RBT_NodeDataClass)
        Me.New(doc, OriginalData.ID, OriginalData.BeamReferences)
        _TransX = OriginalData.TranslationX
        _TransY = OriginalData.TranslationY
        _TransZ = OriginalData.TranslationZ
        _RotX = OriginalData.RotationX
        _RotY = OriginalData.RotationY
        _RotZ = OriginalData.RotationZ
        _TransXVal = OriginalData.TranslationXVal
        _TransYVal = OriginalData.TranslationYVal
        _TransZVal = OriginalData.TranslationZVal
        _RotXVal = OriginalData.RotationXVal
        _RotYVal = OriginalData.RotationYVal
        _RotZVal = OriginalData.RotationZVal
        Me.PointObj = OriginalData.PointObj
    End Sub

    ''' <summary>
    ''' With the default Label of -1, the document is scanned for the lowest unused label. Passing
    ''' BeamRefs copies its items, so later changes to the caller's list do not reach this node.
    ''' </summary>
    Public Sub New(doc As RhinoDoc, Optional Label As Integer = -1, Optional BeamRefs As List(Of Integer) = Nothing)
        Me.PointObj = Nothing
        _BeamReferences = New List(Of Integer)
        If Label = -1 Then
            _Label = NextAvailableNodeLabel(doc)
        Else
            _Label = Label
        End If
        _TransX = ConstraintType.free
        _TransY = ConstraintType.free
        _TransZ = ConstraintType.free
        _RotX = ConstraintType.free
        _RotY = ConstraintType.free
        _RotZ = ConstraintType.free
        _TransXVal = 0.0
        _TransYVal = 0.0
        _TransZVal = 0.0
        _RotXVal = 0.0
        _RotYVal = 0.0
        _RotZVal = 0.0
        If BeamRefs Is Nothing Then
            Me.BeamReferences = New List(Of Integer)
        Else
            _BeamReferences.AddRange(BeamRefs)
        End If
    End Sub
#End Region

#Region "Properties & Enums"
    ''' <summary>
    ''' The numeric values matter. ToString builds its six-digit code from them, and Write stores
    ''' them as Short. For example, fixed=0 and free=1 make an all-free node "111111". Changing a
    ''' value would change the saved files and the annotation codes.
    ''' </summary>
    Public Enum ConstraintType As Short
        fixed = 0
        free = 1
        spring = 2
        forced = 3
        various = 9
    End Enum

    Public Property PointObj() As PointObject
        Get
            Return _PointObj
        End Get
        Set(value As PointObject)
            _PointObj = value
        End Set
    End Property


    Public Property ID As Integer
        Get
            Return _Label
        End Get
        Set(value As Integer)
            _Label = value
        End Set
    End Property


    Public Property BeamReferences As List(Of Integer)
        Get
            Return _BeamReferences
        End Get
        Set(value As List(Of Integer))
            _BeamReferences = value
        End Set
    End Property


    Public Property TranslationX As ConstraintType
        Get
            Return _TransX
        End Get
        Set(value As ConstraintType)
            _TransX = value
        End Set
    End Property

    Public Property TranslationY As ConstraintType
        Get
            Return _TransY
        End Get
        Set(value As ConstraintType)
            _TransY = value
        End Set
    End Property

    Public Property TranslationZ As ConstraintType
        Get
            Return _TransZ
        End Get
        Set(value As ConstraintType)
            _TransZ = value
        End Set
    End Property

    Public Property RotationX As ConstraintType
        Get
            Return _RotX
        End Get
        Set(value As ConstraintType)
            _RotX = value
        End Set
    End Property

    Public Property RotationY As ConstraintType
        Get
            Return _RotY
        End Get
        Set(value As ConstraintType)
            _RotY = value
        End Set
    End Property

    Public Property RotationZ As ConstraintType
        Get
            Return _RotZ
        End Get
        Set(value As ConstraintType)
            _RotZ = value
        End Set
    End Property

    Public Property TranslationXVal As Double
        Get
            Return _TransXVal
        End Get
        Set(value As Double)
            _TransXVal = value
        End Set
    End Property

    ''' <summary>
    ''' Parses with CDbl, so the current culture's decimal separator applies. Text that cannot be
    ''' converted, such as "abc", sets the value to 0.0 and does not raise an error. The other five
    ''' ...ValString setters work the same way.
    ''' </summary>
    Public WriteOnly Property TranslationXValString As String
        Set(value As String)
            Try
                _TransXVal = CDbl(value)
            Catch e As Exception
                _TransXVal = 0.0
            End Try
        End Set
    End Property

    Public Property TranslationYVal As Double
        Get
            Return _TransYVal
        End Get
        Set(value As Double)
            _TransYVal = value
        End Set
    End Property

    Public WriteOnly Property TranslationYValString As String
        Set(value As String)
            Try
                _TransYVal = CDbl(value)
            Catch e As Exception
                _TransYVal = 0.0
            End Try
        End Set
    End Property

    Public Property TranslationZVal As Double
        Get
            Return _TransZVal
        End Get
        Set(value As Double)
            _TransZVal = value
        End Set
    End Property

    Public WriteOnly Property TranslationZValString As String
        Set(value As String)
            Try
                _TransZVal = CDbl(value)
            Catch e As Exception
                _TransZVal = 0.0
            End Try
        End Set
    End Property

    Public Property RotationXVal As Double
        Get
            Return _RotXVal
        End Get
        Set(value As Double)
            _RotXVal = value
        End Set
    End Property

    Public WriteOnly Property RotationXValString As String
        Set(value As String)
            Try
                _RotXVal = CDbl(value)
            Catch e As Exception
                _RotXVal = 0.0
            End Try
        End Set
    End Property

    Public Property RotationYVal As Double
        Get
            Return _RotYVal
        End Get
        Set(value As Double)
            _RotYVal = value
        End Set
    End Property

    Public WriteOnly Property RotationYValString As String
        Set(value As String)
            Try
                _RotYVal = CDbl(value)
            Catch e As Exception
                _RotYVal = 0.0
            End Try
        End Set
    End Property

    Public Property RotationZVal As Double
        Get
            Return _RotZVal
        End Get
        Set(value As Double)
            _RotZVal = value
        End Set
    End Property

    Public WriteOnly Property RotationZValString As String
        Set(value As String)
            Try
                _RotZVal = CDbl(value)
            Catch e As Exception
                _RotZVal = 0.0
            End Try
        End Set
    End Property

    Public Property AnnotationColor As System.Drawing.Color
        Get
            Return _AnnotationColor
        End Get
        Set(value As System.Drawing.Color)
            _AnnotationColor = value
        End Set
    End Property

    ''' <summary>
    ''' Only the label is checked. Constraint values and the point link play no part in this.
    ''' </summary>
    Public ReadOnly Property DataIsAcceptable As Boolean
        Get
            Return _Label >= 0
        End Get
    End Property

    ''' <summary>
    ''' Text that Rhino shows to describe this user data.
    ''' </summary>
    Public Overrides ReadOnly Property Description As String
        Get
            Return "RB Node Properties"
        End Get
    End Property

    ''' <summary>
    ''' Builds the six-digit code in the order TX TY TZ RX RY RZ. For example, translations free and
    ''' rotations fixed gives "111000", which is shown as "RotationFixed". A code that matches no
    ''' named case is printed in full. For instance, only TranslationX fixed and the rest free gives
    ''' "t011.r111". Calling this also sets AnnotationColor from the settings: named cases get their
    ''' own colour and everything else gets ColorOthers.
    ''' </summary>
    Public Overloads Function ToString(ShowLabel As Boolean, ShowConstraints As Boolean) As String
        _AnnotationColor = My.Settings.ColorOthers
        Dim ConstraintString As String = ""
        Dim FullCode As String = CInt(TranslationX) & CInt(TranslationY) & CInt(TranslationZ) & CInt(RotationX) & CInt(RotationY) & CInt(RotationZ)
        If FullCode = "111000" Then
            ConstraintString = "RotationFixed"
            _AnnotationColor = My.Settings.ColorRotationFixed
        ElseIf FullCode = "000111" Then
            ConstraintString = "TranslationFixed"
            _AnnotationColor = My.Settings.ColorTranslationFixed
        ElseIf FullCode = "111111" Then
            ConstraintString = "Free"
            _AnnotationColor = My.Settings.ColorFree
        ElseIf FullCode = "000000" Then
            ConstraintString = "Fixed"
            _AnnotationColor = My.Settings.ColorFixed
        Else
            ConstraintString = "t" & CInt(TranslationX) & CInt(TranslationY) & CInt(TranslationZ) & ".r" & CInt(RotationX) & CInt(RotationY) & CInt(RotationZ)
        End If
        ' When both flags are False, the result is a single space rather than an empty string.
        If ShowLabel = True And ShowConstraints Then
            ToString = "#" & ID & "  (" & ConstraintString & ")"
        ElseIf ShowLabel = True And ShowConstraints = False Then
            ToString = "#" & ID
        ElseIf ShowLabel = False And ShowConstraints Then
            ToString = ConstraintString
        Else
            ToString = " "
        End If
    End Function

    ''' <summary>
    ''' The default text shows both the label and the constraints, for example "#4  (Fixed)".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.ToString(True, True)
    End Function

    ''' <summary>
    ''' Called when the user data is copied along with its owner. A source of another type leaves
    ''' this instance unchanged. The label is copied, not renewed, so the duplicate has the same
    ''' label as the source until it is relabelled.
    ''' </summary>
    Protected Overrides Sub OnDuplicate(source As UserData)
        Dim node As RBT_NodeDataClass = TryCast(source, RBT_NodeDataClass)
        If node Is Nothing Then
            Exit Sub
        End If
        _Label = node.ID
        _TransX = node.TranslationX
        _TransY = node.TranslationY
        _TransZ = node.TranslationZ
        _RotX = node.RotationX
        _RotY = node.RotationY
        _RotZ = node.RotationZ
        _TransXVal = node.TranslationXVal
        _TransYVal = node.TranslationYVal
        _TransZVal = node.TranslationZVal
        _RotXVal = node.RotationXVal
        _RotYVal = node.RotationYVal
        _RotZVal = node.RotationZVal
        ' The duplicate receives a copy of the source's list, so each node keeps its own beam
        ' references. The point object and the annotation colour are not carried over.
        _BeamReferences = New List(Of Integer)(node.BeamReferences)
    End Sub

    ''' <summary>
    ''' Always True, so node data is saved with every document.
    ''' </summary>
    Public Overrides ReadOnly Property ShouldWrite As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The label is required. Without it, or without a dictionary, the read fails. Missing
    ''' constraint kinds default to free. Missing numeric values become NaN rather than the 0.0 the
    ''' constructors use, so code that reads them should be ready for NaN. The keys must match the
    ''' ones Write uses.
    ''' </summary>
    Protected Overrides Function Read(archive As BinaryArchiveReader) As Boolean
        Dim dict As ArchivableDictionary = archive.ReadDictionary()
        If dict Is Nothing Then
            Return False
        End If
        If dict.ContainsKey("Label") Then
            ' The dictionary value is converted to the field's type on assignment. Constraints
            ' stored as Short come back as enum values this way.
            _Label = dict("Label")
        Else
            Return False
        End If
        If dict.ContainsKey("TransX") Then
            _TransX = dict("TransX")
        Else
            _TransX = ConstraintType.free
        End If
        If dict.ContainsKey("TransY") Then
            _TransY = dict("TransY")
        Else
            _TransY = ConstraintType.free
        End If
        If dict.ContainsKey("TransZ") Then
            _TransZ = dict("TransZ")
        Else
            _TransZ = ConstraintType.free
        End If
        If dict.ContainsKey("RotX") Then
            _RotX = dict("RotX")
        Else
            _RotX = ConstraintType.free
        End If
        If dict.ContainsKey("RotY") Then
            _RotY = dict("RotY")
        Else
            _RotY = ConstraintType.free
        End If
        If dict.ContainsKey("RotZ") Then
            _RotZ = dict("RotZ")
        Else
            _RotZ = ConstraintType.free
        End If
        If dict.ContainsKey("TransXVal") Then
            _TransXVal = dict("TransXVal")
        Else
            _TransXVal = Double.NaN
        End If
        If dict.ContainsKey("TransYVal") Then
            _TransYVal = dict("TransYVal")
        Else
            _TransYVal = Double.NaN
        End If
        If dict.ContainsKey("TransZVal") Then
            _TransZVal = dict("TransZVal")
        Else
            _TransZVal = Double.NaN
        End If
        If dict.ContainsKey("RotXVal") Then
            _RotXVal = dict("RotXVal")
        Else
            _RotXVal = Double.NaN
        End If
        If dict.ContainsKey("RotYVal") Then
            _RotYVal = dict("RotYVal")
        Else
            _RotYVal = Double.NaN
        End If
        If dict.ContainsKey("RotZVal") Then
            _RotZVal = dict("RotZVal")
        Else
            _RotZVal = Double.NaN
        End If
        ' The list is rebuilt on every read. For example, "3;7;12" gives [3, 7, 12]. The empty
        ' string written for an empty list gives no entries, because empty parts are dropped.
        _BeamReferences = New List(Of Integer)
        If dict.ContainsKey("BeamRefString") Then
            For Each s As String In TryCast(dict("BeamRefString"), String).Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                _BeamReferences.Add(CInt(s))
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Constraint kinds are stored as Short and beam labels as one text joined by ";". PointObj and
    ''' AnnotationColor are not written. Any key added here needs a matching branch in Read.
    ''' </summary>
    Protected Overrides Function Write(archive As BinaryArchiveWriter) As Boolean
        Dim dict As New ArchivableDictionary(1, "RBTNodesProperties")
        dict.Set("BeamRefString", String.Join(";", _BeamReferences))
        dict.Set("Label", _Label)
        dict.Set("TransX", CShort(_TransX))
        dict.Set("TransY", CShort(_TransY))
        dict.Set("TransZ", CShort(_TransZ))
        dict.Set("RotX", CShort(_RotX))
        dict.Set("RotY", CShort(_RotY))
        dict.Set("RotZ", CShort(_RotZ))
        dict.Set("TransXVal", _TransXVal)
        dict.Set("TransYVal", _TransYVal)
        dict.Set("TransZVal", _TransZVal)
        dict.Set("RotXVal", _RotXVal)
        dict.Set("RotYVal", _RotYVal)
        dict.Set("RotZVal", _RotZVal)
        archive.WriteDictionary(dict)
        Return True
    End Function
#End Region

#Region "Functions & Subs to interact with Rhino Document"
    ''' <summary>
    ''' Writes this instance onto the given object. The object reference itself is never replaced,
    ''' even though it is passed ByRef.
    ''' </summary>
    Public Function WriteToObject(ByRef NodeRHObject As RhinoObject) As Boolean
        Return WriteToObject(NodeRHObject, Me)
    End Function

    ''' <summary>
    ''' Works on a copy of the attributes. It removes the node data found there, adds NodeData, and
    ''' then commits the copy through ModifyAttributes. The result is False when the object is not a
    ''' point, when it has no document, or when either the add or the modify is refused. In those
    ''' cases the document is left unchanged.
    ''' </summary>
    Public Shared Function WriteToObject(ByRef NodeRHObject As RhinoObject, NodeData As RBT_NodeDataClass) As Boolean
        If NodeRHObject Is Nothing Then Return False
        Dim doc As RhinoDoc = NodeRHObject.Document
        If NodeRHObject.ObjectType <> ObjectType.Point OrElse doc Is Nothing Then
            Return False
        End If
        Dim NewAttributes As ObjectAttributes = NodeRHObject.Attributes.Duplicate
        If ContainsDataType(NewAttributes.UserData, GetType(RBT_NodeDataClass)) Then _
            NewAttributes.UserData.Remove(NewAttributes.UserData.Find(GetType(RBT_NodeDataClass)))
        If Not NewAttributes.UserData.Add(NodeData) Then Return False
        If Not doc.Objects.ModifyAttributes(NodeRHObject.Id, NewAttributes, True) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Looks in the object's attributes first and then in its geometry's user data. When data is
    ''' found, its PointObj is set to the object as a side effect. Non-points always give Nothing.
    ''' </summary>
    Public Shared Function GetRBTNodeData(Obj As RhinoObject) As RBT_NodeDataClass
        If Obj Is Nothing OrElse Obj.ObjectType <> ObjectType.Point Then Return Nothing
        Dim NodeData As RBT_NodeDataClass = TryCast(Obj.Attributes.UserData.Find(GetType(RBT_NodeDataClass)), RBT_NodeDataClass)
        If NodeData Is Nothing Then NodeData = TryCast(Obj.Geometry.UserData.Find(GetType(RBT_NodeDataClass)), RBT_NodeDataClass)
        If Not NodeData Is Nothing Then NodeData.PointObj = TryCast(Obj, PointObject)
        Return NodeData
    End Function

    ''' <summary>
    ''' True only when node data exists and its label is zero or greater.
    ''' </summary>
    Public Shared Function HasValidRBTNodeData(Obj As RhinoObject) As Boolean
        Dim NodeData As RBT_NodeDataClass = GetRBTNodeData(Obj)
        If NodeData Is Nothing OrElse NodeData.DataIsAcceptable = False Then Return False
        Return True
    End Function

    ''' <summary>
    ''' A null doc falls back to the active document. Only objects on the Nodes layer are looked at,
    ''' and the layer is never created here. A missing layer gives an empty list. An object counts
    ''' when its selection state is nonzero and it holds valid node data.
    ''' </summary>
    Public Shared Function GetSelectedRBTNodes(doc As RhinoDoc) As List(Of RhinoObject)
        If doc Is Nothing Then doc = RhinoDoc.ActiveDoc
        Dim ListOfSelectedNodes As New List(Of RhinoObject)
        Dim NodeLayer As Layer = GetNodeLayer(doc, False)
        If NodeLayer Is Nothing Then Return New List(Of RhinoObject)
        Dim NodesInLayer() As RhinoObject = doc.Objects.FindByLayer(NodeLayer)
        For Each CurrentNode As RhinoObject In NodesInLayer
            If CurrentNode.IsSelected(False) > 0 And HasValidRBTNodeData(CurrentNode) = True Then ListOfSelectedNodes.Add(CurrentNode)
        Next
        Return ListOfSelectedNodes
    End Function

    ''' <summary>
    ''' Lists the point objects on the Nodes layer that carry valid node data. Unlike
    ''' GetSelectedRBTNodes, there is no fallback for a null doc.
    ''' </summary>
    Public Shared Function GetExistingRBTNodes(doc As RhinoDoc) As List(Of RhinoObject)
        Dim ListOfExistingNodes As New List(Of RhinoObject)
        Dim NodeLayer As Layer = GetNodeLayer(doc, False)
        If NodeLayer Is Nothing Then Return New List(Of RhinoObject)
        Dim NodesInLayer() As RhinoObject = doc.Objects.FindByLayer(NodeLayer)
        For Each CurrentNode As RhinoObject In NodesInLayer
            If HasValidRBTNodeData(CurrentNode) = True Then ListOfExistingNodes.Add(CurrentNode)
        Next
        Return ListOfExistingNodes
    End Function

    ''' <summary>
    ''' Returns the smallest label, starting at 1, that no existing node uses. For example, labels
    ''' 1, 2 and 4 give 3. Every candidate rescans all the nodes, so the time taken grows with both
    ''' the node count and the first gap. Label 0 is never returned.
    ''' </summary>
    Public Shared Function NextAvailableNodeLabel(doc As RhinoDoc) As Integer
        Dim AvailableNumber As Integer = 1
        While True
            Dim LabelUsed As Boolean = False
            For Each ExistingNode As RhinoObject In GetExistingRBTNodes(doc)
                If GetRBTNodeData(ExistingNode).ID = AvailableNumber Then LabelUsed = True
            Next
            If LabelUsed = False Then Exit While
            AvailableNumber += 1
        End While
        Return AvailableNumber
    End Function

    ''' <summary>
    ''' Returns the node's point geometry, or Nothing when no node has that label.
    ''' </summary>
    Public Shared Function FindNodePoint(Label As Integer, doc As RhinoDoc) As Point
        Dim NodeObj As RhinoObject = FindNodeObj(Label, doc)
        If NodeObj Is Nothing OrElse NodeObj.ObjectType <> ObjectType.Point Then Return Nothing
        Return TryCast(NodeObj.Geometry, Point)
    End Function

    ''' <summary>
    ''' When several nodes share a label, the first one found on the layer is returned.
    ''' </summary>
    Public Shared Function FindNodeObj(Label As Integer, doc As RhinoDoc) As RhinoObject
        For Each ExistingNode As RhinoObject In GetExistingRBTNodes(doc)
            If ExistingNode.ObjectType = ObjectType.Point AndAlso TypeOf ExistingNode.Geometry Is Point Then
                If GetRBTNodeData(ExistingNode).ID = Label Then Return ExistingNode
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The mapping is: all six fixed gives "RI". Translations fixed with all rotations free gives
    ''' "RO". Everything fixed except RotationY free gives "PY". Everything fixed except RotationZ
    ''' free gives "PZ". Any other mix, including spring or forced, gives "NU". For example, fixed,
    ''' fixed, fixed, fixed, free, fixed gives "PY".
    ''' </summary>
    Public Function GetRDM7_NodeDoF() As String
        Dim NodeDof As String
        If RotationX = ConstraintType.fixed AndAlso RotationY = ConstraintType.fixed AndAlso RotationZ = ConstraintType.fixed AndAlso TranslationX = ConstraintType.fixed AndAlso TranslationY = ConstraintType.fixed AndAlso TranslationZ = ConstraintType.fixed Then
            NodeDof = "RI"
        ElseIf RotationX = ConstraintType.free AndAlso RotationY = ConstraintType.free AndAlso RotationZ = ConstraintType.free AndAlso TranslationX = ConstraintType.fixed AndAlso TranslationY = ConstraintType.fixed AndAlso TranslationZ = ConstraintType.fixed Then
            NodeDof = "RO"
        ElseIf RotationX = ConstraintType.fixed AndAlso RotationY = ConstraintType.free AndAlso RotationZ = ConstraintType.fixed AndAlso TranslationX = ConstraintType.fixed AndAlso TranslationY = ConstraintType.fixed AndAlso TranslationZ = ConstraintType.fixed Then
            NodeDof = "PY"
        ElseIf RotationX = ConstraintType.fixed AndAlso RotationY = ConstraintType.fixed AndAlso RotationZ = ConstraintType.free AndAlso TranslationX = ConstraintType.fixed AndAlso TranslationY = ConstraintType.fixed AndAlso TranslationZ = ConstraintType.fixed Then
            NodeDof = "PZ"
        Else
            NodeDof = "NU"
        End If
        Return NodeDof
    End Function
#End Region

#Region "Functions & Subs to interact with Rhino Document"
    ''' <summary>
    ''' Finds the layer by its full path. When CreateMissingLayer is set, all the RBT layers are
    ''' created and the search runs again. Otherwise a missing layer gives Nothing, which the other
    ''' helpers use to mean "no nodes".
    ''' </summary>
    Public Shared Function GetNodeLayer(doc As RhinoDoc, CreateMissingLayer As Boolean) As Layer
        Dim LayerIndex As Integer = FindByFullPath(doc.Layers, "Beam Calculation::Nodes", -1)
        If LayerIndex = -1 Then
            If CreateMissingLayer Then
                RhinoApp.WriteLine("RBT: Creating ""Nodes"" layer...")
                RBT_Common.CreateRBTLayers(doc)
                LayerIndex = FindByFullPath(doc.Layers, "Beam Calculation::Nodes", -1)
            Else
                Return Nothing
            End If
        End If
        Return doc.Layers(LayerIndex)
    End Function

    ''' <summary>
    ''' First pass: each node not yet grouped gathers the other ungrouped nodes that lie closer than
    ''' Tolerance to it. For example, nodes 3 and 8 that are 0.0005 apart form the group [3, 8].
    ''' Grouping is measured only from each group's first node, so a chain of nearby points is not
    ''' joined end to end. AlreadyChecked tracks labels, not object ids. Because of that, nodes with
    ''' the same label are never grouped with each other.
    ''' </summary>
    Public Shared Function MergeOverlappedNodes(doc As RhinoDoc, Optional Tolerance As Double = 0.001) As Result
        CreateRBTLayers(doc)
        Dim ListOfOverlappedNodes As New List(Of List(Of RhinoObject))
        Dim AlreadyChecked As New List(Of Integer)
        RhinoApp.Write("Looking for Overlapping nodes...")
        For Each ExistingNode As RhinoObject In GetExistingRBTNodes(doc)
            If AlreadyChecked.Contains(GetRBTNodeData(ExistingNode).ID) Then Continue For
            If ExistingNode.ObjectType <> ObjectType.Point Then Continue For
            Dim CurrentPoint As Point = TryCast(ExistingNode.Geometry, Point)
            If CurrentPoint Is Nothing Then Continue For
            Dim MergeNodesGroup As New List(Of RhinoObject) From {ExistingNode}
            For Each OtherNode As RhinoObject In GetExistingRBTNodes(doc)
                If AlreadyChecked.Contains(GetRBTNodeData(OtherNode).ID) Then Continue For
                If ExistingNode.Id = OtherNode.Id Then Continue For
                If OtherNode.ObjectType <> ObjectType.Point Then Continue For
                Dim OtherPoint As Point = TryCast(OtherNode.Geometry, Point)
                If OtherPoint Is Nothing Then Continue For
                ' The label check also keeps two nodes with the same label out of one group, even
                ' when they lie at the same point.
                If CurrentPoint.Location.DistanceTo(OtherPoint.Location) < Tolerance And GetRBTNodeData(ExistingNode).ID <> GetRBTNodeData(OtherNode).ID Then
                    MergeNodesGroup.Add(OtherNode)
                    AlreadyChecked.Add(GetRBTNodeData(OtherNode).ID)
                End If
            Next
            ' A node with no close neighbour forms a group of one and is not merged.
            If MergeNodesGroup.Count >= 2 Then ListOfOverlappedNodes.Add(MergeNodesGroup)
            AlreadyChecked.Add(GetRBTNodeData(ExistingNode).ID)
        Next
        RhinoApp.WriteLine("    {0} overlapped nodes detected", ListOfOverlappedNodes.Count)

        'Merging the overlapped nodes
        RhinoApp.Write("Removing duplicated nodes...")
        For Each NodesGroup As List(Of RhinoObject) In ListOfOverlappedNodes
            ' The first node in each group is kept, and its label replaces the other labels in the
            ' beams. In the example above, beams that used 8 now use 3, and node 8 is deleted.
            Dim NewID As Integer = GetRBTNodeData(NodesGroup(0)).ID
            'We delete all the nodes excluding the first, but before that, we change the beam references
            For OldNodeIndex As Integer = 1 To NodesGroup.Count - 1
                'Changing the IDs in beams references before deleting nodes
                For Each BeamObj As RhinoObject In GetExistingRBTBeams(doc)
                    ' Every curve beam is written back, whether or not one of its labels changed.
                    If BeamObj.ObjectType <> ObjectType.Curve Then Continue For
                    Dim BeamData As RBT_BeamDataClass = GetRBTBeamData(BeamObj)
                    ' Each duplicate's label is read before that node is deleted, which is why the
                    ' beams are relabelled first.
                    If BeamData.Label1stNode = GetRBTNodeData(NodesGroup(OldNodeIndex)).ID Then
                        BeamData.Label1stNode = NewID
                    End If
                    If BeamData.Label2ndNode = GetRBTNodeData(NodesGroup(OldNodeIndex)).ID Then
                        BeamData.Label2ndNode = NewID
                    End If
                    'Overwriting the beamdata
                    BeamData.WriteToObject(BeamObj)
                Next
                'Deleting the duplicated node
                doc.Objects.Delete(NodesGroup.Item(OldNodeIndex), True)
            Next
        Next
        ' Always returns Success, whatever was found.
        RhinoApp.WriteLine("    Done")
        Return Result.Success
    End Function


    ''' <summary>
    ''' Finds attached beams by comparing this node's label with each beam's end labels. The
    ''' BeamReferences list is not used here.
    ''' </summary>
    Public Function FindAttachedBeams(doc As RhinoDoc) As List(Of RhinoObject)
        Dim ListOfAttachedBeams As New List(Of RhinoObject)
        For Each BeamObj As RhinoObject In GetExistingRBTBeams(doc)
            Dim BeamData As RBT_BeamDataClass = GetRBTBeamData(BeamObj)
            If BeamData.Label1stNode = ID Or BeamData.Label2ndNode = ID Then
                ListOfAttachedBeams.Add(BeamObj)
            End If
        Next
        Return ListOfAttachedBeams
    End Function


    ''' <summary>
    ''' The first pass collects labels seen more than once. The second pass returns every node
    ''' carrying one of those labels, including the first one seen. For example, labels 5, 5 and 7
    ''' return both nodes labelled 5. The progress meter is sized at twice the node count because
    ''' each pass moves it one step per node. The ids of the returned objects are printed to the
    ''' command line.
    ''' </summary>
    Public Shared Function DetectNodesErrors(Optional doc As RhinoDoc = Nothing) As List(Of RhinoObject)
        If doc Is Nothing Then doc = RhinoDoc.ActiveDoc
        Dim ListOfNodes As List(Of RhinoObject) = GetExistingRBTNodes(doc)
        StatusBar.ShowProgressMeter(0, ListOfNodes.Count * 2, "Checking for duplicated Nodes", True, True)
        Dim NodeLabels As New List(Of Integer)
        Dim DuplicatLabels As New List(Of Integer)
        For Each CurrentNode As RhinoObject In ListOfNodes
            StatusBar.UpdateProgressMeter(1, False)
            Dim NodeData As RBT_NodeDataClass = GetRBTNodeData(CurrentNode)
            If NodeLabels.Contains(NodeData.ID) Then
                DuplicatLabels.Add(NodeData.ID)
            Else
                NodeLabels.Add(NodeData.ID)
            End If
        Next
        Dim ErrorNodes As New List(Of RhinoObject)
        For Each CurrentNode As RhinoObject In ListOfNodes
            StatusBar.UpdateProgressMeter(1, False)
            Dim NodeData As RBT_NodeDataClass = GetRBTNodeData(CurrentNode)
            'Find the Node with the wrong Label
            If DuplicatLabels.Contains(NodeData.ID) Then
                ErrorNodes.Add(CurrentNode)
            End If
        Next
        StatusBar.HideProgressMeter()
        If ErrorNodes.Count > 0 Then
            RhinoApp.WriteLine("RBT_Error: There are {0} duplicated nodes:", ErrorNodes.Count)
            For Each item As RhinoObject In ErrorNodes
                RhinoApp.WriteLine(item.Id.ToString)
            Next
        End If
        Return ErrorNodes
    End Function

#End Region

#Region "IClonable parts"

    ''' <summary>
    ''' Copies only the constraint kinds and values. When CreateNewLabel is False, this instance
    ''' keeps its own label rather than taking the original's. Beam references, PointObj and
    ''' AnnotationColor are left unchanged.
    ''' </summary>
    Public Sub Clone(Original As RBT_NodeDataClass, doc As RhinoDoc, Optional CreateNewLabel As Boolean = True)
        If CreateNewLabel = True Then
            _Label = NextAvailableNodeLabel(doc)
        End If
        _TransX = Original.TranslationX
        _TransY = Original.TranslationY
        _TransZ = Original.TranslationZ
        _RotX = Original.RotationX
        _RotY = Original.RotationY
        _RotZ = Original.RotationZ
        _TransXVal = Original.TranslationXVal
        _TransYVal = Original.TranslationYVal
        _TransZVal = Original.TranslationZVal
        _RotXVal = Original.RotationXVal
        _RotYVal = Original.RotationYVal
        _RotZVal = Original.RotationZVal
    End Sub

#End Region

    ''' <summary>
    ''' Adding a label that is already in the list does nothing.
    ''' </summary>
    Public Sub AddBeamReference(BeamLabel As Integer)
        If Not _BeamReferences.Contains(BeamLabel) Then _BeamReferences.Add(BeamLabel)
    End Sub

    Public Sub AddBeamReferences(BeamLabels As List(Of Integer))
        For Each label As Integer In BeamLabels
            AddBeamReference(label)
        Next
    End Sub

    ''' <summary>
    ''' Removes one occurrence of the label. A label that is not in the list leaves the list
    ''' unchanged.
    ''' </summary>
    Public Sub RemoveBeamReference(BeamLabel As Integer)
        _BeamReferences.Remove(BeamLabel)
    End Sub

    ''' <summary>
    ''' Creates a layer for node annotations into beam_calculation layer
    ''' </summary>
    ''' <param name="doc"></param>
    ''' <returns></returns>
    <Obsolete("The annotations are not added to the doc anymore", True)>
    Public Shared Function GetNodesAnnotationLayer(doc As RhinoDoc) As Layer
        ' Marked obsolete with the error flag, so any call to this function stops the build. When
        ' it runs, it first makes sure the RBT layers exist and then looks for the Display
        ' sub-layer.
        CreateRBTLayers(doc)
        Dim LayerIndex As Integer = FindByFullPath(doc.Layers, "Beam Calculation::Nodes::Display")
        If LayerIndex < 0 Or LayerIndex > doc.Layers.ActiveCount Then
            RhinoApp.WriteLine("RBT_Error: ""Nodes::Display"" layer is missing")
            Return Nothing
        End If
        Dim AnnotationLayer As Layer = doc.Layers(LayerIndex)
        If AnnotationLayer Is Nothing Then
            RhinoApp.WriteLine("RBT_Error: ""Nodes::Display"" layer is missing")
            Return Nothing
        End If
        Return AnnotationLayer
    End Function


    ''' <summary>
    ''' Resets both outputs, then returns the first node on the layer whose point is strictly closer
    ''' than Tolerance, 0.1 by default. When several nodes lie inside the tolerance, the layer's
    ''' order decides which one is returned. On False, both outputs stay Nothing.
    ''' </summary>
    Public Shared Function FindNodeAtLocation(doc As RhinoDoc, Location As Point3d, ByRef NodeObj As RhinoObject, Optional ByRef NodeData As RBT_NodeDataClass = Nothing, Optional Tolerance As Double = 0.1) As Boolean
        NodeObj = Nothing
        NodeData = Nothing
        For Each ExistingNode As RhinoObject In GetExistingRBTNodes(doc)
            If ExistingNode.ObjectType <> ObjectType.Point Then Continue For
            Dim ExistingPoint As Point = TryCast(ExistingNode.Geometry, Point)
            If ExistingPoint Is Nothing Then Continue For
            If ExistingPoint.Location.DistanceTo(Location) < Tolerance Then
                NodeData = GetRBTNodeData(ExistingNode)
                NodeObj = ExistingNode
                Return True
            End If
        Next
        Return False
    End Function
#Region "RBTNodeObject Class"
    ''' <summary>
    ''' A GetObject whose filter accepts only point objects on the Nodes layer that carry node data.
    ''' It lets commands restrict picking to nodes.
    ''' </summary>
    Public Class GetNodeObject
        Inherits GetObject
        Private ReadOnly doc As RhinoDoc
        Private ReadOnly _NodeLayerIndex As Integer
        ''' <summary>
        ''' The layer index is taken once, from the active document, when the object is built. A
        ''' Nodes layer added later is not seen by this instance.
        ''' </summary>
        Public Sub New()
            doc = RhinoDoc.ActiveDoc
            Dim NodeLayer = RBT_NodeDataClass.GetNodeLayer(doc, False)
            If NodeLayer Is Nothing Then
                _NodeLayerIndex = -1
            Else
                _NodeLayerIndex = Index(NodeLayer)
            End If
        End Sub
        ''' <summary>
        ''' When no Nodes layer existed at construction, every object is rejected. Otherwise three
        ''' things are required: point geometry, the matching layer index, and node data that can be
        ''' found. The label's validity is not checked.
        ''' </summary>
        Public Overrides Function CustomGeometryFilter(rhObject As RhinoObject, geometry As GeometryBase, componentIndex As ComponentIndex) As Boolean
            If _NodeLayerIndex < 0 Then
                Return False
            End If
            If Not rhObject Is Nothing AndAlso Not geometry Is Nothing Then
                Dim PointData As Point = TryCast(rhObject.Geometry, Point)
                Dim NodeData As RBT_NodeDataClass = RBT_NodeDataClass.GetRBTNodeData(rhObject)
                If Not PointData Is Nothing AndAlso _NodeLayerIndex = rhObject.Attributes.LayerIndex AndAlso Not NodeData Is Nothing Then
                    Return True
                End If
            End If
            Return False
        End Function
    End Class
#End Region

End Class
End Namespace
