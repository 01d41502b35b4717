' Stand-in for Word's generated interop assembly: Word is a host program with no COM here, and the
' program only declares a variable of this type.
Namespace Global.Word
    Public Class ApplicationClass
    End Class
End Namespace
