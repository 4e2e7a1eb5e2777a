' Stand-in for the CAD host program: makes a document (or opens the document file named on the command
' line), loads the plug-in beside it through the host SDK stand-in, shows a main window holding the
' panels the plug-in opens, and runs the commands typed on standard input. Its own words are SelAll,
' SelNone, Save <path> and Exit.
Imports System.IO
Imports System.Threading
Imports Rhino

Module RhinoHost

    <STAThread>
    Sub Main(args As String())
        Dim window As New Form With {.Width = 280, .Height = 560}
        RhinoApp.MainApplicationWindow = window
        ' The plug-in is loaded first, so that its data classes are found when the document is read.
        PlugIns.PlugIn.LoadPlugIn(Reflection.Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ExtBeamCalculation.dll")))
        Dim doc = If(args.Length > 0, RhinoDoc.Open(args(0)), RhinoDoc.Create())
        window.Text = "RhinoHost - " & If(doc.Name, "Untitled")
        For Each id In UI.Panels.GetRegisteredPanelIds()
            UI.Panels.OpenPanel(id)
        Next
        Dim reader As New Thread(Sub() ReadCommands(window)) With {.IsBackground = True}
        AddHandler window.Shown, Sub() reader.Start()
        Application.Run(window)
    End Sub

    Private Sub ReadCommands(window As Form)
        Do
            Console.Write("Command: ")
            Dim line = Console.In.ReadLine()
            If line Is Nothing OrElse line.Trim() = "Exit" Then Exit Do
            ' Commands run on the window's thread, where they may read their own prompts.
            window.Invoke(Sub() Execute(line.Trim()))
        Loop
        window.Invoke(Sub() window.Close())
    End Sub

    Private Sub Execute(line As String)
        Dim doc = RhinoDoc.ActiveDoc
        Try
            If line = "SelAll" Then
                For Each o In doc.Objects
                    o.Select(True, True)
                Next
            ElseIf line = "SelNone" Then
                doc.Objects.UnselectAll(False)
            ElseIf line.StartsWith("Save ") Then
                doc.SaveAs(line.Substring(5).Trim())
            ElseIf line <> "" Then
                RhinoApp.RunScript(line, False)
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

End Module
