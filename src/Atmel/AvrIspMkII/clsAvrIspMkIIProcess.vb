Namespace Atmel.AvrIspMkII
''' <summary>
''' Runs the AVR ISP mkII programmer's command-line tool, avrispmkii.exe (found on PATH), once for each
''' command: "avrispmkii.exe Command [Flash|Eeprom File] [FuseWord ExtendedFuse]", and hands its output
''' to the command.
''' </summary>
Public Class clsAvrIspMkIIProcess
    ''' <summary>The files that WriteDevice and VerifyDevice use.</summary>
    Public FileFlash As String = ""
    Public FileEeprom As String = ""
    ''' <summary>The files that ReadDevice writes.</summary>
    Public FileFlashOutput As String = ""
    Public FileEepromOutput As String = ""
    Public MemoryMode As MemoryTypes = MemoryTypes.Flash
    ''' <summary>
    ''' The fuses the device must have, which VerifyFuses checks: high byte then low byte, and the
    ''' extended byte.
    ''' </summary>
    Public FuseBytes As Integer = &HD9E2
    Public ExtendedFuseByte As Integer = &HFF

    Public Sub SendCommand(ByVal cmd As clsAvrIspMkIICommand)
        Dim bFlash As Boolean = (MemoryMode = MemoryTypes.Flash)
        Dim sArgs As String = cmd.Command.ToString
        Select Case cmd.Command
            Case AvrIspMkIICommands.ReadDevice
                sArgs &= String.Format(" {0} ""{1}""", MemoryMode, IIf(bFlash, FileFlashOutput, FileEepromOutput))
            Case AvrIspMkIICommands.WriteDevice, AvrIspMkIICommands.VerifyDevice, AvrIspMkIICommands.WriteAndVerifyDevice
                sArgs &= String.Format(" {0} ""{1}""", MemoryMode, IIf(bFlash, FileFlash, FileEeprom))
            Case AvrIspMkIICommands.VerifyFuses
                sArgs &= String.Format(" {0:X4} {1:X2}", FuseBytes, ExtendedFuseByte)
        End Select
        Try
            Dim psiTool As New ProcessStartInfo("avrispmkii.exe", sArgs)
            psiTool.UseShellExecute = False
            psiTool.RedirectStandardOutput = True
            Using prcTool As Process = Process.Start(psiTool)
                cmd.ParseOutput(prcTool.StandardOutput.ReadToEnd)
                prcTool.WaitForExit()
            End Using
        Catch ex As ComponentModel.Win32Exception
            'The tool is not installed
            cmd.KnownFeedback(KnownFeedbackTypes.AvrIspNotFound) = True
        End Try
    End Sub
End Class
End Namespace
