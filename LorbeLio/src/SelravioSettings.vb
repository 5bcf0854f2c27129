''' <summary>
''' Holds an enumeration of settings whose only member, TempPath, equals zero.
''' </summary>
<Serializable()>
Friend Module SelravioSettings
    Public Enum aSetting
        TempPath = 0
    End Enum
End Module
