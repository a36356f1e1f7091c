' Stand-in for ComponentOne's C1.C1Excel namespace: the files only import it.
Namespace C1.C1Excel
    Friend Module C1ExcelNamespace
    End Module
End Namespace
