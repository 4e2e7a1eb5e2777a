Namespace RhinoBeamTools
Partial Class RBT_Panel
    Inherits System.Windows.Forms.UserControl

    'Required by the User Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the User Control Designer
    'It can be modified using the User Control Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GroupBoxNodes = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ButtonAllFixed = New System.Windows.Forms.Button()
        Me.ButtonTransFixed = New System.Windows.Forms.Button()
        Me.ButtonRotFixed = New System.Windows.Forms.Button()
        Me.NUD_ConstraintValue = New System.Windows.Forms.NumericUpDown()
        Me.RadioButtonSpring = New System.Windows.Forms.RadioButton()
        Me.RadioButtonForced = New System.Windows.Forms.RadioButton()
        Me.RadioButtonFree = New System.Windows.Forms.RadioButton()
        Me.RadioButtonFixed = New System.Windows.Forms.RadioButton()
        Me.NodeListBoxDOF = New System.Windows.Forms.ListBox()
        Me.TabControlPanel = New System.Windows.Forms.TabControl()
        Me.TabNodes = New System.Windows.Forms.TabPage()
        Me.TextBoxSelectedNodes = New System.Windows.Forms.TextBox()
        Me.TabBeams = New System.Windows.Forms.TabPage()
        Me.TextBoxSelectedBeams = New System.Windows.Forms.TextBox()
        Me.GroupBoxAngle = New System.Windows.Forms.GroupBox()
        Me.NUD_Angle = New SelteRenCommons_UI.Tk_AngleUDWithMinMax()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.LabelZVector = New System.Windows.Forms.Label()
        Me.ButtonReverse = New System.Windows.Forms.Button()
        Me.GroupBoxBeamDefNodes = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label2ndNode = New System.Windows.Forms.Label()
        Me.Label1stNode = New System.Windows.Forms.Label()
        Me.TabPageSetManager = New System.Windows.Forms.TabPage()
        Me.GroupBoxSets = New System.Windows.Forms.GroupBox()
        Me.ButtonRemoveBeamsFromSet = New System.Windows.Forms.Button()
        Me.ButtonAddBeamsToSet = New System.Windows.Forms.Button()
        Me.ButtonRenameSet = New System.Windows.Forms.Button()
        Me.ButtonRemSet = New System.Windows.Forms.Button()
        Me.ButtonAddSet = New System.Windows.Forms.Button()
        Me.ListBoxSets = New System.Windows.Forms.ListBox()
        Me.TabPageDisplay = New System.Windows.Forms.TabPage()
        Me.GroupBoxNodesDisplay = New System.Windows.Forms.GroupBox()
        Me.ButtonColorFixedNodes = New System.Windows.Forms.Button()
        Me.ButtonColorOtherNodes = New System.Windows.Forms.Button()
        Me.ButtonColorRotFixedNodes = New System.Windows.Forms.Button()
        Me.ButtonColorTraFixedNodes = New System.Windows.Forms.Button()
        Me.ButtonColorFreeNodes = New System.Windows.Forms.Button()
        Me.NUD_TextOffset = New System.Windows.Forms.NumericUpDown()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.NUD_TextHeight = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CheckBoxShowNodesConstraints = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowNodesLabels = New System.Windows.Forms.CheckBox()
        Me.CheckBoxEnableNodesAnnotations = New System.Windows.Forms.CheckBox()
        Me.GroupBoxBeamsDisplay = New System.Windows.Forms.GroupBox()
        Me.CheckBoxShowPreview = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowAxis = New System.Windows.Forms.CheckBox()
        Me.TimerUpdatePanelDelay = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTipDOF = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBoxNodes.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.NUD_ConstraintValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControlPanel.SuspendLayout()
        Me.TabNodes.SuspendLayout()
        Me.TabBeams.SuspendLayout()
        Me.GroupBoxAngle.SuspendLayout()
        CType(Me.NUD_Angle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxBeamDefNodes.SuspendLayout()
        Me.TabPageSetManager.SuspendLayout()
        Me.GroupBoxSets.SuspendLayout()
        Me.TabPageDisplay.SuspendLayout()
        Me.GroupBoxNodesDisplay.SuspendLayout()
        CType(Me.NUD_TextOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_TextHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxBeamsDisplay.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxNodes
        '
        Me.GroupBoxNodes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GroupBoxNodes.Controls.Add(Me.TableLayoutPanel1)
        Me.GroupBoxNodes.Controls.Add(Me.NUD_ConstraintValue)
        Me.GroupBoxNodes.Controls.Add(Me.RadioButtonSpring)
        Me.GroupBoxNodes.Controls.Add(Me.RadioButtonForced)
        Me.GroupBoxNodes.Controls.Add(Me.RadioButtonFree)
        Me.GroupBoxNodes.Controls.Add(Me.RadioButtonFixed)
        Me.GroupBoxNodes.Controls.Add(Me.NodeListBoxDOF)
        Me.GroupBoxNodes.Location = New System.Drawing.Point(6, 37)
        Me.GroupBoxNodes.Name = "GroupBoxNodes"
        Me.GroupBoxNodes.Size = New System.Drawing.Size(220, 422)
        Me.GroupBoxNodes.TabIndex = 2
        Me.GroupBoxNodes.TabStop = False
        Me.GroupBoxNodes.Text = "DoFs"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 34.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonAllFixed, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonTransFixed, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonRotFixed, 2, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(6, 193)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(207, 57)
        Me.TableLayoutPanel1.TabIndex = 6
        '
        'ButtonAllFixed
        '
        Me.ButtonAllFixed.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ButtonAllFixed.BackgroundImage = My.Resources.Btn1
        Me.ButtonAllFixed.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ButtonAllFixed.Location = New System.Drawing.Point(11, 7)
        Me.ButtonAllFixed.Name = "ButtonAllFixed"
        Me.ButtonAllFixed.Size = New System.Drawing.Size(46, 43)
        Me.ButtonAllFixed.TabIndex = 4
        Me.ButtonAllFixed.Text = " "
        Me.ToolTipDOF.SetToolTip(Me.ButtonAllFixed, "Set every degree of freedom to 'Fixed' or 'Free'")
        Me.ButtonAllFixed.UseVisualStyleBackColor = True
        '
        'ButtonTransFixed
        '
        Me.ButtonTransFixed.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ButtonTransFixed.BackgroundImage = My.Resources.Btn2
        Me.ButtonTransFixed.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ButtonTransFixed.Location = New System.Drawing.Point(79, 7)
        Me.ButtonTransFixed.Name = "ButtonTransFixed"
        Me.ButtonTransFixed.Size = New System.Drawing.Size(46, 43)
        Me.ButtonTransFixed.TabIndex = 4
        Me.ButtonTransFixed.Text = " "
        Me.ToolTipDOF.SetToolTip(Me.ButtonTransFixed, "Set translations to 'Fixed' or 'Free'")
        Me.ButtonTransFixed.UseVisualStyleBackColor = True
        '
        'ButtonRotFixed
        '
        Me.ButtonRotFixed.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ButtonRotFixed.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonRotFixed.BackgroundImage = My.Resources.Btn3
        Me.ButtonRotFixed.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ButtonRotFixed.Location = New System.Drawing.Point(148, 7)
        Me.ButtonRotFixed.Name = "ButtonRotFixed"
        Me.ButtonRotFixed.Size = New System.Drawing.Size(46, 43)
        Me.ButtonRotFixed.TabIndex = 4
        Me.ButtonRotFixed.Text = " "
        Me.ToolTipDOF.SetToolTip(Me.ButtonRotFixed, "Set rotations to 'Fixed' or 'Free'")
        Me.ButtonRotFixed.UseVisualStyleBackColor = False
        '
        'NUD_ConstraintValue
        '
        Me.NUD_ConstraintValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NUD_ConstraintValue.DecimalPlaces = 3
        Me.NUD_ConstraintValue.Location = New System.Drawing.Point(130, 154)
        Me.NUD_ConstraintValue.Maximum = New Decimal(New Integer() {-1304428545, 434162106, 542, 0})
        Me.NUD_ConstraintValue.Minimum = New Decimal(New Integer() {-559939585, 902409669, 54, -2147483648})
        Me.NUD_ConstraintValue.Name = "NUD_ConstraintValue"
        Me.NUD_ConstraintValue.Size = New System.Drawing.Size(83, 20)
        Me.NUD_ConstraintValue.TabIndex = 5
        Me.ToolTipDOF.SetToolTip(Me.NUD_ConstraintValue, "Set value for 'Spring' or 'Forced' DoFs")
        '
        'RadioButtonSpring
        '
        Me.RadioButtonSpring.AutoSize = True
        Me.RadioButtonSpring.Location = New System.Drawing.Point(6, 170)
        Me.RadioButtonSpring.Name = "RadioButtonSpring"
        Me.RadioButtonSpring.Size = New System.Drawing.Size(55, 17)
        Me.RadioButtonSpring.TabIndex = 1
        Me.RadioButtonSpring.Text = "Spring"
        Me.RadioButtonSpring.UseVisualStyleBackColor = True
        '
        'RadioButtonForced
        '
        Me.RadioButtonForced.AutoSize = True
        Me.RadioButtonForced.Location = New System.Drawing.Point(67, 170)
        Me.RadioButtonForced.Name = "RadioButtonForced"
        Me.RadioButtonForced.Size = New System.Drawing.Size(58, 17)
        Me.RadioButtonForced.TabIndex = 1
        Me.RadioButtonForced.Text = "Forced"
        Me.RadioButtonForced.UseVisualStyleBackColor = True
        '
        'RadioButtonFree
        '
        Me.RadioButtonFree.AutoSize = True
        Me.RadioButtonFree.Checked = True
        Me.RadioButtonFree.Location = New System.Drawing.Point(68, 147)
        Me.RadioButtonFree.Name = "RadioButtonFree"
        Me.RadioButtonFree.Size = New System.Drawing.Size(46, 17)
        Me.RadioButtonFree.TabIndex = 1
        Me.RadioButtonFree.TabStop = True
        Me.RadioButtonFree.Text = "Free"
        Me.RadioButtonFree.UseVisualStyleBackColor = True
        '
        'RadioButtonFixed
        '
        Me.RadioButtonFixed.AutoSize = True
        Me.RadioButtonFixed.Location = New System.Drawing.Point(7, 147)
        Me.RadioButtonFixed.Name = "RadioButtonFixed"
        Me.RadioButtonFixed.Size = New System.Drawing.Size(50, 17)
        Me.RadioButtonFixed.TabIndex = 1
        Me.RadioButtonFixed.TabStop = True
        Me.RadioButtonFixed.Text = "Fixed"
        Me.RadioButtonFixed.UseVisualStyleBackColor = True
        '
        'NodeListBoxDOF
        '
        Me.NodeListBoxDOF.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NodeListBoxDOF.FormattingEnabled = True
        Me.NodeListBoxDOF.Items.AddRange(New Object() {"Trans. /x  -  Free", "Trans. /y  -  Free", "Trans. /z  -  Free", "Rot.    /x  -  Free", "Rot.    /y  -  Free", "Rot.    /z  -  Free"})
        Me.NodeListBoxDOF.Location = New System.Drawing.Point(7, 19)
        Me.NodeListBoxDOF.Name = "NodeListBoxDOF"
        Me.NodeListBoxDOF.Size = New System.Drawing.Size(207, 108)
        Me.NodeListBoxDOF.TabIndex = 0
        Me.ToolTipDOF.SetToolTip(Me.NodeListBoxDOF, "The selected nodes' degrees of freedom.")
        '
        'TabControlPanel
        '
        Me.TabControlPanel.Controls.Add(Me.TabNodes)
        Me.TabControlPanel.Controls.Add(Me.TabBeams)
        Me.TabControlPanel.Controls.Add(Me.TabPageSetManager)
        Me.TabControlPanel.Controls.Add(Me.TabPageDisplay)
        Me.TabControlPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel.Location = New System.Drawing.Point(0, 0)
        Me.TabControlPanel.Name = "TabControlPanel"
        Me.TabControlPanel.SelectedIndex = 0
        Me.TabControlPanel.Size = New System.Drawing.Size(240, 491)
        Me.TabControlPanel.TabIndex = 3
        '
        'TabNodes
        '
        Me.TabNodes.AutoScroll = True
        Me.TabNodes.AutoScrollMinSize = New System.Drawing.Size(206, 303)
        Me.TabNodes.Controls.Add(Me.TextBoxSelectedNodes)
        Me.TabNodes.Controls.Add(Me.GroupBoxNodes)
        Me.TabNodes.Location = New System.Drawing.Point(4, 22)
        Me.TabNodes.Name = "TabNodes"
        Me.TabNodes.Padding = New System.Windows.Forms.Padding(3)
        Me.TabNodes.Size = New System.Drawing.Size(232, 465)
        Me.TabNodes.TabIndex = 0
        Me.TabNodes.Text = "Nodes"
        Me.TabNodes.UseVisualStyleBackColor = True
        '
        'TextBoxSelectedNodes
        '
        Me.TextBoxSelectedNodes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxSelectedNodes.Location = New System.Drawing.Point(6, 7)
        Me.TextBoxSelectedNodes.Name = "TextBoxSelectedNodes"
        Me.TextBoxSelectedNodes.ReadOnly = True
        Me.TextBoxSelectedNodes.Size = New System.Drawing.Size(220, 20)
        Me.TextBoxSelectedNodes.TabIndex = 3
        '
        'TabBeams
        '
        Me.TabBeams.AutoScroll = True
        Me.TabBeams.AutoScrollMinSize = New System.Drawing.Size(213, 267)
        Me.TabBeams.Controls.Add(Me.TextBoxSelectedBeams)
        Me.TabBeams.Controls.Add(Me.GroupBoxAngle)
        Me.TabBeams.Controls.Add(Me.ButtonReverse)
        Me.TabBeams.Controls.Add(Me.GroupBoxBeamDefNodes)
        Me.TabBeams.Location = New System.Drawing.Point(4, 22)
        Me.TabBeams.Name = "TabBeams"
        Me.TabBeams.Padding = New System.Windows.Forms.Padding(3)
        Me.TabBeams.Size = New System.Drawing.Size(232, 465)
        Me.TabBeams.TabIndex = 1
        Me.TabBeams.Text = "Beams"
        Me.TabBeams.UseVisualStyleBackColor = True
        '
        'TextBoxSelectedBeams
        '
        Me.TextBoxSelectedBeams.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxSelectedBeams.Location = New System.Drawing.Point(6, 7)
        Me.TextBoxSelectedBeams.Name = "TextBoxSelectedBeams"
        Me.TextBoxSelectedBeams.ReadOnly = True
        Me.TextBoxSelectedBeams.Size = New System.Drawing.Size(220, 20)
        Me.TextBoxSelectedBeams.TabIndex = 14
        '
        'GroupBoxAngle
        '
        Me.GroupBoxAngle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxAngle.Controls.Add(Me.NUD_Angle)
        Me.GroupBoxAngle.Controls.Add(Me.Label12)
        Me.GroupBoxAngle.Controls.Add(Me.LabelZVector)
        Me.GroupBoxAngle.Location = New System.Drawing.Point(6, 114)
        Me.GroupBoxAngle.Name = "GroupBoxAngle"
        Me.GroupBoxAngle.Size = New System.Drawing.Size(220, 88)
        Me.GroupBoxAngle.TabIndex = 13
        Me.GroupBoxAngle.TabStop = False
        Me.GroupBoxAngle.Text = "Angle"
        '
        'NUD_Angle
        '
        Me.NUD_Angle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NUD_Angle.DecimalPlaces = 2
        Me.NUD_Angle.DisplayUnitText = "°"
        Me.NUD_Angle.Location = New System.Drawing.Point(6, 28)
        Me.NUD_Angle.Maximum = New Decimal(New Integer() {360001, 0, 0, 196608})
        Me.NUD_Angle.MaxValueText = "Various"
        Me.NUD_Angle.Minimum = New Decimal(New Integer() {360001, 0, 0, -2147287040})
        Me.NUD_Angle.MinValueText = "-"
        Me.NUD_Angle.Name = "NUD_Angle"
        Me.NUD_Angle.Size = New System.Drawing.Size(208, 20)
        Me.NUD_Angle.TabIndex = 12
        Me.ToolTipDOF.SetToolTip(Me.NUD_Angle, "Sets the beam's rotation angle." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Min = 0, max = 360" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Val" &
        "ues from -360 to 0 are allowed but will be converted into their positive equivalent" &
        ".")
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 62)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(80, 13)
        Me.Label12.TabIndex = 6
        Me.Label12.Text = "Z Local Vector:"
        '
        'LabelZVector
        '
        Me.LabelZVector.AutoSize = True
        Me.LabelZVector.Location = New System.Drawing.Point(95, 62)
        Me.LabelZVector.Name = "LabelZVector"
        Me.LabelZVector.Size = New System.Drawing.Size(10, 13)
        Me.LabelZVector.TabIndex = 6
        Me.LabelZVector.Text = "-"
        '
        'ButtonReverse
        '
        Me.ButtonReverse.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonReverse.Location = New System.Drawing.Point(6, 208)
        Me.ButtonReverse.Name = "ButtonReverse"
        Me.ButtonReverse.Size = New System.Drawing.Size(220, 23)
        Me.ButtonReverse.TabIndex = 12
        Me.ButtonReverse.Text = "Reverse Beams"
        Me.ButtonReverse.UseVisualStyleBackColor = True
        '
        'GroupBoxBeamDefNodes
        '
        Me.GroupBoxBeamDefNodes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxBeamDefNodes.Controls.Add(Me.Label1)
        Me.GroupBoxBeamDefNodes.Controls.Add(Me.Label2)
        Me.GroupBoxBeamDefNodes.Controls.Add(Me.Label2ndNode)
        Me.GroupBoxBeamDefNodes.Controls.Add(Me.Label1stNode)
        Me.GroupBoxBeamDefNodes.Location = New System.Drawing.Point(6, 29)
        Me.GroupBoxBeamDefNodes.Name = "GroupBoxBeamDefNodes"
        Me.GroupBoxBeamDefNodes.Size = New System.Drawing.Size(220, 79)
        Me.GroupBoxBeamDefNodes.TabIndex = 12
        Me.GroupBoxBeamDefNodes.TabStop = False
        Me.GroupBoxBeamDefNodes.Text = "Definition"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "First Node"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Second Node"
        '
        'Label2ndNode
        '
        Me.Label2ndNode.AutoSize = True
        Me.Label2ndNode.Location = New System.Drawing.Point(110, 49)
        Me.Label2ndNode.Name = "Label2ndNode"
        Me.Label2ndNode.Size = New System.Drawing.Size(10, 13)
        Me.Label2ndNode.TabIndex = 9
        Me.Label2ndNode.Text = "-"
        '
        'Label1stNode
        '
        Me.Label1stNode.AutoSize = True
        Me.Label1stNode.Location = New System.Drawing.Point(110, 25)
        Me.Label1stNode.Name = "Label1stNode"
        Me.Label1stNode.Size = New System.Drawing.Size(10, 13)
        Me.Label1stNode.TabIndex = 8
        Me.Label1stNode.Text = "-"
        '
        'TabPageSetManager
        '
        Me.TabPageSetManager.AutoScroll = True
        Me.TabPageSetManager.AutoScrollMinSize = New System.Drawing.Size(174, 345)
        Me.TabPageSetManager.Controls.Add(Me.GroupBoxSets)
        Me.TabPageSetManager.Location = New System.Drawing.Point(4, 22)
        Me.TabPageSetManager.Name = "TabPageSetManager"
        Me.TabPageSetManager.Size = New System.Drawing.Size(232, 465)
        Me.TabPageSetManager.TabIndex = 2
        Me.TabPageSetManager.Text = "Sets"
        Me.TabPageSetManager.UseVisualStyleBackColor = True
        '
        'GroupBoxSets
        '
        Me.GroupBoxSets.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GroupBoxSets.Controls.Add(Me.ButtonRemoveBeamsFromSet)
        Me.GroupBoxSets.Controls.Add(Me.ButtonAddBeamsToSet)
        Me.GroupBoxSets.Controls.Add(Me.ButtonRenameSet)
        Me.GroupBoxSets.Controls.Add(Me.ButtonRemSet)
        Me.GroupBoxSets.Controls.Add(Me.ButtonAddSet)
        Me.GroupBoxSets.Controls.Add(Me.ListBoxSets)
        Me.GroupBoxSets.Location = New System.Drawing.Point(4, 4)
        Me.GroupBoxSets.Name = "GroupBoxSets"
        Me.GroupBoxSets.Size = New System.Drawing.Size(222, 454)
        Me.GroupBoxSets.TabIndex = 0
        Me.GroupBoxSets.TabStop = False
        Me.GroupBoxSets.Text = "Sets of Beams"
        '
        'ButtonRemoveBeamsFromSet
        '
        Me.ButtonRemoveBeamsFromSet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRemoveBeamsFromSet.Location = New System.Drawing.Point(6, 272)
        Me.ButtonRemoveBeamsFromSet.Name = "ButtonRemoveBeamsFromSet"
        Me.ButtonRemoveBeamsFromSet.Size = New System.Drawing.Size(210, 23)
        Me.ButtonRemoveBeamsFromSet.TabIndex = 13
        Me.ButtonRemoveBeamsFromSet.Text = "Remove Beams from Set"
        Me.ButtonRemoveBeamsFromSet.UseVisualStyleBackColor = True
        '
        'ButtonAddBeamsToSet
        '
        Me.ButtonAddBeamsToSet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAddBeamsToSet.Location = New System.Drawing.Point(6, 243)
        Me.ButtonAddBeamsToSet.Name = "ButtonAddBeamsToSet"
        Me.ButtonAddBeamsToSet.Size = New System.Drawing.Size(210, 23)
        Me.ButtonAddBeamsToSet.TabIndex = 13
        Me.ButtonAddBeamsToSet.Text = "Add beams to Set"
        Me.ButtonAddBeamsToSet.UseVisualStyleBackColor = True
        '
        'ButtonRenameSet
        '
        Me.ButtonRenameSet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRenameSet.Location = New System.Drawing.Point(6, 214)
        Me.ButtonRenameSet.Name = "ButtonRenameSet"
        Me.ButtonRenameSet.Size = New System.Drawing.Size(210, 23)
        Me.ButtonRenameSet.TabIndex = 13
        Me.ButtonRenameSet.Text = "Rename Set"
        Me.ButtonRenameSet.UseVisualStyleBackColor = True
        '
        'ButtonRemSet
        '
        Me.ButtonRemSet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRemSet.Location = New System.Drawing.Point(6, 301)
        Me.ButtonRemSet.Name = "ButtonRemSet"
        Me.ButtonRemSet.Size = New System.Drawing.Size(210, 23)
        Me.ButtonRemSet.TabIndex = 12
        Me.ButtonRemSet.Text = "Remove Set"
        Me.ButtonRemSet.UseVisualStyleBackColor = True
        '
        'ButtonAddSet
        '
        Me.ButtonAddSet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAddSet.Location = New System.Drawing.Point(6, 185)
        Me.ButtonAddSet.Name = "ButtonAddSet"
        Me.ButtonAddSet.Size = New System.Drawing.Size(210, 23)
        Me.ButtonAddSet.TabIndex = 11
        Me.ButtonAddSet.Text = "Create Set"
        Me.ButtonAddSet.UseVisualStyleBackColor = True
        '
        'ListBoxSets
        '
        Me.ListBoxSets.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBoxSets.FormattingEnabled = True
        Me.ListBoxSets.Location = New System.Drawing.Point(6, 19)
        Me.ListBoxSets.Name = "ListBoxSets"
        Me.ListBoxSets.Size = New System.Drawing.Size(210, 160)
        Me.ListBoxSets.TabIndex = 10
        '
        'TabPageDisplay
        '
        Me.TabPageDisplay.AutoScroll = True
        Me.TabPageDisplay.AutoScrollMinSize = New System.Drawing.Size(189, 437)
        Me.TabPageDisplay.Controls.Add(Me.GroupBoxNodesDisplay)
        Me.TabPageDisplay.Controls.Add(Me.GroupBoxBeamsDisplay)
        Me.TabPageDisplay.Location = New System.Drawing.Point(4, 22)
        Me.TabPageDisplay.Name = "TabPageDisplay"
        Me.TabPageDisplay.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageDisplay.Size = New System.Drawing.Size(232, 465)
        Me.TabPageDisplay.TabIndex = 3
        Me.TabPageDisplay.Text = "Display"
        Me.TabPageDisplay.UseVisualStyleBackColor = True
        '
        'GroupBoxNodesDisplay
        '
        Me.GroupBoxNodesDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.ButtonColorFixedNodes)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.ButtonColorOtherNodes)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.ButtonColorRotFixedNodes)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.ButtonColorTraFixedNodes)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.ButtonColorFreeNodes)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.NUD_TextOffset)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.Label11)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.Label10)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.Label9)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.Label8)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.Label7)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.Label6)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.Label5)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.NUD_TextHeight)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.Label4)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.CheckBoxShowNodesConstraints)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.CheckBoxShowNodesLabels)
        Me.GroupBoxNodesDisplay.Controls.Add(Me.CheckBoxEnableNodesAnnotations)
        Me.GroupBoxNodesDisplay.Location = New System.Drawing.Point(6, 105)
        Me.GroupBoxNodesDisplay.Name = "GroupBoxNodesDisplay"
        Me.GroupBoxNodesDisplay.Size = New System.Drawing.Size(220, 321)
        Me.GroupBoxNodesDisplay.TabIndex = 3
        Me.GroupBoxNodesDisplay.TabStop = False
        Me.GroupBoxNodesDisplay.Text = "Nodes display"
        '
        'ButtonColorFixedNodes
        '
        Me.ButtonColorFixedNodes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonColorFixedNodes.Location = New System.Drawing.Point(134, 175)
        Me.ButtonColorFixedNodes.Name = "ButtonColorFixedNodes"
        Me.ButtonColorFixedNodes.Size = New System.Drawing.Size(79, 23)
        Me.ButtonColorFixedNodes.TabIndex = 3
        Me.ButtonColorFixedNodes.UseVisualStyleBackColor = True
        '
        'ButtonColorOtherNodes
        '
        Me.ButtonColorOtherNodes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonColorOtherNodes.Location = New System.Drawing.Point(134, 291)
        Me.ButtonColorOtherNodes.Name = "ButtonColorOtherNodes"
        Me.ButtonColorOtherNodes.Size = New System.Drawing.Size(79, 23)
        Me.ButtonColorOtherNodes.TabIndex = 3
        Me.ButtonColorOtherNodes.UseVisualStyleBackColor = True
        '
        'ButtonColorRotFixedNodes
        '
        Me.ButtonColorRotFixedNodes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonColorRotFixedNodes.Location = New System.Drawing.Point(134, 204)
        Me.ButtonColorRotFixedNodes.Name = "ButtonColorRotFixedNodes"
        Me.ButtonColorRotFixedNodes.Size = New System.Drawing.Size(79, 23)
        Me.ButtonColorRotFixedNodes.TabIndex = 3
        Me.ButtonColorRotFixedNodes.UseVisualStyleBackColor = True
        '
        'ButtonColorTraFixedNodes
        '
        Me.ButtonColorTraFixedNodes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonColorTraFixedNodes.Location = New System.Drawing.Point(134, 233)
        Me.ButtonColorTraFixedNodes.Name = "ButtonColorTraFixedNodes"
        Me.ButtonColorTraFixedNodes.Size = New System.Drawing.Size(79, 23)
        Me.ButtonColorTraFixedNodes.TabIndex = 3
        Me.ButtonColorTraFixedNodes.UseVisualStyleBackColor = True
        '
        'ButtonColorFreeNodes
        '
        Me.ButtonColorFreeNodes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonColorFreeNodes.Location = New System.Drawing.Point(134, 262)
        Me.ButtonColorFreeNodes.Name = "ButtonColorFreeNodes"
        Me.ButtonColorFreeNodes.Size = New System.Drawing.Size(79, 23)
        Me.ButtonColorFreeNodes.TabIndex = 3
        Me.ButtonColorFreeNodes.UseVisualStyleBackColor = True
        '
        'NUD_TextOffset
        '
        Me.NUD_TextOffset.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NUD_TextOffset.Location = New System.Drawing.Point(74, 118)
        Me.NUD_TextOffset.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NUD_TextOffset.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.NUD_TextOffset.Name = "NUD_TextOffset"
        Me.NUD_TextOffset.Size = New System.Drawing.Size(139, 20)
        Me.NUD_TextOffset.TabIndex = 2
        Me.NUD_TextOffset.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 180)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(64, 13)
        Me.Label11.TabIndex = 1
        Me.Label11.Text = "Fixed nodes"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 296)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(65, 13)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "Other nodes"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 209)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(104, 13)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Rotation-fixed nodes"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 238)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(116, 13)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "Translation-fixed nodes"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 267)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(60, 13)
        Me.Label7.TabIndex = 1
        Me.Label7.Text = "Free nodes"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(6, 156)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(92, 13)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Annotation colors:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 120)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(57, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Text offset"
        '
        'NUD_TextHeight
        '
        Me.NUD_TextHeight.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NUD_TextHeight.DecimalPlaces = 1
        Me.NUD_TextHeight.Location = New System.Drawing.Point(74, 92)
        Me.NUD_TextHeight.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.NUD_TextHeight.Minimum = New Decimal(New Integer() {26, 0, 0, 65536})
        Me.NUD_TextHeight.Name = "NUD_TextHeight"
        Me.NUD_TextHeight.Size = New System.Drawing.Size(139, 20)
        Me.NUD_TextHeight.TabIndex = 2
        Me.NUD_TextHeight.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 94)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Text height"
        '
        'CheckBoxShowNodesConstraints
        '
        Me.CheckBoxShowNodesConstraints.AutoSize = True
        Me.CheckBoxShowNodesConstraints.Checked = True
        Me.CheckBoxShowNodesConstraints.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxShowNodesConstraints.Location = New System.Drawing.Point(6, 65)
        Me.CheckBoxShowNodesConstraints.Name = "CheckBoxShowNodesConstraints"
        Me.CheckBoxShowNodesConstraints.Size = New System.Drawing.Size(134, 17)
        Me.CheckBoxShowNodesConstraints.TabIndex = 0
        Me.CheckBoxShowNodesConstraints.Text = "Show node constraints"
        Me.CheckBoxShowNodesConstraints.UseVisualStyleBackColor = True
        '
        'CheckBoxShowNodesLabels
        '
        Me.CheckBoxShowNodesLabels.AutoSize = True
        Me.CheckBoxShowNodesLabels.Checked = True
        Me.CheckBoxShowNodesLabels.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxShowNodesLabels.Location = New System.Drawing.Point(6, 42)
        Me.CheckBoxShowNodesLabels.Name = "CheckBoxShowNodesLabels"
        Me.CheckBoxShowNodesLabels.Size = New System.Drawing.Size(121, 17)
        Me.CheckBoxShowNodesLabels.TabIndex = 0
        Me.CheckBoxShowNodesLabels.Text = "Show Nodes Labels"
        Me.CheckBoxShowNodesLabels.UseVisualStyleBackColor = True
        '
        'CheckBoxEnableNodesAnnotations
        '
        Me.CheckBoxEnableNodesAnnotations.AutoSize = True
        Me.CheckBoxEnableNodesAnnotations.Checked = True
        Me.CheckBoxEnableNodesAnnotations.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxEnableNodesAnnotations.Location = New System.Drawing.Point(6, 19)
        Me.CheckBoxEnableNodesAnnotations.Name = "CheckBoxEnableNodesAnnotations"
        Me.CheckBoxEnableNodesAnnotations.Size = New System.Drawing.Size(117, 17)
        Me.CheckBoxEnableNodesAnnotations.TabIndex = 0
        Me.CheckBoxEnableNodesAnnotations.Text = "Enable annotations"
        Me.CheckBoxEnableNodesAnnotations.UseVisualStyleBackColor = True
        '
        'GroupBoxBeamsDisplay
        '
        Me.GroupBoxBeamsDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxBeamsDisplay.Controls.Add(Me.CheckBoxShowPreview)
        Me.GroupBoxBeamsDisplay.Controls.Add(Me.CheckBoxShowAxis)
        Me.GroupBoxBeamsDisplay.Location = New System.Drawing.Point(6, 6)
        Me.GroupBoxBeamsDisplay.Name = "GroupBoxBeamsDisplay"
        Me.GroupBoxBeamsDisplay.Size = New System.Drawing.Size(220, 93)
        Me.GroupBoxBeamsDisplay.TabIndex = 2
        Me.GroupBoxBeamsDisplay.TabStop = False
        Me.GroupBoxBeamsDisplay.Text = "Beams display"
        '
        'CheckBoxShowPreview
        '
        Me.CheckBoxShowPreview.AutoSize = True
        Me.CheckBoxShowPreview.Location = New System.Drawing.Point(6, 30)
        Me.CheckBoxShowPreview.Name = "CheckBoxShowPreview"
        Me.CheckBoxShowPreview.Size = New System.Drawing.Size(140, 17)
        Me.CheckBoxShowPreview.TabIndex = 0
        Me.CheckBoxShowPreview.Text = "Enable oriented preview"
        Me.ToolTipDOF.SetToolTip(Me.CheckBoxShowPreview, "Enable this option to display the beams' 3D preview")
        Me.CheckBoxShowPreview.UseVisualStyleBackColor = True
        '
        'CheckBoxShowAxis
        '
        Me.CheckBoxShowAxis.AutoSize = True
        Me.CheckBoxShowAxis.Checked = True
        Me.CheckBoxShowAxis.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxShowAxis.Location = New System.Drawing.Point(6, 53)
        Me.CheckBoxShowAxis.Name = "CheckBoxShowAxis"
        Me.CheckBoxShowAxis.Size = New System.Drawing.Size(144, 17)
        Me.CheckBoxShowAxis.TabIndex = 1
        Me.CheckBoxShowAxis.Text = "Enable local axes display"
        Me.ToolTipDOF.SetToolTip(Me.CheckBoxShowAxis, "Enable this option to display the beams' local axis")
        Me.CheckBoxShowAxis.UseVisualStyleBackColor = True
        '
        'TimerUpdatePanelDelay
        '
        Me.TimerUpdatePanelDelay.Interval = 300
        '
        'ToolTipDOF
        '
        Me.ToolTipDOF.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTipDOF.ToolTipTitle = "Info"
        '
        'RBT_Panel
        '
        Me.AutoSize = True
        Me.Controls.Add(Me.TabControlPanel)
        Me.Name = "RBT_Panel"
        Me.Size = New System.Drawing.Size(240, 491)
        Me.GroupBoxNodes.ResumeLayout(False)
        Me.GroupBoxNodes.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.NUD_ConstraintValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControlPanel.ResumeLayout(False)
        Me.TabNodes.ResumeLayout(False)
        Me.TabNodes.PerformLayout()
        Me.TabBeams.ResumeLayout(False)
        Me.TabBeams.PerformLayout()
        Me.GroupBoxAngle.ResumeLayout(False)
        Me.GroupBoxAngle.PerformLayout()
        CType(Me.NUD_Angle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxBeamDefNodes.ResumeLayout(False)
        Me.GroupBoxBeamDefNodes.PerformLayout()
        Me.TabPageSetManager.ResumeLayout(False)
        Me.GroupBoxSets.ResumeLayout(False)
        Me.TabPageDisplay.ResumeLayout(False)
        Me.GroupBoxNodesDisplay.ResumeLayout(False)
        Me.GroupBoxNodesDisplay.PerformLayout()
        CType(Me.NUD_TextOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_TextHeight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxBeamsDisplay.ResumeLayout(False)
        Me.GroupBoxBeamsDisplay.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NodeListBoxDOF As ListBox
    Friend WithEvents RadioButtonFixed As RadioButton
    Friend WithEvents RadioButtonFree As RadioButton
    Friend WithEvents RadioButtonForced As RadioButton
    Friend WithEvents RadioButtonSpring As RadioButton
    Friend WithEvents ButtonAllFixed As Button
    Friend WithEvents ButtonTransFixed As Button
    Friend WithEvents ButtonRotFixed As Button
    Friend WithEvents GroupBoxNodes As GroupBox
    Friend WithEvents TabControlPanel As TabControl
    Friend WithEvents TabNodes As TabPage
    Friend WithEvents TabBeams As TabPage
    Friend WithEvents Label2ndNode As Label
    Friend WithEvents Label1stNode As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBoxBeamDefNodes As GroupBox
    Friend WithEvents TabPageSetManager As TabPage
    Friend WithEvents GroupBoxSets As GroupBox
    Friend WithEvents ButtonRemSet As Button
    Friend WithEvents ButtonAddSet As Button
    Friend WithEvents ListBoxSets As ListBox
    Friend WithEvents ButtonReverse As Button
    Friend WithEvents ButtonRenameSet As Button
    Friend WithEvents ButtonRemoveBeamsFromSet As Button
    Friend WithEvents ButtonAddBeamsToSet As Button
    Friend WithEvents TabPageDisplay As TabPage
    Friend WithEvents GroupBoxBeamsDisplay As GroupBox
    Friend WithEvents CheckBoxShowPreview As CheckBox
    Friend WithEvents CheckBoxShowAxis As CheckBox
    Friend WithEvents GroupBoxNodesDisplay As GroupBox
    Friend WithEvents NUD_TextOffset As NumericUpDown
    Friend WithEvents Label5 As Label
    Friend WithEvents NUD_TextHeight As NumericUpDown
    Friend WithEvents Label4 As Label
    Friend WithEvents ButtonColorOtherNodes As Button
    Friend WithEvents ButtonColorRotFixedNodes As Button
    Friend WithEvents ButtonColorTraFixedNodes As Button
    Friend WithEvents ButtonColorFreeNodes As Button
    Friend WithEvents Label10 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents ButtonColorFixedNodes As Button
    Friend WithEvents Label11 As Label
    Friend WithEvents LabelZVector As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents GroupBoxAngle As GroupBox
    Friend WithEvents CheckBoxEnableNodesAnnotations As CheckBox
    Friend WithEvents NUD_Angle As SelteRenCommons_UI.Tk_AngleUDWithMinMax
    Friend WithEvents CheckBoxShowNodesConstraints As CheckBox
    Friend WithEvents CheckBoxShowNodesLabels As CheckBox
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents TimerUpdatePanelDelay As Timer
    Friend WithEvents TextBoxSelectedNodes As TextBox
    Friend WithEvents TextBoxSelectedBeams As TextBox
    Friend WithEvents ToolTipDOF As ToolTip
    Friend WithEvents NUD_ConstraintValue As NumericUpDown
End Class
End Namespace
