Namespace Atmel.AvrIspMkII
''' <summary>
''' One command for the AVR ISP mkII programmer, and what the programmer's tool answered to it.
''' </summary>
Public Class clsAvrIspMkIICommand
    Public Command As AvrIspMkIICommands = AvrIspMkIICommands.Undefined

    ''' <summary>
    ''' Every KnownFeedbackTypes member, False until the tool's output shows it.
    ''' </summary>
    Public KnownFeedback As New Dictionary(Of KnownFeedbackTypes, Boolean)
    Public ReadSignatureBytes() As Byte = New Byte() {}
    ''' <summary>
    ''' Fuse bytes 0 (low), 1 (high) and 2 (extended), as read by ReadFuses.
    ''' </summary>
    Public ReadFuses(2) As Byte

    Public Sub New()
        For Each enType As KnownFeedbackTypes In [Enum].GetValues(GetType(KnownFeedbackTypes))
            KnownFeedback.Add(enType, False)
        Next
    End Sub

    Public Sub New(ByVal enCommand As AvrIspMkIICommands)
        Me.New()
        Command = enCommand
    End Sub

    Public ReadOnly Property AllFusesWereRead() As Boolean
        Get
            Return KnownFeedback(KnownFeedbackTypes.Fuse0Read) AndAlso _
                   KnownFeedback(KnownFeedbackTypes.Fuse1Read) AndAlso _
                   KnownFeedback(KnownFeedbackTypes.Fuse2Read)
        End Get
    End Property

    ''' <summary>
    ''' Each output line names one feedback in words, with its data after a colon:
    ''' "Flash output file written.", "Signature read: 1E 95 03", "Fuse 1 read: D9".
    ''' Lines that name no KnownFeedbackTypes member are ignored.
    ''' </summary>
    Public Sub ParseOutput(ByVal sOutput As String)
        For Each sLine As String In sOutput.Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            Dim sParts() As String = sLine.Split(":"c)
            Dim enType As KnownFeedbackTypes
            If [Enum].TryParse(sParts(0).Replace(" ", "").TrimEnd("."c), True, enType) _
                    AndAlso [Enum].IsDefined(GetType(KnownFeedbackTypes), enType) Then
                KnownFeedback(enType) = True
                Select Case enType
                    Case KnownFeedbackTypes.SignatureRead
                        ReadSignatureBytes = Shares.str2hex(sParts(1).Replace(" ", ""))
                    Case KnownFeedbackTypes.Fuse0Read, KnownFeedbackTypes.Fuse1Read, KnownFeedbackTypes.Fuse2Read
                        ReadFuses(enType - KnownFeedbackTypes.Fuse0Read) = CByte("&H" & sParts(1).Trim)
                End Select
            End If
        Next
    End Sub
End Class
End Namespace
