' Stand-in for the host program's LMUtilCOM10 library.
Namespace LMUtilCOM10
    Public Class VBHelpers
        Public Shared Function LMSplitString(s As String, separator As String) As String()
            Return s.Split(New String() {separator}, StringSplitOptions.None)
        End Function
    End Class
End Namespace
