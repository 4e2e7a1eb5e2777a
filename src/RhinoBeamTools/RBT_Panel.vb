' Panel control that edits structural data stored on Rhino objects: constraints on node objects,
' an angle and named sets on beam objects, and plug-in display settings. Selection changes arrive
' through UpdatePanelFrom, which stores the node and beam lists and restarts a delay timer. The
' timer tick reloads the display tab, picks a tab from the selection, and rebuilds the beam and
' node tabs. On the nodes tab, twelve fields hold the merged constraint state of all selected
' nodes. Each user edit changes those fields, writes them to every selected node under one undo
' record, and then re-reads the nodes so the fields and list box show what was stored.
Imports Rhino
Imports Rhino.DocObjects
Imports System.Drawing
Imports Rhino.Geometry
Imports Rhino.Collections
Imports System.Runtime.InteropServices
Imports Rhino.Input.Custom
Imports Rhino.UI
Imports SelteRenCommons_RH5

Namespace RhinoBeamTools
''' <summary>
''' The fixed Guid gives this type a stable identity, so anything that finds the panel by this value
''' depends on it not changing.
''' </summary>
<Guid("038253F7-DBB5-4983-8760-A6F1CCA12156")>
Public Class RBT_Panel
    Inherits System.Windows.Forms.UserControl

#Region "Variables - Properties - Functions"
    ''' <summary>
    ''' Read again on every access, so each method works on whatever document is active at the time
    ''' of the call, not the one open when the panel was built.
    ''' </summary>
    Private ReadOnly Property doc As RhinoDoc
        Get
            Return RhinoDoc.ActiveDoc
        End Get
    End Property
#End Region

#Region "New, Load and UI"
    ''' <summary>
    ''' InitializeComponent has to run before RefreshDisplayTab, because that method writes stored
    ''' settings into the designer-created controls.
    ''' </summary>
    Public Sub New()
        MyBase.New

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        RefreshDisplayTab()

    End Sub


    ''' <summary>
    ''' Called on each selection change. It only stores the lists and (re)starts the timer, so a
    ''' burst of calls leads to a single DelayedPanelUpdate after the last one. The lists are kept
    ''' as the references passed in.
    ''' </summary>
    Public Sub UpdatePanelFrom(ByVal ListNodes As List(Of RhinoObject), ByVal ListBeams As List(Of RhinoObject))
        'stores selected objects
        _ListNodes = ListNodes
        _ListBeams = ListBeams

        'check lists
        If IsNothing(ListNodes) Then
            ' A Nothing list becomes an empty list, so the Count checks in the tab updates never
            ' meet Nothing.
            _ListNodes = New List(Of RhinoObject)
        End If

        If IsNothing(ListBeams) Then
            _ListBeams = New List(Of RhinoObject)
        End If

        'launch timer
        If TimerUpdatePanelDelay.Enabled Then
            ' Stopping a running timer before Start resets its countdown, so the tick waits a full
            ' interval after the latest call.
            TimerUpdatePanelDelay.Stop()
        End If
        TimerUpdatePanelDelay.Start()

    End Sub

    ''' <summary>
    ''' Timer tick, fired once per Start because the timer is stopped at the end. Display settings
    ''' are reloaded first, then the tab is chosen, then the beam tab and the node tab are rebuilt
    ''' from the stored lists.
    ''' </summary>
    Public Sub DelayedPanelUpdate() Handles TimerUpdatePanelDelay.Tick

        'refresh objects display options on change
        RefreshDisplayTab()

        'select tab depending on selected objects
        If TabControlPanel.SelectedTab IsNot TabControlPanel.TabPages("TabPageSetManager") Then
            ' Only nodes selected opens the nodes tab, and only beams opens the beams tab. A mixed
            ' or empty selection keeps the current tab, and the set manager tab is never switched
            ' away from.
            If _ListBeams.Count = 0 AndAlso _ListNodes.Count > 0 Then
                TabControlPanel.SelectTab(TabNodes)
            ElseIf _ListBeams.Count > 0 AndAlso _ListNodes.Count = 0 Then
                TabControlPanel.SelectTab(TabBeams)
            End If
        End If


        Beams_UpdatePanelTab()
        Nodes_UpdatePanelTab()

        ' Stopping here makes the tick a one-shot until the next UpdatePanelFrom starts the timer
        ' again.
        TimerUpdatePanelDelay.Stop()

    End Sub

#End Region

#Region "TabNodes"

    ''' <summary>
    ''' Six type/value pairs, three for translation and three for rotation, hold the merged state of
    ''' the selected nodes. A type of various means the nodes disagree, and a value of NaN means
    ''' their values disagree. Both act as "leave unchanged" markers when the fields are pushed to
    ''' the nodes.
    ''' </summary>
    Private _dxeDOF As RBT_NodeDataClass.ConstraintType = RBT_NodeDataClass.ConstraintType.free
    Private _dxeDOFval As Double = 0
    Private _dyeDOF As RBT_NodeDataClass.ConstraintType = RBT_NodeDataClass.ConstraintType.free
    Private _dyeDOFval As Double = 0
    Private _dzeDOF As RBT_NodeDataClass.ConstraintType = RBT_NodeDataClass.ConstraintType.free
    Private _dzeDOFval As Double = 0
    Private _rxeDOF As RBT_NodeDataClass.ConstraintType = RBT_NodeDataClass.ConstraintType.free
    Private _rxeDOFval As Double = 0
    Private _ryeDOF As RBT_NodeDataClass.ConstraintType = RBT_NodeDataClass.ConstraintType.free
    Private _ryeDOFval As Double = 0
    Private _rzeDOF As RBT_NodeDataClass.ConstraintType = RBT_NodeDataClass.ConstraintType.free
    Private _rzeDOFval As Double = 0

    ''' <summary>
    ''' Nodes whose data this tab shows and writes. Replaced on each UpdatePanelFrom and never
    ''' Nothing after that call.
    ''' </summary>
    Private _ListNodes As List(Of RhinoObject) = New List(Of RhinoObject)

    ''' <summary>
    ''' Radio buttons are handled on Click, so the code that sets Checked in
    ''' Nodes_UpdateFromListBoxSelection does not push values. The order matters: the current entry
    ''' is saved into the fields, the fields are written to all nodes, and the nodes are read back.
    ''' </summary>
    Private Sub Nodes_AnyValueChangedByUser(sender As Object, e As EventArgs) Handles RadioButtonSpring.Click, RadioButtonForced.Click, RadioButtonFixed.Click, RadioButtonFree.Click, NUD_ConstraintValue.ValueChanged

        ' save current values 
        Nodes_SaveCurrentDoFValues()

        'push values to objects attributes
        Nodes_PushValuesToObjectAttr()

        ' Reading the nodes again merges the stored data across the selection, so the fields end
        ' up matching what was written rather than what was typed.
        Nodes_UpdatePanelTab()

        RhinoDoc.ActiveDoc.Views.Redraw()

    End Sub

    ''' <summary>
    ''' Writes only the axis whose list-box entry is selected, using the checked radio button as its
    ''' type. With no entry selected, nothing changes. With no radio button checked, the type stays
    ''' various and the value becomes NaN, so the push leaves that axis as each node has it.
    ''' </summary>
    Private Sub Nodes_SaveCurrentDoFValues()
        'saves current values to class to internal variable of the panel


        If NodeListBoxDOF.SelectedIndex <> -1 Then

            ' Stays various unless one of the four radio buttons is checked.
            Dim myCurrentState As RBT_NodeDataClass.ConstraintType = RBT_NodeDataClass.ConstraintType.various

            If RadioButtonFree.Checked = True Then
                myCurrentState = RBT_NodeDataClass.ConstraintType.free
            End If

            If RadioButtonForced.Checked = True Then
                myCurrentState = RBT_NodeDataClass.ConstraintType.forced
            End If

            If RadioButtonFixed.Checked = True Then
                myCurrentState = RBT_NodeDataClass.ConstraintType.fixed
            End If

            If RadioButtonSpring.Checked = True Then
                myCurrentState = RBT_NodeDataClass.ConstraintType.spring
            End If

            'select active item in dof listbox
            If NodeListBoxDOF.Items(NodeListBoxDOF.SelectedIndex).ToString.Replace(" ", "").StartsWith("Trans./x-") Then
                ' The entry text is compared with its spaces removed. For example, "Trans. /x  -
                ' spring   5" becomes "Trans./x-spring5", so the prefix matches whatever type and
                ' value the entry currently shows.
                _dxeDOF = myCurrentState
                If myCurrentState = RBT_NodeDataClass.ConstraintType.spring Then
                    ' Spring and forced carry the number from the value box, converted from
                    ' Decimal. Free and fixed store 0, and various stores NaN so the push skips
                    ' the value.
                    _dxeDOFval = Convert.ToDouble(Me.NUD_ConstraintValue.Value)
                ElseIf myCurrentState = RBT_NodeDataClass.ConstraintType.forced Then
                    _dxeDOFval = Convert.ToDouble(Me.NUD_ConstraintValue.Value)
                ElseIf myCurrentState = RBT_NodeDataClass.ConstraintType.various Then
                    _dxeDOFval = Double.NaN
                Else
                    _dxeDOFval = 0
                End If
            ElseIf NodeListBoxDOF.Items(NodeListBoxDOF.SelectedIndex).ToString.Replace(" ", "").StartsWith("Trans./y-") Then
                _dyeDOF = myCurrentState
                If myCurrentState = RBT_NodeDataClass.ConstraintType.spring Then
                    _dyeDOFval = Convert.ToDouble(Me.NUD_ConstraintValue.Value)
                ElseIf myCurrentState = RBT_NodeDataClass.ConstraintType.forced Then
                    _dyeDOFval = Convert.ToDouble(Me.NUD_ConstraintValue.Value)
                ElseIf myCurrentState = RBT_NodeDataClass.ConstraintType.various Then
                    _dyeDOFval = Double.NaN
                Else
                    _dyeDOFval = 0
                End If
            ElseIf NodeListBoxDOF.Items(NodeListBoxDOF.SelectedIndex).ToString.Replace(" ", "").StartsWith("Trans./z-") Then
                _dzeDOF = myCurrentState
                If myCurrentState = RBT_NodeDataClass.ConstraintType.spring Then
                    _dzeDOFval = Convert.ToDouble(Me.NUD_ConstraintValue.Value)
                ElseIf myCurrentState = RBT_NodeDataClass.ConstraintType.forced Then
                    _dzeDOFval = Convert.ToDouble(Me.NUD_ConstraintValue.Value)
                ElseIf myCurrentState = RBT_NodeDataClass.ConstraintType.various Then
                    _dzeDOFval = Double.NaN
                Else
                    _dzeDOFval = 0
                End If
            ElseIf NodeListBoxDOF.Items(NodeListBoxDOF.SelectedIndex).ToString.Replace(" ", "").StartsWith("Rot./x-") Then
                _rxeDOF = myCurrentState
                If myCurrentState = RBT_NodeDataClass.ConstraintType.spring Then
                    _rxeDOFval = Convert.ToDouble(Me.NUD_ConstraintValue.Value)
                ElseIf myCurrentState = RBT_NodeDataClass.ConstraintType.forced Then
                    _rxeDOFval = Convert.ToDouble(Me.NUD_ConstraintValue.Value)
                ElseIf myCurrentState = RBT_NodeDataClass.ConstraintType.various Then
                    _rxeDOFval = Double.NaN
                Else
                    _rxeDOFval = 0
                End If
            ElseIf NodeListBoxDOF.Items(NodeListBoxDOF.SelectedIndex).ToString.Replace(" ", "").StartsWith("Rot./y-") Then
                _ryeDOF = myCurrentState
                If myCurrentState = RBT_NodeDataClass.ConstraintType.spring Then
                    _ryeDOFval = Convert.ToDouble(Me.NUD_ConstraintValue.Value)
                ElseIf myCurrentState = RBT_NodeDataClass.ConstraintType.forced Then
                    _ryeDOFval = Convert.ToDouble(Me.NUD_ConstraintValue.Value)
                ElseIf myCurrentState = RBT_NodeDataClass.ConstraintType.various Then
                    _ryeDOFval = Double.NaN
                Else
                    _ryeDOFval = 0
                End If
            ElseIf NodeListBoxDOF.Items(NodeListBoxDOF.SelectedIndex).ToString.Replace(" ", "").StartsWith("Rot./z-") Then
                _rzeDOF = myCurrentState
                If myCurrentState = RBT_NodeDataClass.ConstraintType.spring Then
                    _rzeDOFval = Convert.ToDouble(Me.NUD_ConstraintValue.Value)
                ElseIf myCurrentState = RBT_NodeDataClass.ConstraintType.forced Then
                    _rzeDOFval = Convert.ToDouble(Me.NUD_ConstraintValue.Value)
                ElseIf myCurrentState = RBT_NodeDataClass.ConstraintType.various Then
                    _rzeDOFval = Double.NaN
                Else
                    _rzeDOFval = 0
                End If
            End If


        End If

    End Sub

    ''' <summary>
    ''' Acts as a toggle. If all six axes are already fixed they all become free. Otherwise every
    ''' axis becomes fixed, including axes that were various. The button image shows Btn1 after
    ''' freeing and Btn1_Off after fixing.
    ''' </summary>
    Private Sub ButtonAllFixed_Click(sender As Object, e As EventArgs) Handles ButtonAllFixed.Click

        'change display on button
        If SelectionIsTranslationFixed() And SelectionIsRotationFixed() Then
            _dxeDOF = RBT_NodeDataClass.ConstraintType.free
            _dyeDOF = RBT_NodeDataClass.ConstraintType.free
            _dzeDOF = RBT_NodeDataClass.ConstraintType.free
            _rxeDOF = RBT_NodeDataClass.ConstraintType.free
            _ryeDOF = RBT_NodeDataClass.ConstraintType.free
            _rzeDOF = RBT_NodeDataClass.ConstraintType.free
            ButtonAllFixed.BackgroundImage = My.Resources.Btn1
        Else
            _dxeDOF = RBT_NodeDataClass.ConstraintType.fixed
            _dyeDOF = RBT_NodeDataClass.ConstraintType.fixed
            _dzeDOF = RBT_NodeDataClass.ConstraintType.fixed
            _rxeDOF = RBT_NodeDataClass.ConstraintType.fixed
            _ryeDOF = RBT_NodeDataClass.ConstraintType.fixed
            _rzeDOF = RBT_NodeDataClass.ConstraintType.fixed
            ButtonAllFixed.BackgroundImage = My.Resources.Btn1_Off
        End If

        ' Values are reset in both branches because free and fixed carry no number. Since 0 is not
        ' NaN, this also overwrites any spring or forced value on every selected node.
        _dxeDOFval = 0
        _dyeDOFval = 0
        _dzeDOFval = 0
        _rxeDOFval = 0
        _ryeDOFval = 0
        _rzeDOFval = 0

        ' push values to objects attributes
        Nodes_PushValuesToObjectAttr()

        Nodes_UpdatePanelTab()

        RhinoDoc.ActiveDoc.Views.Redraw()

    End Sub

    ''' <summary>
    ''' Same toggle for the three translations only. The rotation fields keep their merged state,
    ''' and when that state is various or NaN the push leaves each node's own rotation in place.
    ''' </summary>
    Private Sub ButtonTranslationFixed_Click(sender As Object, e As EventArgs) Handles ButtonTransFixed.Click


        If SelectionIsTranslationFixed() Then
            _dxeDOF = RBT_NodeDataClass.ConstraintType.free
            _dyeDOF = RBT_NodeDataClass.ConstraintType.free
            _dzeDOF = RBT_NodeDataClass.ConstraintType.free
            ButtonTransFixed.BackgroundImage = My.Resources.Btn2
        Else
            _dxeDOF = RBT_NodeDataClass.ConstraintType.fixed
            _dyeDOF = RBT_NodeDataClass.ConstraintType.fixed
            _dzeDOF = RBT_NodeDataClass.ConstraintType.fixed
            ButtonTransFixed.BackgroundImage = My.Resources.Btn2_Off
        End If

        _dxeDOFval = 0
        _dyeDOFval = 0
        _dzeDOFval = 0

        ' push values to objects attributes
        Nodes_PushValuesToObjectAttr()

        Nodes_UpdatePanelTab()


        RhinoDoc.ActiveDoc.Views.Redraw()

    End Sub

    ''' <summary>
    ''' Same toggle for the three rotations, leaving the translation fields as merged.
    ''' </summary>
    Private Sub ButtonRotationFixed_Click(sender As Object, e As EventArgs) Handles ButtonRotFixed.Click

        If SelectionIsRotationFixed() Then
            _rxeDOF = RBT_NodeDataClass.ConstraintType.free
            _ryeDOF = RBT_NodeDataClass.ConstraintType.free
            _rzeDOF = RBT_NodeDataClass.ConstraintType.free

            Me.ButtonRotFixed.BackgroundImage = My.Resources.Btn3

        Else
            _rxeDOF = RBT_NodeDataClass.ConstraintType.fixed
            _ryeDOF = RBT_NodeDataClass.ConstraintType.fixed
            _rzeDOF = RBT_NodeDataClass.ConstraintType.fixed
            Me.ButtonRotFixed.BackgroundImage = My.Resources.Btn3_Off

        End If

        _rxeDOFval = 0
        _ryeDOFval = 0
        _rzeDOFval = 0

        ' push values to objects attributes
        Nodes_PushValuesToObjectAttr()
        Nodes_UpdatePanelTab()

        RhinoDoc.ActiveDoc.Views.Redraw()
    End Sub

    ''' <summary>
    ''' Rebuilds the tab from _ListNodes. With no nodes it shows placeholder entries and disables
    ''' the group. Otherwise it lists the node IDs, seeds the twelve fields from the first node,
    ''' marks disagreements from the other nodes, and redraws the list box.
    ''' </summary>
    Private Sub Nodes_UpdatePanelTab()


        'no nodes
        If _ListNodes.Count = 0 Then
            TextBoxSelectedNodes.Text = "No Selected Nodes"
            NodeListBoxDOF.Items.Clear()
            ' Placeholders keep the same axis prefixes as real entries but end without the
            ' trailing spaces. They therefore match the prefixes in Nodes_SaveCurrentDoFValues but
            ' not the longer ones in Nodes_UpdateFromListBoxSelection.
            NodeListBoxDOF.Items.AddRange(New Object() {"Trans. /x  -", "Trans. /y  -", "Trans. /z  -", "Rot.    /x  -", "Rot.    /y  -", "Rot.    /z  -"})
            GroupBoxNodes.Enabled = False
            Exit Sub
        End If

        'does nothing with the DoF listbox if there is selection already in the user's interface
        If NodeListBoxDOF.SelectedIndex = -1 Then
            ' Ensures an entry is selected, so a later save has an axis to write to.
            ' Nodes_UpdateListBox keeps this index across its rebuild.
            NodeListBoxDOF.SelectedIndex = 0
        End If

        'at least one node
        GroupBoxNodes.Enabled = True

        'update node list
        ''uses the node ID as a unique identifier instead of the label, which can easily be modified manually.
        TextBoxSelectedNodes.Text = "Selected Nodes list: "

        ' A separator is added only once the text differs from the bare heading. For example,
        ' nodes with IDs 3 and 7 give "Selected Nodes list: 3, 7".
        For Each obj As RhinoObject In _ListNodes
            If TextBoxSelectedNodes.Text <> "Selected Nodes list: " Then
                TextBoxSelectedNodes.Text &= ", "
            End If

            TextBoxSelectedNodes.Text &= RBT_NodeDataClass.GetRBTNodeData(obj).ID
        Next


        'read first node values
        Dim NodeData As RBT_NodeDataClass = RBT_NodeDataClass.GetRBTNodeData(_ListNodes(0))

        'store object values
        _dxeDOF = NodeData.TranslationX
        ' The first node's six types and values seed the merged fields. The loop below then marks
        ' each field on which any other node differs.
        _dxeDOFval = NodeData.TranslationXVal

        _dyeDOF = NodeData.TranslationY
        _dyeDOFval = NodeData.TranslationYVal

        _dzeDOF = NodeData.TranslationZ
        _dzeDOFval = NodeData.TranslationZVal

        _rxeDOF = NodeData.RotationX
        _rxeDOFval = NodeData.RotationXVal

        _ryeDOF = NodeData.RotationY
        _ryeDOFval = NodeData.RotationYVal

        _rzeDOF = NodeData.RotationZ
        _rzeDOFval = NodeData.RotationZVal


        ''test all other nodes
        If _ListNodes.Count > 1 Then

            'all other nodes values (if more than one selected)
            For i = 1 To _ListNodes.Count - 1
                'read node values
                Dim NodeDataTest As RBT_NodeDataClass = RBT_NodeDataClass.GetRBTNodeData(_ListNodes(i))


                'analyze values of other selected nodes
                If _dxeDOF <> NodeDataTest.TranslationX Then
                    ' Example: with x translations fixed, fixed and free, the third node turns
                    ' _dxeDOF into various. Once the field is various, it differs from any real
                    ' type on later nodes, so it stays various.
                    _dxeDOF = RBT_NodeDataClass.ConstraintType.various
                End If
                If _dxeDOFval <> NodeDataTest.TranslationXVal Then
                    ' NaN compares unequal to every number, so once a value has become NaN it
                    ' stays NaN for the remaining nodes.
                    _dxeDOFval = Double.NaN
                End If

                If _dyeDOF <> NodeDataTest.TranslationY Then
                    _dyeDOF = RBT_NodeDataClass.ConstraintType.various
                End If
                If _dyeDOFval <> NodeDataTest.TranslationYVal Then
                    _dyeDOFval = Double.NaN
                End If

                If _dzeDOF <> NodeDataTest.TranslationZ Then
                    _dzeDOF = RBT_NodeDataClass.ConstraintType.various
                End If
                If _dzeDOFval <> NodeDataTest.TranslationZVal Then
                    _dzeDOFval = Double.NaN
                End If

                If _rxeDOF <> NodeDataTest.RotationX Then
                    _rxeDOF = RBT_NodeDataClass.ConstraintType.various
                End If
                If _rxeDOFval <> NodeDataTest.RotationXVal Then
                    _rxeDOFval = Double.NaN
                End If

                If _ryeDOF <> NodeDataTest.RotationY Then
                    _ryeDOF = RBT_NodeDataClass.ConstraintType.various
                End If
                If _ryeDOFval <> NodeDataTest.RotationYVal Then
                    _ryeDOFval = Double.NaN
                End If

                If _rzeDOF <> NodeDataTest.RotationZ Then
                    _rzeDOF = RBT_NodeDataClass.ConstraintType.various
                End If
                If _rzeDOFval <> NodeDataTest.RotationZVal Then
                    _rzeDOFval = Double.NaN
                End If


            Next
        End If

        ''change the list box display

        Nodes_UpdateListBox()

        RhinoDoc.ActiveDoc.Views.Redraw()

    End Sub

    ''' <summary>
    ''' Clears and re-adds six entries in a fixed order: x, y, z translation, then x, y, z rotation.
    ''' Because the order never changes, restoring the saved index selects the same axis again after
    ''' Clear has dropped the selection.
    ''' </summary>
    Private Sub Nodes_UpdateListBox()

        ' remember selected index
        Dim SelectedIndexLB As Integer = Me.NodeListBoxDOF.SelectedIndex

        ' clear and add items
        Me.NodeListBoxDOF.Items.Clear()


        If _dxeDOF = RBT_NodeDataClass.ConstraintType.spring Or _dxeDOF = RBT_NodeDataClass.ConstraintType.forced Then
            ' A value is shown only for spring and forced, after the enum name. For example,
            ' spring with 12.5 gives "Trans. /x  -  spring   12.5". Free, fixed and various show
            ' the name alone.
            Me.NodeListBoxDOF.Items.Add("Trans. /x  -  " & _dxeDOF.ToString & "   " & _dxeDOFval)
        Else
            Me.NodeListBoxDOF.Items.Add("Trans. /x  -  " & _dxeDOF.ToString)
        End If

        If _dyeDOF = RBT_NodeDataClass.ConstraintType.spring Or _dyeDOF = RBT_NodeDataClass.ConstraintType.forced Then
            Me.NodeListBoxDOF.Items.Add("Trans. /y  -  " & _dyeDOF.ToString & "   " & _dyeDOFval)
        Else
            Me.NodeListBoxDOF.Items.Add("Trans. /y  -  " & _dyeDOF.ToString)
        End If

        If _dzeDOF = RBT_NodeDataClass.ConstraintType.spring Or _dzeDOF = RBT_NodeDataClass.ConstraintType.forced Then
            Me.NodeListBoxDOF.Items.Add("Trans. /z  -  " & _dzeDOF.ToString & "   " & _dzeDOFval)
        Else
            Me.NodeListBoxDOF.Items.Add("Trans. /z  -  " & _dzeDOF.ToString)
        End If

        If _rxeDOF = RBT_NodeDataClass.ConstraintType.spring Or _rxeDOF = RBT_NodeDataClass.ConstraintType.forced Then
            Me.NodeListBoxDOF.Items.Add("Rot.    /x  -  " & _rxeDOF.ToString & "   " & _rxeDOFval)
        Else
            Me.NodeListBoxDOF.Items.Add("Rot.    /x  -  " & _rxeDOF.ToString)
        End If

        If _ryeDOF = RBT_NodeDataClass.ConstraintType.spring Or _ryeDOF = RBT_NodeDataClass.ConstraintType.forced Then
            Me.NodeListBoxDOF.Items.Add("Rot.    /y  -  " & _ryeDOF.ToString & "   " & _ryeDOFval)
        Else
            Me.NodeListBoxDOF.Items.Add("Rot.    /y  -  " & _ryeDOF.ToString)
        End If

        If _rzeDOF = RBT_NodeDataClass.ConstraintType.spring Or _rzeDOF = RBT_NodeDataClass.ConstraintType.forced Then
            Me.NodeListBoxDOF.Items.Add("Rot.    /z  -  " & _rzeDOF.ToString & "   " & _rzeDOFval)
        Else
            Me.NodeListBoxDOF.Items.Add("Rot.    /z  -  " & _rzeDOF.ToString)
        End If

        ' restore selected index
        Me.NodeListBoxDOF.SelectedIndex = SelectedIndexLB


        ' end of block
        Me.NodeListBoxDOF.Refresh()

    End Sub

    ''' <summary>
    ''' Shows the selected axis in the editors. All four radio buttons are cleared, then the one
    ''' matching the axis type is checked, so various leaves none checked. The value box is filled
    ''' only for forced and spring. These prefixes are matched with their spaces, exactly as
    ''' Nodes_UpdateListBox writes them.
    ''' </summary>
    Private Sub Nodes_UpdateFromListBoxSelection(sender As Object, e As EventArgs) Handles NodeListBoxDOF.Click, NodeListBoxDOF.KeyUp

        'update the radio buttons and the num up down from the selected item of the listbox

        'Update radio buttons
        RadioButtonFree.Checked = False
        RadioButtonFixed.Checked = False
        RadioButtonForced.Checked = False
        RadioButtonSpring.Checked = False

        If NodeListBoxDOF.Items(NodeListBoxDOF.SelectedIndex).ToString.StartsWith("Trans. /x  -  ") Then

            If _dxeDOF = RBT_NodeDataClass.ConstraintType.free Then
                RadioButtonFree.Checked = True
            End If
            If _dxeDOF = RBT_NodeDataClass.ConstraintType.fixed Then
                RadioButtonFixed.Checked = True
            End If
            If _dxeDOF = RBT_NodeDataClass.ConstraintType.forced Then
                RadioButtonForced.Checked = True
                ' The Double field is converted implicitly to the control's text.
                NUD_ConstraintValue.Text = _dxeDOFval
            End If
            If _dxeDOF = RBT_NodeDataClass.ConstraintType.spring Then
                RadioButtonSpring.Checked = True
                NUD_ConstraintValue.Text = _dxeDOFval
            End If

        ElseIf NodeListBoxDOF.Items(NodeListBoxDOF.SelectedIndex).ToString.StartsWith("Trans. /y  -  ") Then

            If _dyeDOF = RBT_NodeDataClass.ConstraintType.free Then
                RadioButtonFree.Checked = True
            End If
            If _dyeDOF = RBT_NodeDataClass.ConstraintType.fixed Then
                RadioButtonFixed.Checked = True
            End If
            If _dyeDOF = RBT_NodeDataClass.ConstraintType.forced Then
                RadioButtonForced.Checked = True
                NUD_ConstraintValue.Text = _dyeDOFval
            End If
            If _dyeDOF = RBT_NodeDataClass.ConstraintType.spring Then
                RadioButtonSpring.Checked = True
                NUD_ConstraintValue.Text = _dyeDOFval
            End If

        ElseIf NodeListBoxDOF.Items(NodeListBoxDOF.SelectedIndex).ToString.StartsWith("Trans. /z  -  ") Then

            If _dzeDOF = RBT_NodeDataClass.ConstraintType.free Then
                RadioButtonFree.Checked = True
            End If
            If _dzeDOF = RBT_NodeDataClass.ConstraintType.fixed Then
                RadioButtonFixed.Checked = True
            End If
            If _dzeDOF = RBT_NodeDataClass.ConstraintType.forced Then
                RadioButtonForced.Checked = True
                NUD_ConstraintValue.Text = _dzeDOFval
            End If
            If _dzeDOF = RBT_NodeDataClass.ConstraintType.spring Then
                RadioButtonSpring.Checked = True
                NUD_ConstraintValue.Text = _dzeDOFval
            End If

        ElseIf NodeListBoxDOF.Items(NodeListBoxDOF.SelectedIndex).ToString.StartsWith("Rot.    /x  -  ") Then

            If _rxeDOF = RBT_NodeDataClass.ConstraintType.free Then
                RadioButtonFree.Checked = True
            End If
            If _rxeDOF = RBT_NodeDataClass.ConstraintType.fixed Then
                RadioButtonFixed.Checked = True
            End If
            If _rxeDOF = RBT_NodeDataClass.ConstraintType.forced Then
                RadioButtonForced.Checked = True
                NUD_ConstraintValue.Text = _rxeDOFval
            End If
            If _rxeDOF = RBT_NodeDataClass.ConstraintType.spring Then
                RadioButtonSpring.Checked = True
                NUD_ConstraintValue.Text = _rxeDOFval
            End If

        ElseIf NodeListBoxDOF.Items(NodeListBoxDOF.SelectedIndex).ToString.StartsWith("Rot.    /y  -  ") Then

            If _ryeDOF = RBT_NodeDataClass.ConstraintType.free Then
                RadioButtonFree.Checked = True
            End If
            If _ryeDOF = RBT_NodeDataClass.ConstraintType.fixed Then
                RadioButtonFixed.Checked = True
            End If
            If _ryeDOF = RBT_NodeDataClass.ConstraintType.forced Then
                RadioButtonForced.Checked = True
                NUD_ConstraintValue.Text = _ryeDOFval
            End If
            If _ryeDOF = RBT_NodeDataClass.ConstraintType.spring Then
                RadioButtonSpring.Checked = True
                NUD_ConstraintValue.Text = _ryeDOFval
            End If

        ElseIf NodeListBoxDOF.Items(NodeListBoxDOF.SelectedIndex).ToString.StartsWith("Rot.    /z  -  ") Then

            If _rzeDOF = RBT_NodeDataClass.ConstraintType.free Then
                RadioButtonFree.Checked = True
            End If
            If _rzeDOF = RBT_NodeDataClass.ConstraintType.fixed Then
                RadioButtonFixed.Checked = True
            End If
            If _rzeDOF = RBT_NodeDataClass.ConstraintType.forced Then
                RadioButtonForced.Checked = True
                NUD_ConstraintValue.Text = _rzeDOFval
            End If
            If _rzeDOF = RBT_NodeDataClass.ConstraintType.spring Then
                RadioButtonSpring.Checked = True
                NUD_ConstraintValue.Text = _rzeDOFval
            End If

        End If

    End Sub

    ''' <summary>
    ''' All selected nodes are written inside one undo record, so a single undo reverts the whole
    ''' edit. Each node's data is rebuilt from what it already stores, and only the fields that are
    ''' not various or NaN override it. Axes on which the selection disagrees therefore keep each
    ''' node's own setting.
    ''' </summary>
    Private Sub Nodes_PushValuesToObjectAttr()

        Dim undoRecord As UInt32 = doc.BeginUndoRecord("SetNodeData")


        For Each obj As RhinoObject In _ListNodes


            ' The new data object starts from the node's stored data, so fields skipped below keep
            ' the node's values when WriteToObject stores it.
            Dim myRBTNodeNew As New RBT_NodeDataClass(doc, RBT_NodeDataClass.GetRBTNodeData(obj))

            If Not _dxeDOF = RBT_NodeDataClass.ConstraintType.various Then
                myRBTNodeNew.TranslationX = _dxeDOF
            End If

            If Not _dyeDOF = RBT_NodeDataClass.ConstraintType.various Then
                myRBTNodeNew.TranslationY = _dyeDOF
            End If

            If Not _dzeDOF = RBT_NodeDataClass.ConstraintType.various Then
                myRBTNodeNew.TranslationZ = _dzeDOF
            End If

            If Not _rxeDOF = RBT_NodeDataClass.ConstraintType.various Then
                myRBTNodeNew.RotationX = _rxeDOF
            End If

            If Not _ryeDOF = RBT_NodeDataClass.ConstraintType.various Then
                myRBTNodeNew.RotationY = _ryeDOF
            End If

            If Not _rzeDOF = RBT_NodeDataClass.ConstraintType.various Then
                myRBTNodeNew.RotationZ = _rzeDOF
            End If

            ' Values are stored as text through the ValString properties. A free or fixed axis
            ' still writes its 0, while a NaN value leaves the node's stored value alone.
            If Not Double.IsNaN(_dxeDOFval) Then
                myRBTNodeNew.TranslationXValString = _dxeDOFval.ToString
            End If

            If Not Double.IsNaN(_dyeDOFval) Then
                myRBTNodeNew.TranslationYValString = _dyeDOFval.ToString
            End If

            If Not Double.IsNaN(_dzeDOFval) Then
                myRBTNodeNew.TranslationZValString = _dzeDOFval.ToString
            End If

            If Not Double.IsNaN(_rxeDOFval) Then
                myRBTNodeNew.RotationXValString = _rxeDOFval.ToString
            End If

            If Not Double.IsNaN(_ryeDOFval) Then
                myRBTNodeNew.RotationYValString = _ryeDOFval.ToString
            End If

            If Not Double.IsNaN(_rzeDOFval) Then
                myRBTNodeNew.RotationZValString = _rzeDOFval.ToString
            End If

            myRBTNodeNew.WriteToObject(obj)
        Next

        ' Only a nonzero undo serial number is closed.
        If undoRecord > 0 Then
            doc.EndUndoRecord(undoRecord)
        End If

        doc.Views.Redraw()

    End Sub

    ''' <summary>
    ''' True only when all three merged translation types are fixed. A various axis counts as not
    ''' fixed, which is why a mixed selection makes the translation button fix everything.
    ''' </summary>
    Private Function SelectionIsTranslationFixed() As Boolean

        If _dxeDOF = RBT_NodeDataClass.ConstraintType.fixed And _dyeDOF = RBT_NodeDataClass.ConstraintType.fixed And _dzeDOF = RBT_NodeDataClass.ConstraintType.fixed Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Same test for the three rotation types.
    ''' </summary>
    Private Function SelectionIsRotationFixed() As Boolean

        If _rxeDOF = RBT_NodeDataClass.ConstraintType.fixed And _ryeDOF = RBT_NodeDataClass.ConstraintType.fixed And _rzeDOF = RBT_NodeDataClass.ConstraintType.fixed Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' The value box is editable only for the two types that carry a number, spring and forced.
    ''' </summary>
    Private Sub RadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonFixed.CheckedChanged, RadioButtonFree.CheckedChanged, RadioButtonForced.CheckedChanged, RadioButtonSpring.CheckedChanged
        NUD_ConstraintValue.Enabled = RadioButtonSpring.Checked OrElse RadioButtonForced.Checked
    End Sub

#End Region

#Region "TabBeams"

    ''' <summary>
    ''' Beams whose data this tab shows and writes. Replaced on each UpdatePanelFrom and never
    ''' Nothing after that call.
    ''' </summary>
    Private _ListBeams As List(Of RhinoObject) = New List(Of RhinoObject)

    ''' <summary>
    ''' Runs on the angle control's ValueChangedByUser event. It writes the angle to the beams first
    ''' and then re-reads them, so the control shows the merged stored angle.
    ''' </summary>
    Private Sub Beams_AnyValueChangedByUser() Handles NUD_Angle.ValueChangedByUser

        Beams_PushValuesToObjectAttr()
        Beams_UpdatePanelTab()
        doc.Views.Redraw()

    End Sub

    ''' <summary>
    ''' All beam writes share one undo record. A NaN angle writes nothing, and a beam is rewritten
    ''' only when its angle differs. For example, beams at 0, 30 and 30 set to 30 rewrite only the
    ''' first.
    ''' </summary>
    Private Sub Beams_PushValuesToObjectAttr()

        Dim undoRecord As UInt32 = doc.BeginUndoRecord("SetBeamData")

        For Each beamrobj As RhinoObject In _ListBeams

            Dim RBTOBJ As New RBT_BeamDataClass(doc, RBT_BeamDataClass.GetRBTBeamData(beamrobj))

            If Not Double.IsNaN(NUD_Angle.Angle) Then
                If NUD_Angle.Angle <> RBTOBJ.Angle Then
                    RBTOBJ.Angle = NUD_Angle.Angle
                    RBTOBJ.WriteToObject(beamrobj)
                End If
            End If


        Next

        If undoRecord > 0 Then
            doc.EndUndoRecord(undoRecord)
        End If

        doc.Views.Redraw()

    End Sub

    ''' <summary>
    ''' Rebuilds the beam tab from _ListBeams. With no beams it resets the labels and disables the
    ''' controls. Otherwise it lists beam labels, shows the first beam's node labels, angle and
    ''' local Z vector, and then marks the fields on which other beams differ.
    ''' </summary>
    Private Sub Beams_UpdatePanelTab()

        'no beams
        If _ListBeams.Count = 0 Then
            TextBoxSelectedBeams.Text = "No Selected Beams"
            Label1stNode.Text = "-"
            Label2ndNode.Text = "-"
            LabelZVector.Text = "-"
            GroupBoxBeamDefNodes.Enabled = False
            GroupBoxAngle.Enabled = False
            ButtonReverse.Enabled = False
            NUD_Angle.SetStatus_Unset()
            Exit Sub
        End If

        'at least one beam
        GroupBoxBeamDefNodes.Enabled = True
        GroupBoxAngle.Enabled = True
        ButtonReverse.Enabled = True


        'update beam list

        TextBoxSelectedBeams.Text = "Selected Beams list: "

        For Each objR As RhinoObject In _ListBeams
            If TextBoxSelectedBeams.Text <> "Selected Beams list: " Then
                TextBoxSelectedBeams.Text &= ", "
            End If

            Dim BeamData As RBT_BeamDataClass = RBT_BeamDataClass.GetRBTBeamData(objR)

            ' A beam without readable data still takes a slot in the list, shown as "Err".
            TextBoxSelectedBeams.Text &= If(BeamData IsNot Nothing, BeamData.Label, "Err")
        Next

        'read first beam values
        Dim BeamData1 As RBT_BeamDataClass = RBT_BeamDataClass.GetRBTBeamData(_ListBeams(0))

        ' If the first beam cannot be read or its data is not acceptable, all three labels show
        ' ERROR and the angle control is unset.
        If BeamData1 Is Nothing OrElse BeamData1.DataIsAcceptable = False Then
            Label1stNode.Text = "ERROR"
            Label2ndNode.Text = "ERROR"
            LabelZVector.Text = "ERROR"
            NUD_Angle.SetStatus_Unset()
        Else

            'update information on panel or add varied if beam different
            Me.Label1stNode.Text = BeamData1.Label1stNode.ToString
            Me.Label2ndNode.Text = BeamData1.Label2ndNode.ToString
            NUD_Angle.SetValue(BeamData1.Angle)

            ' The Z vector is compared as text, formatted by the same call with the same argument
            ' in the loop below, so two beams match only when their formatted strings are equal.
            LabelZVector.Text = Steel4Tools.ToSteelString(BeamData1.GetLocalVectorZ, 15)

            ' Node labels are looked up in the document, and a label with no matching node object
            ' is marked as missing.
            If RBT_NodeDataClass.FindNodeObj(BeamData1.Label1stNode, doc) Is Nothing Then
                Label1stNode.Text &= " -MISSING!"
            End If
            If RBT_NodeDataClass.FindNodeObj(BeamData1.Label2ndNode, doc) Is Nothing Then
                Label2ndNode.Text &= " -MISSING!"
            End If

        End If

        'all other beams values (if more than one selected)
        For i As Integer = 1 To _ListBeams.Count - 1
            'read beam values
            Dim BeamDataMulti As RBT_BeamDataClass = RBT_BeamDataClass.GetRBTBeamData(_ListBeams(i))

            ' Any later beam that cannot be read puts all three labels back to ERROR and unsets
            ' the angle control.
            If BeamDataMulti Is Nothing OrElse BeamDataMulti.DataIsAcceptable = False Then
                Label1stNode.Text = "ERROR"
                Label2ndNode.Text = "ERROR"
                LabelZVector.Text = "ERROR"
                NUD_Angle.SetStatus_Unset()
            Else

                ' Every beam is compared with the first beam, not with the previous one. For node
                ' labels, one difference is enough to show *Various*.
                If BeamData1.Angle <> BeamDataMulti.Angle Then
                    NUD_Angle.SetStatus_Various()
                End If

                ' Once the label reads *Various* it never equals a formatted vector, so it stays
                ' *Various* for the remaining beams.
                If LabelZVector.Text <> Steel4Tools.ToSteelString(BeamDataMulti.GetLocalVectorZ, 15) Then
                    LabelZVector.Text = "*Various*"
                End If

                If BeamData1.Label1stNode <> BeamDataMulti.Label1stNode Then
                    Label1stNode.Text = "*Various*"
                End If

                If BeamData1.Label2ndNode <> BeamDataMulti.Label2ndNode Then
                    Label2ndNode.Text = "*Various*"
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Reverses the beams that are currently selected in the document, fetched again here rather
    ''' than taken from _ListBeams, then refreshes the tab from _ListBeams.
    ''' </summary>
    Private Sub ButtonReverse_Click(sender As Object, e As EventArgs) Handles ButtonReverse.Click

        RBT_BeamDataClass.ReverseBeams(doc, RBT_BeamDataClass.GetSelectedRBTBeams(doc))
        Beams_UpdatePanelTab()

    End Sub


    ''' <summary>
    ''' Asks for a name and rejects it if it is empty or already in the list. The list gains the
    ''' name only when CreateSet reports success. The group box is disabled while the set is
    ''' created.
    ''' </summary>
    Private Sub ButtonAddSet_Click(sender As Object, e As EventArgs) Handles ButtonAddSet.Click

        Dim newset As String = ""

        ' newset starts empty, so if the dialog leaves it unset the check below rejects it.
        UI.Dialogs.ShowEditBox("Set Manager", "Please type the Set Name", "", False, newset)

        If ListBoxSets.Items.Contains(newset) = False And newset <> "" Then
            GroupBoxBeamDefNodes.Enabled = False
            'create the set
            If RBT_BeamDataClass.CreateSet(newset) Then
                ListBoxSets.Items.Add(newset)
                ListBoxSets.SelectedItem = newset
            End If
            GroupBoxBeamDefNodes.Enabled = True
        Else
            RhinoApp.WriteLine("RBT - This set name is not valid")
        End If

    End Sub

    ''' <summary>
    ''' The list is changed only when RenameSet reports success. The renamed entry is removed and
    ''' added again at the end, then selected.
    ''' </summary>
    Private Sub ButtonRenameSet_Click(sender As Object, e As EventArgs) Handles ButtonRenameSet.Click

        If ListBoxSets.SelectedItems.Count > 0 Then

            Dim oldname As String = ListBoxSets.SelectedItem.ToString

            Dim newname As String = ""

            UI.Dialogs.ShowEditBox("Set Manager", "Please type the Set Name", oldname, False, newname)

            If RBT_BeamDataClass.RenameSet(doc, oldname, newname) Then
                ListBoxSets.Items.Remove(oldname)
                ListBoxSets.Items.Add(newname)
                ListBoxSets.SelectedItem = newname
            End If

        End If

    End Sub

    ''' <summary>
    ''' Shared by the add and remove buttons, with the sender choosing the filter. The set's beams
    ''' are tinted, the user picks beams, each picked beam is added to or removed from the set, the
    ''' tint is removed, and the set is selected again.
    ''' </summary>
    Private Sub ButtonsAddRemoveBeamsFromSet_Click(sender As Object, e As EventArgs) Handles ButtonAddBeamsToSet.Click, ButtonRemoveBeamsFromSet.Click

        'a set must be selected
        If ListBoxSets.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        'variables
        Dim setname As String = ListBoxSets.SelectedItem.ToString

        'gets which button was clicked
        Dim filter As RBT_BeamDataClass.GetBeamObject.FilterType = RBT_BeamDataClass.GetBeamObject.FilterType.None
        ' Adding offers only beams outside the set, and removing offers only beams inside it. Any
        ' other sender keeps FilterType.None.
        If sender Is ButtonAddBeamsToSet Then
            filter = RBT_BeamDataClass.GetBeamObject.FilterType.NotInBeamObjectsList
        ElseIf sender Is ButtonRemoveBeamsFromSet Then
            filter = RBT_BeamDataClass.GetBeamObject.FilterType.OnlyInBeamObjectsList
        End If

        'GB setts disabled
        GroupBoxBeamDefNodes.Enabled = False

        'get new list
        Dim EventHandlerEnabled As Boolean = My.Settings.EventHandlerEnabledStatus

        ' Select/deselect event handling is switched off for the whole operation. At the end it is
        ' set back to the value read from My.Settings just above.
        RBT_EventManagement.SetSelectDeselectEventsStatus(False)

        Dim targetBeamList As List(Of RhinoObject) = RBT_BeamDataClass.FindBeamsBySet(doc, setname)

        'give visual clue on all objects from the same set
        doc.Objects.UnselectAll(False)
        For Each robj As RhinoObject In targetBeamList
            ' Set members are tinted with an object colour so the user can see the set while
            ' picking.
            robj.Attributes.ObjectColor = Color.YellowGreen
            robj.Attributes.ColorSource = ObjectColorSource.ColorFromObject
            robj.CommitChanges()
        Next
        doc.Views.Redraw()

        'call new object selection of objects that match a certain set name
        Dim newsubset = New RBT_BeamDataClass.GetBeamObject(targetBeamList, filter)

        newsubset.SetCommandPrompt("Please select the beams you want to add to the set """ & setname & """:")


        newsubset.GroupSelect = False
        newsubset.SubObjectSelect = False
        ' At least one beam must be picked, and a maximum of 0 sets no upper limit.
        newsubset.GetMultiple(1, 0)

        'process results
        If newsubset.CommandResult() = Commands.Result.Success Then
            Dim objrefs As Rhino.DocObjects.ObjRef() = newsubset.Objects

            For Each objref As Rhino.DocObjects.ObjRef In objrefs

                Dim rbtobj As RBT_BeamDataClass = RBT_BeamDataClass.GetRBTBeamData(objref.Object)

                If sender Is ButtonAddBeamsToSet Then
                    rbtobj.AddToSet(setname)

                    rbtobj.WriteToObject(objref.Object)

                ElseIf sender Is ButtonRemoveBeamsFromSet Then

                    rbtobj.RemoveFromSet(setname)
                    rbtobj.WriteToObject(objref.Object)

                End If

            Next

        End If

        'finish giving visual clues
        For Each robj As RhinoObject In targetBeamList
            ' Every set member is switched back to layer colour. The tint stays stored in
            ' ObjectColor but is no longer used for display.
            robj.Attributes.ColorSource = ObjectColorSource.ColorFromLayer
            robj.CommitChanges()
        Next
        doc.Views.Redraw()


        'reselect items of the set after modification
        RBT_BeamDataClass.SelectBeamsBySet(doc, setname)

        ' Puts the event status back only after the reselection above, so that selection is also
        ' made with the events switched off.
        RBT_EventManagement.SetSelectDeselectEventsStatus(EventHandlerEnabled)

        'GB setts enabled i.e. all controls on the panel
        GroupBoxBeamDefNodes.Enabled = True

    End Sub

    ''' <summary>
    ''' Removes the set from the document's beams first, then drops the name from the list.
    ''' </summary>
    Private Sub ButtonRemSet_Click(sender As Object, e As EventArgs) Handles ButtonRemSet.Click

        'find name of the set to be deleted
        If ListBoxSets.SelectedItems.Count > 0 Then

            RBT_BeamDataClass.RemoveSetEverywhere(doc, ListBoxSets.SelectedItem.ToString)

            ListBoxSets.Items.Remove(ListBoxSets.SelectedItem)

        End If

    End Sub

    ''' <summary>
    ''' Entering the set manager tab reloads the list of set names from the document each time, so
    ''' sets created or removed elsewhere show up here.
    ''' </summary>
    Private Sub ActivateTabSetManager_SetTabSelected(sender As Object, e As EventArgs) Handles TabControlPanel.Selected

        If TabControlPanel.SelectedTab Is TabControlPanel.TabPages("TabPageSetManager") Then

            GroupBoxBeamDefNodes.Enabled = True

            ListBoxSets.Items.Clear()
            For Each RBTSetName As String In RBT_BeamDataClass.GetExistingRBTBeamSets(doc)
                ListBoxSets.Items.Add(RBTSetName)
            Next

            If ListBoxSets.SelectedItems.Count > 0 Then
                RBT_BeamDataClass.SelectBeamsBySet(doc, ListBoxSets.SelectedItem.ToString)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Choosing a set in the list selects that set's beams in the document.
    ''' </summary>
    Private Sub ListBoxSets_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBoxSets.SelectedIndexChanged

        If ListBoxSets.SelectedItems.Count > 0 Then
            RBT_BeamDataClass.SelectBeamsBySet(doc, ListBoxSets.SelectedItem.ToString)
        End If

    End Sub

#End Region

#Region "TabDisplay"

    ''' <summary>
    ''' True while the display controls are set from the designer and then from the settings, so
    ''' that the ValueChanged they raise saves no half-loaded value over a stored one.
    ''' </summary>
    Private _LoadingDisplayTab As Boolean = True

    ''' <summary>
    ''' The NumericUpDown Value assignments throw if a stored setting is out of range: text height
    ''' must be 2.6 to 30, offset -1000 to 1000. They also raise ValueChanged, which saves nothing
    ''' while the tab is loading. The check boxes use Click, so setting Checked does not.
    ''' </summary>
    Public Sub RefreshDisplayTab()
        _LoadingDisplayTab = True

        ''beam display settings

        Me.CheckBoxShowPreview.Checked = My.Settings.ShowPreview
        Me.CheckBoxShowAxis.Checked = My.Settings.ShowLocalAxis

        ''nodes display settings
        Me.CheckBoxEnableNodesAnnotations.Checked = My.Settings.ShowAnnotation
        Me.CheckBoxShowNodesConstraints.Checked = My.Settings.ShowNodesConstraints
        Me.CheckBoxShowNodesLabels.Checked = My.Settings.ShowNodesLabels
        ' These two Value assignments are the ones that can throw when a stored setting is out of
        ' the control's range.
        Me.NUD_TextHeight.Value = My.Settings.AnnotationHeight
        Me.NUD_TextOffset.Value = My.Settings.AnnotationOffset

        'set color buttons
        Me.ButtonColorFreeNodes.BackColor = My.Settings.ColorFree
        Me.ButtonColorFixedNodes.BackColor = My.Settings.ColorFixed
        Me.ButtonColorRotFixedNodes.BackColor = My.Settings.ColorRotationFixed
        Me.ButtonColorTraFixedNodes.BackColor = My.Settings.ColorTranslationFixed

        Me.ButtonColorOtherNodes.BackColor = My.Settings.ColorOthers
        ' The flag is cleared only after every assignment has succeeded. If an assignment above
        ' throws, it stays True and DisplaySettingsChanged ignores edits until a later refresh
        ' completes.
        _LoadingDisplayTab = False

    End Sub

    ''' <summary>
    ''' Any change saves every display setting from the current state of the controls, not only the
    ''' one that changed, then persists them with Save and redraws the views.
    ''' </summary>
    Private Sub DisplaySettingsChanged(sender As Object, e As EventArgs) Handles CheckBoxShowPreview.Click, NUD_TextHeight.ValueChanged, NUD_TextOffset.ValueChanged, CheckBoxEnableNodesAnnotations.Click, CheckBoxShowNodesConstraints.Click, CheckBoxShowNodesLabels.Click, CheckBoxShowAxis.Click
        If _LoadingDisplayTab Then Return

        My.Settings.ShowPreview = CheckBoxShowPreview.Checked
        My.Settings.ShowLocalAxis = CheckBoxShowAxis.Checked
        My.Settings.ShowAnnotation = CheckBoxEnableNodesAnnotations.Checked
        My.Settings.ShowNodesConstraints = CheckBoxShowNodesConstraints.Checked
        My.Settings.ShowNodesLabels = CheckBoxShowNodesLabels.Checked
        ' AnnotationHeight is stored as an Integer. Convert.ToInt32 rounds a Decimal half to even,
        ' so 12.5 is stored as 12 and 13.5 as 14, and the box shows that rounded value on the next
        ' refresh.
        My.Settings.AnnotationHeight = Convert.ToInt32(NUD_TextHeight.Value)
        My.Settings.AnnotationOffset = Convert.ToDouble(NUD_TextOffset.Value)


        My.Settings.Save()
        doc.Views.Redraw()

    End Sub

    ''' <summary>
    ''' col starts as the button's colour, so the button keeps it unless the dialog changes it. All
    ''' five colours are then saved from the buttons, and DisplaySettingsChanged saves the remaining
    ''' settings and redraws.
    ''' </summary>
    Private Sub ButtonsColorClicked(sender As Object, e As EventArgs) Handles ButtonColorFreeNodes.Click, ButtonColorFixedNodes.Click, ButtonColorRotFixedNodes.Click, ButtonColorTraFixedNodes.Click, ButtonColorOtherNodes.Click

        Dim bt As Button = DirectCast(sender, Button)
        Dim col As Drawing.Color = bt.BackColor

        UI.Dialogs.ShowColorDialog(col, False, "Pick a color for nodes annotations")

        bt.BackColor = col

        My.Settings.ColorFree = ButtonColorFreeNodes.BackColor
        My.Settings.ColorRotationFixed = ButtonColorRotFixedNodes.BackColor
        My.Settings.ColorTranslationFixed = ButtonColorTraFixedNodes.BackColor
        My.Settings.ColorOthers = ButtonColorOtherNodes.BackColor
        My.Settings.ColorFixed = ButtonColorFixedNodes.BackColor

        ' Routing through DisplaySettingsChanged also applies its loading guard, along with the
        ' Save call and the redraw.
        DisplaySettingsChanged(sender, e)

    End Sub

    ''' <summary>
    ''' Handled on CheckedChanged rather than Click, so the sub-options follow both user clicks and
    ''' the value set by RefreshDisplayTab.
    ''' </summary>
    Private Sub CheckBoxEnableNodesAnnotations_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxEnableNodesAnnotations.CheckedChanged

        ''enable/disable the sub controls linked to the enable annotation display
        CheckBoxShowNodesConstraints.Enabled = CheckBoxEnableNodesAnnotations.Checked
        CheckBoxShowNodesLabels.Enabled = CheckBoxEnableNodesAnnotations.Checked

    End Sub

#End Region

End Class
End Namespace
