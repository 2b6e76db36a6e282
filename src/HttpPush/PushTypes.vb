' Two push kinds with explicit values: Push is 0, PushCmd is 1.
Namespace HttpPush
Public Enum PushTypes
    Push = 0
    PushCmd = 1
End Enum
End Namespace
