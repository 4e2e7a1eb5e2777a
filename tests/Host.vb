Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Joins the plug-in as the host program does: one window thread, the plug-in loaded through the host
''' stand-in, a new document per test; commands run behind the licence check through RunTkCommand,
''' with their prompts answered on Console.In.
''' </summary>
Public Module Host
    Private _window As Form
    Public PlugIn As PlugIns.PlugIn

    ''' <summary>Runs the test body on the window thread, with a new active document.</summary>
    Public Sub OnUi(body As Action(Of RhinoDoc))
        If _window Is Nothing Then Start()
        Dim failure As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
        _window.Invoke(Sub()
                           Try
                               body(RhinoDoc.Create())
                           Catch ex As Exception
                               failure = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                           End Try
                       End Sub)
        failure?.Throw()
    End Sub

    Private Sub Start()
        Dim ready As New ManualResetEventSlim
        Dim t As New Thread(Sub()
                                _window = New Form
                                _window.CreateControl()
                                Dim handle = _window.Handle
                                RhinoApp.MainApplicationWindow = _window
                                RhinoDoc.Create()
                                PlugIn = PlugIns.PlugIn.LoadPlugIn(GetType(RBT_Refresh).Assembly)
                                ready.Set()
                                Application.Run()
                            End Sub) With {.IsBackground = True}
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        ready.Wait()
    End Sub

    ''' <summary>Runs a command's RunTkCommand (behind the licence check) with these answers on Console.In.</summary>
    Public Function Run(name As String, ParamArray answers() As String) As Result
        Console.SetIn(New StringReader(String.Join(vbLf, answers) & vbLf))
        Dim command = PlugIn.GetCommands().First(Function(c) c.EnglishName = name)
        Try
            Return CType(command.GetType().GetMethod("RunTkCommand", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(command, {RhinoDoc.ActiveDoc, RunMode.Scripted}), Result)
        Catch ex As TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Throw
        End Try
    End Function

    ''' <summary>Lets the window thread handle its messages (timers, dialogs) for a while.</summary>
    Public Sub Pump(milliseconds As Integer)
        Dim until = Date.Now.AddMilliseconds(milliseconds)
        While Date.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    Public Function Panel() As RBT_Panel
        Return DirectCast(UI.Panels.GetPanel(GetType(RBT_Panel).GUID), RBT_Panel)
    End Function

    Public Function Nodes(doc As RhinoDoc) As List(Of RBT_NodeDataClass)
        Return RBT_NodeDataClass.GetExistingRBTNodes(doc).Select(Function(o) RBT_NodeDataClass.GetRBTNodeData(o)).ToList()
    End Function

    Public Function Beams(doc As RhinoDoc) As List(Of RBT_BeamDataClass)
        Return RBT_BeamDataClass.GetExistingRBTBeams(doc).Select(Function(o) RBT_BeamDataClass.GetRBTBeamData(o)).ToList()
    End Function

    ''' <summary>Imports the given curves as beams through RBT_ImportLines (originals deleted).</summary>
    Public Sub ImportCurves(doc As RhinoDoc, ParamArray curves() As Curve)
        Dim ids = curves.Select(Function(c) doc.Objects.AddCurve(c).ToString())
        Run("RBT_ImportLines", String.Join(" ", ids), "Yes", "4", "4", "4")
    End Sub
End Module
