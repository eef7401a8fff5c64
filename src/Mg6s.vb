' Stand-in for the code's hidden-string decoder, which TimelineEntry.TransformByte calls.
' By this project's rule no working decoder is written: this module lets the build pass
' and refuses to decode.
Friend Module Mg6s
    Function Lm52(key As Integer, value As Byte) As Integer
        Throw New NotSupportedException("Mg6s is a stand-in: the hidden-string decoder is not provided.")
    End Function
End Module
