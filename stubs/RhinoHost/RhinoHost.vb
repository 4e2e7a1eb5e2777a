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
        ' One reader of standard input fills a queue; the window's thread takes each line, as a command
        ' when it is idle, or as the answer to the prompt it waits in (a typed command's or a panel's).
        Dim input = Console.In
        Console.SetIn(New QueuedLines())
        Dim reader As New Thread(Sub() ReadLines(input, window)) With {.IsBackground = True}
        AddHandler window.Shown, Sub()
                                     Console.Write("Command: ")
                                     reader.Start()
                                 End Sub
        Application.Run(window)
    End Sub

    Private ReadOnly Lines As New Concurrent.BlockingCollection(Of String)
    Private Ended As Boolean

    ''' <summary>The host's Console.In: each line comes from the queue; Nothing at the end of input.</summary>
    Private Class QueuedLines
        Inherits TextReader
        Public Overrides Function ReadLine() As String
            Dim line As String = Nothing
            Return If(Lines.TryTake(line, Timeout.Infinite), line, Nothing)
        End Function
    End Class

    Private Sub ReadLines(input As TextReader, window As Form)
        Try
            Do
                Dim line = input.ReadLine()
                If line Is Nothing Then Exit Do
                Lines.Add(line)
                window.BeginInvoke(New Action(AddressOf RunNextCommand))
            Loop
            Lines.CompleteAdding()
            window.BeginInvoke(New Action(AddressOf window.Close))
        Catch ex As InvalidOperationException
            ' The window has closed (Exit).
        End Try
    End Sub

    ''' <summary>Runs the next queued line as a command, unless a prompt has taken it already.</summary>
    Private Sub RunNextCommand()
        Dim line As String = Nothing
        If Ended OrElse Not Lines.TryTake(line) Then Return
        If line.Trim() = "Exit" Then
            Ended = True
            CType(RhinoApp.MainApplicationWindow, Form).Close()
            Return
        End If
        Execute(line.Trim())
        Console.Write("Command: ")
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
