Namespace cViewCLASS
Public Class myReverserClass
    Implements IComparer  ' Implement reverse sort.

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer  _
       Implements IComparer.Compare


        ' Arguments are swapped so the sort runs in descending order, ignoring case.
        Return New CaseInsensitiveComparer().Compare(y, x)

    End Function
End Class
End Namespace
