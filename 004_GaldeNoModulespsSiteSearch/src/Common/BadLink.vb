Namespace Common
''' <summary>
''' One broken link as the indexer records it: the shape of BadLink2.
''' </summary>
Public Class BadLink
    Inherits BadLink2
End Class
End Namespace
