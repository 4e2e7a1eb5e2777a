' XML-serializable classes describing beam partition sets and boundary-condition cases for a
' model. A partition set built from an ID wraps exactly one subset, and that subset lists its beam
' IDs as a comma-separated string. For boundary conditions, projectModelBcCases owns a single case
' and forwards additions to it. The case keeps an array of conditions, each pairing six per-axis
' constraints with a comma-separated node list. Adding constraints merges into an existing
' condition with identical axes or creates one with the lowest free id, and FindByNodeID reverses
' that mapping by parsing the node strings. Each per-axis class hides its value from the XML when
' the value is NaN.
Imports System.Xml.Serialization
Namespace RhinoBeamTools
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModelsModelPartitionSet

    Private subsetsField() As projectModelsModelPartitionSetSubset

    Private idField As Integer

    Private nameField As String

    ''' <summary>
    ''' Serialized as a wrapper element "subsets" holding repeated "subset" items; with IsNullable
    ''' False, a Nothing entry is written without an xsi:nil marker.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("subset", IsNullable:=False)>
    Public Property subsets() As projectModelsModelPartitionSetSubset()
        Get
            Return Me.subsetsField
        End Get
        Set(ByVal value As projectModelsModelPartitionSetSubset())
            Me.subsetsField = value
        End Set
    End Property

    ''' <summary>
    ''' Backs the col attribute; holds the colour string exactly as given, with no validation of its
    ''' format.
    ''' </summary>
    Private colField As String

    ''' <summary>
    ''' The set id and the id of its single subset are both 100*ID+1, so ID=3 gives 301 for each.
    ''' The subset is named "SubSet_" plus Name and shares the set's colour, and setItems {4,7,9}
    ''' become the beams string "4,7,9".
    ''' </summary>
    Public Sub New(ID As Integer, setItems() As Integer, Name As String, Color As String)
        Me.subsetsField = {New projectModelsModelPartitionSetSubset(100 * ID + 1, setItems, "SubSet_" & Name, Color)}
        Me.idField = 100 * ID + 1
        Me.nameField = Name
        Me.colField = Color
    End Sub
    ''' <summary>
    ''' Parameterless constructor required by XmlSerializer; it starts with an empty subset array
    ''' rather than Nothing, so a set read without subsets still enumerates safely.
    ''' </summary>
    Public Sub New()
        subsetsField = New projectModelsModelPartitionSetSubset() {}
        idField = 1
        nameField = "UnNamedSet"
        colField = "#FFDAA520"
    End Sub

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property id() As Integer
        Get
            Return Me.idField
        End Get
        Set(ByVal value As Integer)
            Me.idField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property col() As String
        Get
            Return Me.colField
        End Get
        Set(ByVal value As String)
            Me.colField = value
        End Set
    End Property
End Class

<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModelsModelPartitionSetSubset

    Private idField As Integer

    Private nameField As String

    Private colField As String

    Private beamsField As String

    ''' <summary>
    ''' colField is first set to the default and then overwritten through the col property, so the
    ''' Color argument wins. beamsField becomes the comma-joined Items, so {12,15} gives "12,15" and
    ''' an empty array gives "".
    ''' </summary>
    Public Sub New(ID As Integer, Items() As Integer, Name As String, Color As String)
        colField = "#FFDAA520"
        beamsField = String.Join(",", Items)
        nameField = Name
        col = Color
        idField = ID
    End Sub
    ''' <summary>
    ''' Used by XmlSerializer; attributes present in the XML overwrite these defaults, and an empty
    ''' beams string means no beams.
    ''' </summary>
    Public Sub New()
        colField = "#FFDAA520"
        beamsField = ""
        nameField = "UnNamed"
        col = "#FFDAA520"
        idField = 0
    End Sub

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property id() As Integer
        Get
            Return Me.idField
        End Get
        Set(ByVal value As Integer)
            Me.idField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property col() As String
        Get
            Return Me.colField
        End Get
        Set(ByVal value As String)
            Me.colField = value
        End Set
    End Property

    ''' <summary>
    ''' Stored and serialized as one comma-separated attribute string rather than an array of IDs,
    ''' so callers must split it to get numbers back.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property beams() As String
        Get
            Return Me.beamsField
        End Get
        Set(ByVal value As String)
            Me.beamsField = value
        End Set
    End Property
End Class


''' <summary>
''' Boundary Condition Cases
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModelBcCases

    ''' <summary>
    ''' Creates the single case up front so bcCase is not Nothing after default construction;
    ''' deserialization or callers can still replace it with Nothing.
    ''' </summary>
    Public Sub New()
        bcCase = New projectModelBcCasesBcCase
    End Sub

    ''' <summary>
    ''' The enum names are written as the per-axis type attribute strings via ToString, and the
    ''' Short codes 0 to 3 are the digits used in each generated condition name.
    ''' </summary>
    Public Enum ConstraintType As Short
        [fixed] = 0
        free = 1
        spring = 2
        displacement = 3
    End Enum

    Private bcCaseField As projectModelBcCasesBcCase

    ''' <summary>
    ''' With no XML attribute marker, the case is serialized as a child element named bcCase.
    ''' </summary>
    Public Property bcCase() As projectModelBcCasesBcCase
        Get
            Return Me.bcCaseField
        End Get
        Set(ByVal value As projectModelBcCasesBcCase)
            Me.bcCaseField = value
        End Set
    End Property


    ''' <summary>
    ''' Lazily recreates the case when bcCase has been set to Nothing, then forwards every argument
    ''' unchanged, so callers need not check the case first.
    ''' </summary>
    Public Sub AddBoundaryConditions(NodesID() As Integer, TX As ConstraintType, TY As ConstraintType, TZ As ConstraintType, RX As ConstraintType, RY As ConstraintType, RZ As ConstraintType,
                             Optional TXValue As Double = Double.NaN, Optional TYValue As Double = Double.NaN, Optional TZValue As Double = Double.NaN,
                             Optional RXValue As Double = Double.NaN, Optional RYValue As Double = Double.NaN, Optional RZValue As Double = Double.NaN,
                             Optional Name As String = Nothing)
        If bcCase Is Nothing Then
            bcCase = New projectModelBcCasesBcCase
        End If
        bcCase.AddBoundaryConditions(NodesID, TX, TY, TZ, RX, RY, RZ, TXValue, TYValue, TZValue, RXValue, RYValue, RZValue, Name)
    End Sub
End Class

<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModelBcCasesBcCase

    ''' <summary>
    ''' Stays Nothing until the first condition is added; XmlElement("bc") writes each condition as
    ''' a repeated "bc" element directly under the case, with no wrapper element.
    ''' </summary>
    Private bcField() As projectModelBcCasesBcCaseBC

    Private idField As Integer

    Private nameField As String

    ''' <summary>
    ''' A new case holds no conditions; the id and name given here apply until the XML or a caller
    ''' overwrites them.
    ''' </summary>
    Public Sub New()
        bcField = Nothing
        idField = 1
        nameField = "RBT_BoundaryConditions"
    End Sub
    <System.Xml.Serialization.XmlElementAttribute("bc")>
    Public Property bc() As projectModelBcCasesBcCaseBC()
        Get
            Return Me.bcField
        End Get
        Set(ByVal value As projectModelBcCasesBcCaseBC())
            Me.bcField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property id() As Integer
        Get
            Return Me.idField
        End Get
        Set(ByVal value As Integer)
            Me.idField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    ''' <summary>
    ''' Add or add boundary condtions (BC) to existing list of BCs
    ''' </summary>
    ''' <param name="NodesID">The nodes ID conditions</param>
    Public Sub AddBoundaryConditions(NodesID() As Integer,
                                     TX As projectModelBcCases.ConstraintType,
                                     TY As projectModelBcCases.ConstraintType,
                                     TZ As projectModelBcCases.ConstraintType,
                                     RX As projectModelBcCases.ConstraintType,
                                     RY As projectModelBcCases.ConstraintType,
                                     RZ As projectModelBcCases.ConstraintType,
                                     Optional TXValue As Double = Double.NaN,
                                     Optional TYValue As Double = Double.NaN,
                                     Optional TZValue As Double = Double.NaN,
                                     Optional RXValue As Double = Double.NaN,
                                     Optional RYValue As Double = Double.NaN,
                                     Optional RZValue As Double = Double.NaN,
                                     Optional Name As String = Nothing)
        ' -1 means no matching condition. It also stays -1 when the search throws, so after the
        ' message box a new condition is created instead of a merge.
        Dim IndexOfExestingBC As Integer = -1
        ' Works on a list copy because arrays are fixed-size; the array is rebuilt from this list
        ' at the end.
        Dim BoundaryConditions As New List(Of projectModelBcCasesBcCaseBC)
        If bcField IsNot Nothing Then BoundaryConditions.AddRange(bcField)
        ' An exception inside the search, such as an existing condition whose axis object is
        ' Nothing, is reported to the user and then swallowed rather than rethrown.
        Try
            ' A BC is reused only when all six constraint types and all six values match (Equals, so
            ' two unset NaN values match). The node list is then extended instead of a new entry
            ' being created.
            IndexOfExestingBC = BoundaryConditions.FindIndex(Function(i As projectModelBcCasesBcCaseBC) i.rx.type = RX.ToString AndAlso
                                                                 i.ry.type = RY.ToString AndAlso
                                                                 i.rz.type = RZ.ToString AndAlso
                                                                 i.rx.value.Equals(RXValue) AndAlso
                                                                 i.ry.value.Equals(RYValue) AndAlso
                                                                 i.rz.value.Equals(RZValue) AndAlso
                                                                 i.tx.type = TX.ToString AndAlso
                                                                 i.ty.type = TY.ToString AndAlso
                                                                 i.tz.type = TZ.ToString AndAlso
                                                                 i.tx.value.Equals(TXValue) AndAlso
                                                                 i.ty.value.Equals(TYValue) AndAlso
                                                                 i.tz.value.Equals(TZValue))
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "RBT ERROR - AddBoundaryConditions")
        End Try
        ' Merging appends the new node IDs without checking for duplicates: existing "1,2" plus
        ' {2,5} gives "1,2,2,5". An existing empty list gives ",2,5", which FindByNodeID tolerates
        ' because unparsable tokens are skipped.
        If IndexOfExestingBC <> -1 Then 'The BC already existing add the nodes
            With BoundaryConditions(IndexOfExestingBC)
                .nodes &= ("," & String.Join(",", NodesID))
            End With
        Else
            ' Picks the smallest positive id not yet used. With existing ids {1,2,4}, the loop
            ' tests 1, then 2, then 3, and stops at 3. Each pass rescans the whole list, so the
            ' cost grows with the number of conditions.
            Dim i As Integer = 1
            Dim exists As Boolean = BoundaryConditions.Any(Function(PS As projectModelBcCasesBcCaseBC) PS.id = i)
            While exists
                i += 1
                exists = BoundaryConditions.Any(Function(PS As projectModelBcCasesBcCaseBC) PS.id = i)
            End While
            BoundaryConditions.Add(New projectModelBcCasesBcCaseBC(i, NodesID, TX, TY, TZ, RX, RY, RZ, TXValue, TYValue, TZValue, RXValue, RYValue, RZValue, Name))
        End If
        ' Replaces the array reference on every call, so any bc array a caller fetched earlier no
        ' longer reflects the case.
        bcField = BoundaryConditions.ToArray
    End Sub

    ''' <summary>
    ''' Scans conditions in array order and returns the first whose node list contains nodeID, so if
    ''' a node appears in two conditions the earlier one wins. Each condition's nodes string must be
    ''' non-Nothing for the Split call.
    ''' </summary>
    Public Function FindByNodeID(nodeID As Integer) As projectModelBcCasesBcCaseBC
        If Me.bcField IsNot Nothing Then
            For Each c In Me.bcField
                Dim cIDs As String() = c.nodes.Split(","c)
                For Each id As String In cIDs
                    Dim ID_Int As Integer
                    ' Tokens that do not parse, such as the empty piece left by a leading comma,
                    ' are skipped rather than treated as an error.
                    If Integer.TryParse(id, ID_Int) Then
                        If nodeID = ID_Int Then Return c
                    End If
                Next
            Next
        End If
        ' When no condition holds the node, returns a new unattached placeholder: id -1, no nodes,
        ' all six axes free with NaN values. Its generated name is "111111ID-1", because free has
        ' code 1. Callers can test for id -1.
        Return New projectModelBcCasesBcCaseBC(-1, New Integer() {}, projectModelBcCases.ConstraintType.free, projectModelBcCases.ConstraintType.free, projectModelBcCases.ConstraintType.free, projectModelBcCases.ConstraintType.free, projectModelBcCases.ConstraintType.free, projectModelBcCases.ConstraintType.free)
    End Function

End Class

<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModelBcCasesBcCaseBC


    ''' <summary>
    ''' Needed by XmlSerializer; all six axis objects stay Nothing until the XML or a caller sets
    ''' them.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' The Name argument does not reach the name property, which is always generated here from the
    ''' six constraint codes.
    ''' </summary>
    Public Sub New(BoundaryConditionID As Integer, NodesID() As Integer, TX As projectModelBcCases.ConstraintType, TY As projectModelBcCases.ConstraintType, TZ As projectModelBcCases.ConstraintType, RX As projectModelBcCases.ConstraintType, RY As projectModelBcCases.ConstraintType, RZ As projectModelBcCases.ConstraintType,
                             Optional TXValue As Double = Double.NaN, Optional TYValue As Double = Double.NaN, Optional TZValue As Double = Double.NaN,
                             Optional RXValue As Double = Double.NaN, Optional RYValue As Double = Double.NaN, Optional RZValue As Double = Double.NaN,
                             Optional Name As String = Nothing)
        Me.id = BoundaryConditionID
        ' The name lists the codes in TX, TY, TZ, RX, RY, RZ order, then "ID" and the id. Fixed
        ' translations and free rotations with id 3 give "000111ID3".
        Me.name = String.Format("{0}{1}{2}{3}{4}{5}ID{6}", CShort(TX), CShort(TY), CShort(TZ), CShort(RX), CShort(RY), CShort(RZ), BoundaryConditionID)
        ' Node IDs are stored comma-joined, so {10,11} becomes "10,11"; later merges append to
        ' this string.
        Me.nodes = String.Join(",", NodesID)
        Me.rx = New projectModelBcCasesBcCaseBCRX(RX, RXValue)
        Me.ry = New projectModelBcCasesBcCaseBCRY(RY, RYValue)
        Me.rz = New projectModelBcCasesBcCaseBCRZ(RZ, RZValue)
        Me.tx = New projectModelBcCasesBcCaseBCTX(TX, TXValue)
        Me.ty = New projectModelBcCasesBcCaseBCTY(TY, TYValue)
        Me.tz = New projectModelBcCasesBcCaseBCTZ(TZ, TZValue)
    End Sub

    ''' <summary>
    ''' The six axis properties have no attribute marker, so each is written as a child element
    ''' named after the property.
    ''' </summary>
    Public Property rx() As projectModelBcCasesBcCaseBCRX

    Public Property ry() As projectModelBcCasesBcCaseBCRY

    Public Property rz() As projectModelBcCasesBcCaseBCRZ

    Public Property tx() As projectModelBcCasesBcCaseBCTX

    Public Property ty() As projectModelBcCasesBcCaseBCTY

    Public Property tz() As projectModelBcCasesBcCaseBCTZ

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property id() As Integer

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property name() As String

    ''' <summary>
    ''' Comma-separated node IDs; AddBoundaryConditions appends to it and FindByNodeID splits and
    ''' parses it.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property nodes() As String
End Class

''' <summary>
''' Constraint of one axis: a type name plus an optional numeric value, used for a spring or
''' displacement setting.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModelBcCasesBcCaseBCRX


    Private typeField As String

    Private valueField As Double

    Private valueFieldSpecified As Boolean


    ''' <summary>
    ''' Used by XmlSerializer. When the XML has no value attribute, value stays 0 rather than NaN,
    ''' so the axis will not equal a NaN argument in the merge search of AddBoundaryConditions.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' The type is stored as the enum name, for example "spring". A NaN value marks "not given" and
    ''' clears valueSpecified, so a value of 5000 is written while the NaN default leaves the
    ''' attribute out.
    ''' </summary>
    Public Sub New(ConstraintType As projectModelBcCases.ConstraintType, value As Double)
        typeField = ConstraintType.ToString
        valueField = value
        valueFieldSpecified = Not Double.IsNaN(value)
    End Sub
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property value() As Double
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Double)
            Me.valueField = value
        End Set
    End Property

    ''' <summary>
    ''' The XmlIgnore property named after value plus "Specified" follows the XmlSerializer
    ''' convention: when False, the value attribute is not written, and on reading it is set
    ''' according to whether the attribute was present.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property valueSpecified() As Boolean
        Get
            Return Me.valueFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.valueFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Same layout and NaN rule as the RX class, applied to the second rotational axis.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModelBcCasesBcCaseBCRY


    Private typeField As String

    Private valueField As Double

    Private valueFieldSpecified As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The NaN test keeps an unset value out of the XML while the object still stores NaN for
    ''' comparison.
    ''' </summary>
    Public Sub New(ConstraintType As projectModelBcCases.ConstraintType, value As Double)
        typeField = ConstraintType.ToString
        valueField = value
        valueFieldSpecified = Not Double.IsNaN(value)
    End Sub

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property value() As Double
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Double)
            Me.valueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property valueSpecified() As Boolean
        Get
            Return Me.valueFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.valueFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Same layout and NaN rule as the RX class, applied to the third rotational axis.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModelBcCasesBcCaseBCRZ


    Private typeField As String

    Private valueField As Double

    Private valueFieldSpecified As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' valueSpecified is derived once here and is not recomputed if value is changed later through
    ''' the property.
    ''' </summary>
    Public Sub New(ConstraintType As projectModelBcCases.ConstraintType, value As Double)
        typeField = ConstraintType.ToString
        valueField = value
        valueFieldSpecified = Not Double.IsNaN(value)
    End Sub

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property value() As Double
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Double)
            Me.valueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property valueSpecified() As Boolean
        Get
            Return Me.valueFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.valueFieldSpecified = value
        End Set
    End Property
End Class


''' <summary>
''' Same layout as the rotational axis classes, used for the first translation axis.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModelBcCasesBcCaseBCTX


    Private typeField As String

    Private valueField As Double

    Private valueFieldSpecified As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The type string comparison in the merge search is an exact match against enum names, so a
    ''' type read as "Fixed" would not match fixed.
    ''' </summary>
    Public Sub New(ConstraintType As projectModelBcCases.ConstraintType, value As Double)
        typeField = ConstraintType.ToString
        valueField = value
        valueFieldSpecified = Not Double.IsNaN(value)
    End Sub

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property value() As Double
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Double)
            Me.valueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property valueSpecified() As Boolean
        Get
            Return Me.valueFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.valueFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Same layout as the other axis classes, used for the second translation axis.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModelBcCasesBcCaseBCTY


    Private typeField As String

    Private valueField As Double

    Private valueFieldSpecified As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' A NaN value clears valueSpecified so the value attribute is omitted when serialized.
    ''' </summary>
    Public Sub New(ConstraintType As projectModelBcCases.ConstraintType, value As Double)
        typeField = ConstraintType.ToString
        valueField = value
        valueFieldSpecified = Not Double.IsNaN(value)
    End Sub
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property value() As Double
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Double)
            Me.valueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property valueSpecified() As Boolean
        Get
            Return Me.valueFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.valueFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Same layout as the other axis classes, used for the third translation axis.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModelBcCasesBcCaseBCTZ


    Private typeField As String

    Private valueField As Double

    Private valueFieldSpecified As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' As with every axis, only a non-NaN value will be written to the XML.
    ''' </summary>
    Public Sub New(ConstraintType As projectModelBcCases.ConstraintType, value As Double)
        typeField = ConstraintType.ToString
        valueField = value
        valueFieldSpecified = Not Double.IsNaN(value)
    End Sub
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property value() As Double
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Double)
            Me.valueField = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this to True by hand forces the value attribute out even when value is NaN.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property valueSpecified() As Boolean
        Get
            Return Me.valueFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.valueFieldSpecified = value
        End Set
    End Property
End Class

End Namespace
