' Stand-in for the CAD host's SDK (RhinoCommon): panels, the status bar and the small dialogs. Panels
' are shown in the host's main window when there is one; the dialogs read their answer from standard
' input like the command line.
Imports Rhino.Input
Imports Rhino.PlugIns

Namespace Rhino.UI

    Public Module Panels
        Private ReadOnly Registered As New Dictionary(Of Guid, Type)
        Private ReadOnly Created As New Dictionary(Of Guid, Object)

        Public Sub RegisterPanel(plugIn As PlugIn, panelType As Type, caption As String, icon As Drawing.Icon)
            Registered(panelType.GUID) = panelType
        End Sub

        ''' <summary>Creates the panel once and shows it in the host's main window.</summary>
        Public Sub OpenPanel(panelId As Guid)
            If Not Registered.ContainsKey(panelId) Then Return
            If Not Created.ContainsKey(panelId) Then Created(panelId) = Activator.CreateInstance(Registered(panelId))
            Dim window = TryCast(RhinoApp.MainApplicationWindow, Control)
            Dim panel = TryCast(Created(panelId), Control)
            If window IsNot Nothing AndAlso panel IsNot Nothing AndAlso panel.Parent Is Nothing Then
                panel.Dock = DockStyle.Fill
                window.Controls.Add(panel)
            End If
        End Sub

        Public Function GetRegisteredPanelIds() As Guid()
            Return Registered.Keys.ToArray()
        End Function

        Public Function GetPanel(panelId As Guid) As Object
            Dim panel As Object = Nothing
            Created.TryGetValue(panelId, panel)
            Return panel
        End Function
    End Module

    Public Module StatusBar
        Public Property ProgressLabel As String
        Public Property ProgressPosition As Integer
        Public Property Message As String

        Public Function ShowProgressMeter(lowerLimit As Integer, upperLimit As Integer, label As String, embedLabel As Boolean, showPercentComplete As Boolean) As Integer
            ProgressLabel = label
            ProgressPosition = lowerLimit
            Return 1
        End Function

        Public Function UpdateProgressMeter(position As Integer, absolute As Boolean) As Integer
            ProgressPosition = If(absolute, position, ProgressPosition + position)
            Return 1
        End Function

        Public Sub HideProgressMeter()
            ProgressLabel = Nothing
        End Sub

        Public Sub SetMessagePane(message As String)
            StatusBar.Message = message
        End Sub
    End Module

    Public Module Dialogs
        ''' <summary>An empty answer keeps the default text.</summary>
        Public Function ShowEditBox(title As String, message As String, defaultText As String, multiline As Boolean, ByRef text As String) As Boolean
            Dim line = RhinoGet.ReadAnswer(title & " - " & message)
            If line Is Nothing Then Return False
            text = If(line = "", defaultText, line)
            Return True
        End Function

        ''' <summary>A colour name or #RRGGBB; an empty answer keeps the colour.</summary>
        Public Function ShowColorDialog(ByRef color As Drawing.Color, includeButtonColors As Boolean, dialogTitle As String) As Boolean
            Do
                Dim line = RhinoGet.ReadAnswer(dialogTitle)
                If line Is Nothing Then Return False
                If line = "" Then Return True
                Try
                    color = Drawing.ColorTranslator.FromHtml(line)
                    Return True
                Catch ex As Exception
                    ' No colour name or #RRGGBB: asked again.
                End Try
            Loop
        End Function
    End Module

End Namespace
