' Stand-in for the CAD host's SDK (RhinoCommon): commands, plug-in loading (the host's part, here so
' that the host program and the tests join a plug-in the same way) and the command line.
Imports Rhino.Commands
Imports Rhino.PlugIns

Namespace Rhino.Commands

    Public Enum Result
        Success = 0
        Cancel = 1
        [Nothing] = 2
        Failure = 3
    End Enum

    Public Enum RunMode
        Interactive = 0
        Scripted = 1
    End Enum

    Public MustInherit Class Command
        Public MustOverride ReadOnly Property EnglishName As String

        Protected Overridable ReadOnly Property CommandContextHelpUrl As String
            Get
                Return ""
            End Get
        End Property

        Protected Friend MustOverride Function RunCommand(doc As RhinoDoc, mode As RunMode) As Result
    End Class

End Namespace

Namespace Rhino.PlugIns

    Public Enum LoadReturnCode
        Success = 0
        ErrorShowDialog = 1
        ErrorNoDialog = 2
    End Enum

    Public MustInherit Class PlugIn
        Private Shared ReadOnly Loaded As New List(Of PlugIn)
        Private ReadOnly _commands As New List(Of Command)

        Protected Overridable Function OnLoad(ByRef errorMessage As String) As LoadReturnCode
            Return LoadReturnCode.Success
        End Function

        Public Function GetCommands() As Command()
            Return _commands.ToArray()
        End Function

        Friend Shared Function FindCommand(englishName As String) As Command
            Return Loaded.SelectMany(Function(p) p._commands).FirstOrDefault(Function(c) String.Equals(c.EnglishName, englishName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' Creates the assembly's plug-in and each of its commands, then calls OnLoad. An assembly is
        ''' loaded once: a second call gives the same plug-in.
        ''' </summary>
        Public Shared Function LoadPlugIn(assembly As Reflection.Assembly) As PlugIn
            Dim existing = Loaded.FirstOrDefault(Function(p) p.GetType().Assembly Is assembly)
            If existing IsNot Nothing Then Return existing
            Dim types = assembly.GetTypes().Where(Function(t) t.IsClass AndAlso Not t.IsAbstract)
            Dim plugIn = DirectCast(Activator.CreateInstance(types.First(Function(t) GetType(PlugIn).IsAssignableFrom(t))), PlugIn)
            For Each t In types.Where(Function(c) GetType(Command).IsAssignableFrom(c) AndAlso c.GetConstructor(Type.EmptyTypes) IsNot Nothing)
                plugIn._commands.Add(DirectCast(Activator.CreateInstance(t), Command))
            Next
            Dim message As String = ""
            If plugIn.OnLoad(message) <> LoadReturnCode.Success Then Throw New InvalidOperationException("The plug-in did not load: " & message)
            Loaded.Add(plugIn)
            Return plugIn
        End Function
    End Class

End Namespace

Namespace Rhino

    Public Module RhinoApp
        ''' <summary>The host's main window; Nothing when there is none.</summary>
        Public Property MainApplicationWindow As System.Windows.Forms.IWin32Window

        Public Sub Write(message As String)
            Console.Write(message)
        End Sub

        Public Sub Write(format As String, ParamArray args() As Object)
            Console.Write(format, args)
        End Sub

        Public Sub WriteLine(message As String)
            Console.WriteLine(message)
        End Sub

        Public Sub WriteLine(format As String, ParamArray args() As Object)
            Console.WriteLine(format, args)
        End Sub

        Public Sub Wait()
            System.Windows.Forms.Application.DoEvents()
        End Sub

        ''' <summary>
        ''' Runs a loaded plug-in's command by its English name on the active document; a leading
        ''' "-" runs it scripted. False when no command has that name or it does not succeed.
        ''' </summary>
        Public Function RunScript(script As String, echo As Boolean) As Boolean
            Dim name = script.Trim()
            Dim mode = If(name.StartsWith("-"), RunMode.Scripted, RunMode.Interactive)
            Dim command = PlugIn.FindCommand(name.TrimStart("-"c))
            If command Is Nothing Then
                WriteLine("Unknown command: " & name)
                Return False
            End If
            Return command.RunCommand(RhinoDoc.ActiveDoc, mode) = Result.Success
        End Function
    End Module

End Namespace
