''' <summary>
''' Holds one process-wide LegacyMode flag that any code can read or set.
''' </summary>
Module modGlobal
    Public LegacyMode As Boolean
End Module
