''' <summary>
''' Four symmetric cipher choices, numbered zero to three from TripleDES to Rijndael.
''' </summary>
Public Enum KeyType
    TripleDES = 0
    DES = 1
    RC2 = 2
    Rijndael = 3
End Enum
