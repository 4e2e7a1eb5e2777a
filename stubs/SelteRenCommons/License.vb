' Stand-in for the maker's commons library: the licence (the licence server, which refuses
' every request, and the SelteRen command base that runs behind the licence check).

Namespace SelteRenCommons_License.SelteRen

''' <summary>
''' A command that runs only behind the licence check (see TomKodCommand).
''' </summary>
Public MustInherit Class SelteRenCommand
    Inherits TomKodCommons_RH5.TomKod.TomKodCommand
End Class

''' <summary>
''' The licence server. Here it refuses every request: no key, setting or date makes a licence
''' valid.
''' </summary>
Public Class LicenceServer

    Public Const Refusal As String = "The licence server refused the licence."

    ''' <summary>
    ''' Asks the server whether key (Nothing: the key kept on this computer, of which there is
    ''' none) holds a valid licence. The answer is always False.
    ''' </summary>
    Public Shared Function Check(key As String) As Boolean
        Return False
    End Function

End Class

End Namespace
