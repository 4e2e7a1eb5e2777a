Namespace RhinoBeamTools


<System.Runtime.InteropServices.Guid("66158d87-940e-4bc3-81ab-228972a163b7")>
Public Class RBT_ReverseBeam
    Inherits TomKodCommons_RH5.TomKod.TomKodCommand

    ' ***********************************************************************************************************************

    Public Overrides ReadOnly Property EnglishName() As String
        Get
            Return "RBT_ReverseBeam"
        End Get
    End Property

    Protected Overrides ReadOnly Property CommandContextHelpUrl As String
        Get
            Return "https://wiki.plugin-docs.example/doku.php?id=start:plugins:rhinobeamtools:rbt-usermanual#rbt_reversebeam"
        End Get
    End Property

    ' ***********************************************************************************************************************

    Protected Overrides Function RunTkCommand(ByVal doc As Rhino.RhinoDoc, ByVal mode As Rhino.Commands.RunMode) As Rhino.Commands.Result
        ' Selection is done by the beam getter and reversal by RBT_BeamDataClass.ReverseBeams,
        ' whose result becomes the command result.
        Return RBT_BeamDataClass.ReverseBeams(doc, RBT_BeamDataClass.GetBeamObject.UserSelectBeams())
    End Function

    ''' <summary>
    ''' Marked obsolete with the error flag set, so any call to this method is a compile error.
    ''' </summary>
    <Obsolete("Use the new version where the beam reversal function is separated from the GetObject", True)> _
    Public Shared Function ReverseBeams(doc As Rhino.RhinoDoc) As Rhino.Commands.Result

        ' Turning on the RBT Layers if needed
        RBT_Common.CreateRBTLayers(doc)

        ' Starting the UNDO record for this command
        Dim CC_UndoRecord As UInteger = doc.BeginUndoRecord("RBT_ReverseBeam")

        ' Collecting Beam Objects
        Dim gBeam As New RBT_BeamDataClass.GetBeamObject
        gBeam.SetCommandPrompt("Please select the beams")

        gBeam.GeometryFilter = Rhino.DocObjects.ObjectType.Curve
        gBeam.GetMultiple(1, 0)
        gBeam.EnablePreSelect(True, True)

        ' Exit on error (cancel or escape, ...)
        If gBeam.CommandResult() = Rhino.Commands.Result.Success Then

            ' returning the object list
            Dim MyObjref() As Rhino.DocObjects.ObjRef = gBeam.Objects()
            For i As Integer = 0 To MyObjref.Length - 1

                Dim CurObj As Rhino.DocObjects.RhinoObject = MyObjref(i).Object()

                ' Detecting if the object is a Line Curve
                Dim CurL As Rhino.Geometry.LineCurve = TryCast(CurObj.Geometry(), Rhino.Geometry.LineCurve)
                ' Only LineCurve beams are handled. Other curve types are skipped without a
                ' message.
                If CurL IsNot Nothing Then

                    If CurL.Reverse() = True Then

                        Try

                            ' Swapping the beam data & annotation
                            ' The onlything done event can be without NodeStore as parameter is this situation (no split done yet)
                            RBT_BeamDataClass.GetRBTBeamData(CurObj).SwapNodes().WriteToObject(CurObj)
                            ' Colour is reset to the layer's, and an end arrowhead marks the new
                            ' direction.
                            CurObj.Attributes.ColorSource = Rhino.DocObjects.ObjectColorSource.ColorFromLayer
                            CurObj.Attributes.ObjectDecoration = Rhino.DocObjects.ObjectDecoration.EndArrowhead

                            ' Attribute edits take effect on the document object only once
                            ' committed.
                            CurObj.CommitChanges()

                        Catch ex As Exception
                            Rhino.RhinoApp.WriteLine("RBT_Error: The command failed to get the beam data")
                        End Try

                    End If
                End If
            Next
        End If


        ' Updating the viewport
        doc.Views.ActiveView.Redraw()

        ' Closing the UNDO record for this command
        doc.EndUndoRecord(CC_UndoRecord)

        Return Rhino.Commands.Result.Success

    End Function


End Class


End Namespace
