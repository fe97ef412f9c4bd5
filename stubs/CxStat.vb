'Stand-in for CxStat, the printer maker's status and command library, and for the one printer
'behind it. The printer is held in the public fields below; it answers on its own port only and
'does the printer's part of the maintenance commands that Module2.SetCommandStr builds:
'ESC, "P", a 6-character command, a 16-character parameter, an 8-character data length, data.
Module CxStat
    Public PrinterPort As Integer = 0
    Public SerialNo As String = ""
    Public FirmwareVersion As String = ""
    Public ResolutionV As Integer = 300 'vertical dots per inch
    Public PrintPosAdjust As Integer = 0 'stored print position adjust in dots

    'read serial number into buffer, return its length (0 on error)
    Public Function CvGetSerialNo(ByVal port As Integer, ByRef buffer As String) As Integer
        If port <> PrinterPort Then Return 0
        Return Fill(buffer, SerialNo)
    End Function

    'read firmware version into buffer, return its length (0 on error)
    Public Function CvGetVersion(ByVal port As Integer, ByRef buffer As String) As Integer
        If port <> PrinterPort Then Return 0
        Return Fill(buffer, FirmwareVersion)
    End Function

    'vertical resolution in dots per inch (0 on error)
    Public Function CvGetResolutionV(ByVal port As Integer) As Integer
        If port <> PrinterPort Then Return 0
        Return ResolutionV
    End Function

    'send a read command, put the reply into reply, return its length (negative on error)
    Public Function CvGetCommandEX(ByVal port As Integer, ByVal command As String, ByVal commandLength As Integer, ByRef reply As String, ByVal replySize As Integer) As Integer
        Dim answer As String = "PPA" & Format(PrintPosAdjust, "+000;-000") & Chr(13)
        If port <> PrinterPort OrElse Not IsPrintPosCommand(Left(command, commandLength), "MNT_RD") OrElse Len(answer) > replySize Then Return -1
        Return Fill(reply, answer)
    End Function

    'send a write command: 0 on failure, non-zero on success
    Public Function SetCommand(ByVal port As Integer, ByVal command As String, ByVal commandLength As Integer) As Integer
        command = Left(command, commandLength)
        Dim data As String = Mid(command, 33)
        If port <> PrinterPort OrElse Not IsPrintPosCommand(command, "MNT_WT") Then Return 0
        If Val(Mid(command, 25, 8)) <> Len(data) OrElse Not data Like "PPA[+-]###" & Chr(13) Then Return 0
        PrintPosAdjust = CInt(Mid(data, 4, 4))
        Return 1
    End Function

    Private Function IsPrintPosCommand(ByVal command As String, ByVal name As String) As Boolean
        Return Left(command, 24) = Chr(27) & "P" & name.PadRight(6) & "PRINT_POS_ADJUST"
    End Function

    'write text over the start of the caller's buffer, as the library does
    Private Function Fill(ByRef buffer As String, ByVal text As String) As Integer
        buffer = text & Mid(buffer, Len(text) + 1)
        Return Len(text)
    End Function
End Module
