' Stand-in for edocs.exe, the program that the update centre updates: an empty program whose only
' use is its file version, set when it is built.
Module Program
    Sub Main()
    End Sub
End Module
