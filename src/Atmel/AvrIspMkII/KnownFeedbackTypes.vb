' Enumerations for programmer commands, programming modes and operation results. No member has an
' explicit value, so each number follows declaration order: Undefined and Serial are 0, and
' inserting a member renumbers those after it.
Namespace Atmel.AvrIspMkII

Public Enum AvrIspMkIICommands
    Undefined
    EraseDevice
    ReadSignature
    HelpInfo
    ReadDevice
    WriteDevice
    VerifyDevice
    WriteAndVerifyDevice
    ReadFuses
    VerifyFuses
End Enum

Public Enum AvrIspMkIIProgrammingModes
    Serial
    Parallel
End Enum

Public Enum KnownFeedbackTypes
    Undefined
    AvrIspNotFound
    NoDeviceSpecified

    SignatureRead

    ParametersLoaded

    ProgrammingModeEntered
    ProgrammingModeLeft
    CouldNotEnterProgramMode

    Fuse0Read
    Fuse1Read
    Fuse2Read
    FusesVerified

    FlashRead
    FlashOutputFileWritten
    EepromRead
    EepromOutputFileWritten

    FlashVerified
    EepromVerified

    FlashWritten
    EepromWritten

    Erased
End Enum
End Namespace
