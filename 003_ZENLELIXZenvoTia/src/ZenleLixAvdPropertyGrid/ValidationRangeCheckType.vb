' Range check modes: disabled, automatic or manual, numbered implicitly from 0.
Namespace ZenleLixAvdPropertyGrid
    Public Enum ValidationRangeCheckType
        Disabled
        Automatic
        Manual
    End Enum
End Namespace
