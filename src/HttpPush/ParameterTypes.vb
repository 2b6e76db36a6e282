' Parameter kinds numbered explicitly 0 to 8, so reordering keeps their values.
Namespace HttpPush
Public Enum ParameterTypes
    ID = 0
    Flags = 1
    Rule = 2
    ERule = 3
    Point = 4
    Status = 5
    CCID = 6
    Register = 7
    Events = 8
End Enum
End Namespace
