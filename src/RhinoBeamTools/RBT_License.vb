' Licensing command named RBT_License. Its other behaviour comes from the inherited license
' template.
Imports TomKodCommons_RH5.TomKod

Namespace RhinoBeamTools

Public Class RBT_License
    Inherits TomKodCommons_RH5.TomKod.TomKod_Command_Template_License

    Public Overrides ReadOnly Property EnglishName() As String
        Get
            Return "RBT_License"
        End Get
    End Property

End Class

End Namespace
