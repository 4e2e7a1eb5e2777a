Public Class CommandTests

    <Fact>
    Public Sub ImportLinesSplitsCrossingCurvesIntoBeamsAndNodes()
        OnUi(Sub(doc)
                 ImportCurves(doc, New LineCurve(New Point3d(0, 0, 0), New Point3d(10, 0, 0)), New LineCurve(New Point3d(5, -5, 0), New Point3d(5, 5, 0)))
                 Assert.Equal(5, Nodes(doc).Count)
                 Assert.Equal(4, Beams(doc).Count)
                 Assert.Equal(9, doc.Objects.Count())
                 Assert.Equal("Beam Calculation::Nodes", doc.Layers(RBT_NodeDataClass.GetNodeLayer(doc, False).Index).FullPath)
             End Sub)
    End Sub

End Class
