Namespace RhinoBeamTools
''' <summary>
''' The Steel4 project file: its materials, its beam sections and one model.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
<System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
Public Class project

    ''' <summary>
    ''' The constructor and the setter store the caller's array itself rather than a copy, so later
    ''' changes to that array show up in the project; Nothing writes no material element at all.
    ''' </summary>
    Private materialField() As projectMaterial

    ''' <summary>
    ''' Written as a beamProperties child element, because the property carries no XML attribute of
    ''' its own.
    ''' </summary>
    Private beamPropertiesField As projectBeamProperties

    ''' <summary>
    ''' The full constructor always fills this with a new wrapper; the parameterless one leaves it
    ''' Nothing until XmlSerializer or a caller sets it.
    ''' </summary>
    Private modelsField As projectModels

    ''' <summary>
    ''' Written as a version attribute on the root element even when it is 0, because XmlSerializer
    ''' always writes value-type attributes; a file without the attribute reads back as 0.
    ''' </summary>
    Private versionField As Integer

    ''' <summary>
    ''' Nothing leaves the comment attribute out of the file.
    ''' </summary>
    Private commentField As String

    ''' <summary>
    ''' Used by XmlSerializer.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Builds a whole file in one call: the single Model is wrapped in a new projectModels, so a
    ''' project built here carries exactly one model.
    ''' </summary>
    Public Sub New(Materials() As projectMaterial, BeamProperties As projectBeamProperties, Model As projectModelsModel, Version As Integer, Comment As String)
        Me.materialField = Materials
        Me.beamPropertiesField = BeamProperties
        ' Each project gets a fresh wrapper, so two projects built from the same Model share the
        ' model object but not the wrapper.
        Me.modelsField = New projectModels With {.model = Model}
        Me.versionField = Version
        Me.commentField = Comment
    End Sub

    ''' <summary>
    ''' Each material is a material element directly under project.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("material")>
    Public Property material() As projectMaterial()
        Get
            Return Me.materialField
        End Get
        Set(ByVal value As projectMaterial())
            Me.materialField = value
        End Set
    End Property

    Public Property beamProperties() As projectBeamProperties
        Get
            Return Me.beamPropertiesField
        End Get
        Set(ByVal value As projectBeamProperties)
            Me.beamPropertiesField = value
        End Set
    End Property

    ''' <summary>
    ''' Reached as models.model; the wrapper holds one model, not a list.
    ''' </summary>
    Public Property models() As projectModels
        Get
            Return Me.modelsField
        End Get
        Set(ByVal value As projectModels)
            Me.modelsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property version() As Integer
        Get
            Return Me.versionField
        End Get
        Set(ByVal value As Integer)
            Me.versionField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property comment() As String
        Get
            Return Me.commentField
        End Get
        Set(ByVal value As String)
            Me.commentField = value
        End Set
    End Property
End Class

''' <summary>
''' A material, in the units of the Steel3 header: young and re in MPa, alpha in 1e-6/K, density in
''' kN/m3. Read from steelMaterials.xml as an array.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectMaterial

    ''' <summary>
    ''' Nothing in these classes keeps ids unique or checks that a section's material number points
    ''' at an existing material.
    ''' </summary>
    Private idField As Integer

    ''' <summary>
    ''' Nothing leaves the name attribute out.
    ''' </summary>
    Private nameField As String

    ''' <summary>
    ''' XmlSerializer writes Double attributes in culture-independent form, with a dot as the
    ''' decimal separator, so files read the same under any system locale; no unit conversion
    ''' happens in this class.
    ''' </summary>
    Private youngField As Double

    Private poissonField As Double

    Private alphaField As Double

    Private densityField As Double

    Private reField As Double

    ''' <summary>
    ''' The number a section's material attribute refers to.
    ''' </summary>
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
    Public Property young() As Double
        Get
            Return Me.youngField
        End Get
        Set(ByVal value As Double)
            Me.youngField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property poisson() As Double
        Get
            Return Me.poissonField
        End Get
        Set(ByVal value As Double)
            Me.poissonField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property alpha() As Double
        Get
            Return Me.alphaField
        End Get
        Set(ByVal value As Double)
            Me.alphaField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property density() As Double
        Get
            Return Me.densityField
        End Get
        Set(ByVal value As Double)
            Me.densityField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property re() As Double
        Get
            Return Me.reField
        End Get
        Set(ByVal value As Double)
            Me.reField = value
        End Set
    End Property
End Class

''' <summary>
''' The beam sections. Each H section is an h element.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectBeamProperties

    ''' <summary>
    ''' This holds the array handed to the constructor or setter, not a copy; Nothing writes
    ''' beamProperties with no h children.
    ''' </summary>
    Private hField() As projectBeamPropertiesH

    ''' <summary>
    ''' Used by XmlSerializer.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(Sections() As projectBeamPropertiesH)
        ' The caller's array itself is stored, so adding to the sections means replacing it.
        Me.hField = Sections
    End Sub

    <System.Xml.Serialization.XmlElementAttribute("h")>
    Public Property h() As projectBeamPropertiesH()
        Get
            Return Me.hField
        End Get
        Set(ByVal value As projectBeamPropertiesH())
            Me.hField = value
        End Set
    End Property
End Class

''' <summary>
''' An H (I) section in meters: two flanges and a web of the given height and thickness, made of
''' the material with the given id.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectBeamPropertiesH

    ''' <summary>
    ''' Written as a top child element with width and thickness as attributes; Nothing leaves the
    ''' element out.
    ''' </summary>
    Private topField As projectBeamPropertiesHTop

    ''' <summary>
    ''' Works like top but is written as a bottom element; the two flanges use separate classes of
    ''' the same shape.
    ''' </summary>
    Private bottomField As projectBeamPropertiesHBottom

    ''' <summary>
    ''' Section ids are not checked for uniqueness here; a beam's section value looks one up by this
    ''' number.
    ''' </summary>
    Private idField As Integer

    ''' <summary>
    ''' Filled from the constructor's Color parameter; the text is stored and written as given, with
    ''' no parsing or format check.
    ''' </summary>
    Private colField As String

    ''' <summary>
    ''' The id of a projectMaterial, kept as a plain number; nothing here checks that such a
    ''' material exists.
    ''' </summary>
    Private materialField As Integer

    ''' <summary>
    ''' There is no range check: zero or negative sizes are stored and written unchanged.
    ''' </summary>
    Private heightField As Double

    Private thicknessField As Double

    ''' <summary>
    ''' Used by XmlSerializer.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The parameters map by position to the fields, with Color going to col; no value is checked
    ''' or converted.
    ''' </summary>
    Public Sub New(Top As projectBeamPropertiesHTop, Bottom As projectBeamPropertiesHBottom, ID As Integer, Color As String, Material As Integer, Height As Double, Thickness As Double)
        Me.topField = Top
        Me.bottomField = Bottom
        Me.idField = ID
        Me.colField = Color
        Me.materialField = Material
        Me.heightField = Height
        Me.thicknessField = Thickness
    End Sub

    Public Property top() As projectBeamPropertiesHTop
        Get
            Return Me.topField
        End Get
        Set(ByVal value As projectBeamPropertiesHTop)
            Me.topField = value
        End Set
    End Property

    Public Property bottom() As projectBeamPropertiesHBottom
        Get
            Return Me.bottomField
        End Get
        Set(ByVal value As projectBeamPropertiesHBottom)
            Me.bottomField = value
        End Set
    End Property

    ''' <summary>
    ''' The number a beam's section attribute refers to.
    ''' </summary>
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
    Public Property col() As String
        Get
            Return Me.colField
        End Get
        Set(ByVal value As String)
            Me.colField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property material() As Integer
        Get
            Return Me.materialField
        End Get
        Set(ByVal value As Integer)
            Me.materialField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property height() As Double
        Get
            Return Me.heightField
        End Get
        Set(ByVal value As Double)
            Me.heightField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property thickness() As Double
        Get
            Return Me.thicknessField
        End Get
        Set(ByVal value As Double)
            Me.thicknessField = value
        End Set
    End Property
End Class

''' <summary>
''' The top flange of an H section, in meters.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectBeamPropertiesHTop

    ''' <summary>
    ''' Like the web sizes, these are stored without any check that they are positive.
    ''' </summary>
    Private widthField As Double

    Private thicknessField As Double

    ''' <summary>
    ''' Used by XmlSerializer.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(Width As Double, Thickness As Double)
        Me.widthField = Width
        Me.thicknessField = Thickness
    End Sub

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property width() As Double
        Get
            Return Me.widthField
        End Get
        Set(ByVal value As Double)
            Me.widthField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property thickness() As Double
        Get
            Return Me.thicknessField
        End Get
        Set(ByVal value As Double)
            Me.thicknessField = value
        End Set
    End Property
End Class

''' <summary>
''' The bottom flange of an H section, in meters.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectBeamPropertiesHBottom

    ''' <summary>
    ''' Has the same members as projectBeamPropertiesHTop; the bottom property of a section holds
    ''' this type.
    ''' </summary>
    Private widthField As Double

    Private thicknessField As Double

    ''' <summary>
    ''' Used by XmlSerializer.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(Width As Double, Thickness As Double)
        Me.widthField = Width
        Me.thicknessField = Thickness
    End Sub

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property width() As Double
        Get
            Return Me.widthField
        End Get
        Set(ByVal value As Double)
            Me.widthField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property thickness() As Double
        Get
            Return Me.thicknessField
        End Get
        Set(ByVal value As Double)
            Me.thicknessField = value
        End Set
    End Property
End Class

''' <summary>
''' Puts the model inside a models element. The class declares no constructor, so it gets the
''' implicit public parameterless one that XmlSerializer needs.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModels

    ''' <summary>
    ''' Holds a single model; it is Nothing until set, because the implicit constructor does not
    ''' create one.
    ''' </summary>
    Private modelField As projectModelsModel

    Public Property model() As projectModelsModel
        Get
            Return Me.modelField
        End Get
        Set(ByVal value As projectModelsModel)
            Me.modelField = value
        End Set
    End Property
End Class

''' <summary>
''' The structure: nodes, their boundary conditions, beams between nodes, and sets of beams.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModelsModel

    ''' <summary>
    ''' Through XmlArrayItem the nodes sit in a nodes wrapper element as node children; the empty
    ''' array from the constructor writes an empty wrapper, not none.
    ''' </summary>
    Private nodesField() As projectModelsModelNode

    ''' <summary>
    ''' Created by the constructor so that AddBeam can reach beamsField.beam without a Nothing
    ''' check.
    ''' </summary>
    Private beamsField As projectModelsModelBeams

    ''' <summary>
    ''' Also created up front, because AddBoundaryConditions forwards to it without checking it for
    ''' Nothing.
    ''' </summary>
    Private bcCasesField As projectModelBcCases

    Private partitionField() As projectModelsModelPartitionSet

    ''' <summary>
    ''' Set by the Name constructor; Nothing leaves the model's name attribute out.
    ''' </summary>
    Private nameField As String

    ''' <summary>
    ''' Used by XmlSerializer. Starts empty, so the Add methods work at once.
    ''' </summary>
    Public Sub New()
        ' The empty arrays matter: AddNode, AddBeam and AddSet extend them with Enumerable.Concat,
        ' which fails on Nothing, and IsValid reads their Length.
        nodesField = New projectModelsModelNode() {}
        beamsField = New projectModelsModelBeams
        bcCasesField = New projectModelBcCases
        partitionField = New projectModelsModelPartitionSet() {}
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor first, so the collections exist before the name is
    ''' set.
    ''' </summary>
    Public Sub New(Name As String)
        Me.New()
        nameField = Name
    End Sub

    <System.Xml.Serialization.XmlArrayItemAttribute("node", IsNullable:=False)>
    Public Property nodes() As projectModelsModelNode()
        Get
            Return Me.nodesField
        End Get
        Set(ByVal value As projectModelsModelNode())
            Me.nodesField = value
        End Set
    End Property

    Public Property beams() As projectModelsModelBeams
        Get
            Return Me.beamsField
        End Get
        Set(ByVal value As projectModelsModelBeams)
            Me.beamsField = value
        End Set
    End Property

    Public Property bcCases() As projectModelBcCases
        Get
            Return Me.bcCasesField
        End Get
        Set(ByVal value As projectModelBcCases)
            Me.bcCasesField = value
        End Set
    End Property

    ''' <summary>
    ''' The sets are written inside a partition element as set items.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("set", IsNullable:=False)>
    Public Property partition() As projectModelsModelPartitionSet()
        Get
            Return Me.partitionField
        End Get
        Set(ByVal value As projectModelsModelPartitionSet())
            Me.partitionField = value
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
    ''' p is the location as Steel4Tools.ToSteelString writes it.
    ''' </summary>
    Public Sub AddNode(ID As Integer, p As String, Name As String)
        ' Each call copies the whole array into a new one that is one entry longer, so adding n
        ' nodes copies about n²/2 entries. Nodes keep the order of the calls, and a repeated ID is
        ' not rejected.
        nodesField = nodesField.Concat({New projectModelsModelNode(ID, p, Name)}).ToArray
    End Sub

    ''' <summary>
    ''' Forwarded to bcCases, which merges with an equal existing BC or adds a new one.
    ''' </summary>
    Public Sub AddBoundaryConditions(NodesID() As Integer,
                                     TX As projectModelBcCases.ConstraintType,
                                     TY As projectModelBcCases.ConstraintType,
                                     TZ As projectModelBcCases.ConstraintType,
                                     RX As projectModelBcCases.ConstraintType,
                                     RY As projectModelBcCases.ConstraintType,
                                     RZ As projectModelBcCases.ConstraintType,
                                     TXValue As Double, TYValue As Double, TZValue As Double,
                                     RXValue As Double, RYValue As Double, RZValue As Double,
                                     Name As String)
        bcCasesField.AddBoundaryConditions(NodesID, TX, TY, TZ, RX, RY, RZ, TXValue, TYValue, TZValue, RXValue, RYValue, RZValue, Name)
    End Sub

    ''' <summary>
    ''' z is the beam's local Z vector as Steel4Tools.ToSteelString writes it. Section is the id of a
    ''' projectBeamPropertiesH.
    ''' </summary>
    Public Sub AddBeam(ID As Integer, n1 As Integer, n2 As Integer, Section As Integer, z As String)
        ' Like AddNode, this replaces the array with a longer copy. n1, n2 and Section are stored
        ' without checking that such nodes or a section exist, and beamsField and its beam array
        ' must not be Nothing, which the constructors ensure unless a setter replaced them.
        beamsField.beam = beamsField.beam.Concat({New projectModelsModelBeamsBeam(ID, n1, n2, Section, z)}).ToArray
    End Sub

    ''' <summary>
    ''' ID is the smallest wanted: it is raised until no set has that ID yet, so adding three sets
    ''' with ID 1 gives the sets 101, 201 and 301 (projectModelsModelPartitionSet stores 100 * ID + 1).
    ''' </summary>
    Public Sub AddSet(Beams() As Integer, Name As String, Color As String, ID As Integer)
        ' The search starts at the requested ID and only counts up. With sets 101 and 201 present
        ' and ID 1, i tries 1 (101 taken), then 2 (201 taken), then 3, and the new set is stored
        ' as 301. ID 5 with only 101 present gives 501 at once, leaving a gap.
        Dim i As Integer = ID
        While partitionField.Any(Function(PS As projectModelsModelPartitionSet) PS.id = 100 * i + 1)
            i += 1
        End While
        ' The set gets i, not the requested ID; the array grows by copying, as in AddNode.
        partitionField = partitionField.Concat({New projectModelsModelPartitionSet(i, Beams, Name, Color)}).ToArray
    End Sub

    ''' <summary>
    ''' A model needs at least two nodes and one beam.
    ''' </summary>
    Public Function IsValid() As Boolean
        ' This only counts entries: two nodes and one beam give True even when the beam's n1 and
        ' n2 name ids that are not among the nodes. A model fresh from a constructor gives False.
        Return nodesField.Length >= 2 AndAlso beamsField.beam.Length >= 1
    End Function
End Class

''' <summary>
''' One node, written as a node element inside nodes, with id, p and name as attributes.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModelsModelNode

    ''' <summary>
    ''' Beams refer to this id through n1 and n2; its uniqueness is not checked.
    ''' </summary>
    Private idField As Integer

    ''' <summary>
    ''' Kept as text, so this class does no number parsing or rounding; the format is whatever the
    ''' caller wrote.
    ''' </summary>
    Private pField As String

    ''' <summary>
    ''' Nothing leaves the name attribute out.
    ''' </summary>
    Private nameField As String

    ''' <summary>
    ''' Used by XmlSerializer.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stores the values unchecked; projectModelsModel.AddNode creates nodes through this
    ''' constructor.
    ''' </summary>
    Public Sub New(ID As Integer, p As String, Name As String)
        Me.idField = ID
        Me.pField = p
        Me.nameField = Name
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

    ''' <summary>
    ''' The location "x;y;z" in meters.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property p() As String
        Get
            Return Me.pField
        End Get
        Set(ByVal value As String)
            Me.pField = value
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
End Class

''' <summary>
''' The beams element of a model; AddBeam reaches the beam list through it, so the model's
''' constructor always creates one.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModelsModelBeams

    ''' <summary>
    ''' Holds the array it is given rather than a copy; AddBeam swaps it for a longer copy on each
    ''' call.
    ''' </summary>
    Private beamField() As projectModelsModelBeamsBeam

    ''' <summary>
    ''' Used by XmlSerializer. Starts with an empty array rather than Nothing.
    ''' </summary>
    Public Sub New()
        beamField = New projectModelsModelBeamsBeam() {}
    End Sub

    ''' <summary>
    ''' Each beam is a repeated beam element with no wrapper.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("beam")>
    Public Property beam() As projectModelsModelBeamsBeam()
        Get
            Return Me.beamField
        End Get
        Set(ByVal value As projectModelsModelBeamsBeam())
            Me.beamField = value
        End Set
    End Property
End Class

''' <summary>
''' One beam between two nodes, with all of its values written as attributes of a beam element.
''' </summary>
<System.SerializableAttribute()>
<System.ComponentModel.DesignerCategoryAttribute("code")>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class projectModelsModelBeamsBeam

    ''' <summary>
    ''' This id is not checked against the ids of other beams.
    ''' </summary>
    Private idField As Integer

    Private n1Field As Integer

    Private n2Field As Integer

    Private sectionField As Integer

    ''' <summary>
    ''' The caller's text is stored unchanged; this class neither parses nor normalizes it.
    ''' </summary>
    Private zField As String

    ''' <summary>
    ''' Used by XmlSerializer.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stores the five values as given; projectModelsModel.AddBeam creates beams through this
    ''' constructor.
    ''' </summary>
    Public Sub New(ID As Integer, n1 As Integer, n2 As Integer, Section As Integer, z As String)
        Me.idField = ID
        Me.n1Field = n1
        Me.n2Field = n2
        Me.sectionField = Section
        Me.zField = z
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

    ''' <summary>
    ''' The id of the first node.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property n1() As Integer
        Get
            Return Me.n1Field
        End Get
        Set(ByVal value As Integer)
            Me.n1Field = value
        End Set
    End Property

    ''' <summary>
    ''' The id of the second node.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property n2() As Integer
        Get
            Return Me.n2Field
        End Get
        Set(ByVal value As Integer)
            Me.n2Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property section() As Integer
        Get
            Return Me.sectionField
        End Get
        Set(ByVal value As Integer)
            Me.sectionField = value
        End Set
    End Property

    ''' <summary>
    ''' The local Z vector "x;y;z", unitized.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property z() As String
        Get
            Return Me.zField
        End Get
        Set(ByVal value As String)
            Me.zField = value
        End Set
    End Property
End Class

End Namespace
