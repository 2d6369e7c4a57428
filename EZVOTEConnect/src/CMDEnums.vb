''' <summary>
''' None is the first member, so an unset value reads as None.
''' </summary>
Public Enum CloudServerUpdateStatusEnum
    None
    Updated
    Outdated
    ''' <summary>Not yet known to be updated: the server is asked again.</summary>
    UpdateRequired = None
End Enum
Public Enum BuildVersion
    None
    V3_0_59
    V3_0_128
    V3_0_134
    V3_0_174
    V3_0_205
End Enum
