' Whether a date-time editor shows only the date, only the time, or both.
Namespace ZenleLixAvdPropertyGrid
    Public Enum DateTimeType
        OnlyDate
        OnlyTime
        DateAndTime
    End Enum
End Namespace
