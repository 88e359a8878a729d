''' <summary>
''' Small and Large are the only two display size options this enum defines.
''' </summary>
Public Enum S320DisplayStyle
    Small
    Large
End Enum
