Module Module2
    'Common constant
    Private Const FIRMVER_0100 As String = "DS40  1.00A    " 'protect Firmware version 1.00
    Private Const FIRMVER_0101 As String = "DS40  1.01     " 'FW version 1.01
    Private Const FIRMVER_LEN As Short = 10 'FW version Length
    Private Const FIRMVER_CS As String = "CX_CS" 'core version
    Private Const FIRMVER_PP As String = "CX_PP" 'core version
    Private Const FIRMVER_MP As String = "DS40 " 'core version

    Private Const DS40_MP_SERIAL As String = "DS4X" 'Serial for MP 

    ' Printer Specific 
    Private Const MP_SERIAL1 As String = "DS4X75000001" 'Serial for MP 1
    Private Const MP_SERIAL2 As String = "DS4X75000002" 'Serial for MP 2
    Private Const MP_SERIAL3 As String = "DS4X75000003" 'Serial for MP 3
    Private Const MP_SERIAL4 As String = "DS4X75000004" 'Serial for MP 4
    Private Const MP_SERIAL5 As String = "DS4X75000005" 'Serial for MP 5
    Private Const MP_SERIAL6 As String = "DS4X75000006" 'Serial for MP 6
    Private Const MP_SERIAL7 As String = "DS4X75000007" 'Serial for MP 7

    Private Const PRINT_POS_OFFSET As Single = 1.0 ' Print position offset for all printer = 1mm
    Private PrintPos As Single

    Private Const ESC As Short = &H1B
    Private Const BUFFER_SIZE As Short = 128 '128 bytes
    ''' <summary>
    ''' Every read shares this buffer and overwrites it, so take the reply from it before the next
    ''' read.
    ''' </summary>
    Private rb As String = New String(Chr(0), 512) 'Read buffer

    'read firmware version and serial number
    'check firmware version
    'check serial number
    'Return value:
    ' TRUE    - FW 1.00, FW 1.01, FW CX_PP or FW CX_CS on a printer with S/N MP 1-7 or a S/N other than DS4X
    ' FALSE   - otherwise

    Public Function PRINTER_SN_AND_VER(ByRef pver As String) As Boolean
        Dim rtn_int As Integer 'temp variable
        Dim s1 As String 'compare string
        Dim s_fw As String
        Dim s_serial As String = New String(Chr(0), 255) 'temp string space
        Dim f1 As Short
        Dim function_output As Boolean 'output variable

        function_output = False 'assume no change
        f1 = 0 'assume error

        'read serial number
        rtn_int = CxStat.CvGetSerialNo(GetCvPort.CvPort, s_serial)
        ' A reply shorter than a full serial is treated like a non-DS4X serial, so the firmware
        ' check still decides.
        If rtn_int >= Len(MP_SERIAL1) Then
            s1 = Left(s_serial, Len(MP_SERIAL1))
            Select Case s1
                Case MP_SERIAL1, MP_SERIAL2, MP_SERIAL3, MP_SERIAL4, MP_SERIAL5, MP_SERIAL6, MP_SERIAL7
                    f1 = 1
                Case Else
                    ' A DS4X serial outside MP 1-7 sets f1 to 0, so the result is False without
                    ' looking at the firmware.
                    s1 = Left(s_serial, Len(DS40_MP_SERIAL))
                    If s1 = DS40_MP_SERIAL Then
                        f1 = 0  'no limit
                    Else
                        f1 = 1
                    End If
            End Select
        Else
            f1 = 1
        End If

        'read FW version
        If f1 = 1 Then
            ' Only the first 10 characters are compared, so the trailing "A" and spaces of the
            ' constants are ignored.
            s_fw = Left(pver, FIRMVER_LEN)

            Select Case s_fw
                Case Left(FIRMVER_0101, FIRMVER_LEN)
                    f1 = 2

                Case Left(FIRMVER_0100, FIRMVER_LEN)
                    f1 = 2

                Case Else
                    'Read core version
                    s_fw = Left(pver, Len(FIRMVER_MP))
                    ' Any other "DS40 " firmware gives False here; only CX_PP and CX_CS cores give
                    ' True.
                    Select Case s_fw
                        Case FIRMVER_MP
                            f1 = 0
                        Case FIRMVER_PP
                            f1 = 2
                        Case FIRMVER_CS
                            f1 = 2
                        Case Else
                            '5/2/03 Adding New FW condition bases on Autoplug 2.00 Version
                            f1 = 0
                    End Select
            End Select
        End If

        ' f1 has three states: 0 rejects, 1 means the firmware still has to decide, and only 2
        ' returns True.
        If f1 = 2 Then
            function_output = True
        Else
            function_output = False
        End If
        Return function_output 'output
    End Function

    'set print position adjust parameter
    'input : 'T' = enable
    Public Function CHANGE_PRINT_POS_ADJUST(ByRef flag As Boolean) As Boolean
        Dim i As Short
        Dim ss As String = New String(Chr(0), 255)
        Dim fwver As String
        Dim ppos As Single
        Dim ires As Integer

        ' When False is passed, the printer is never contacted.
        If flag = False Then
            CHANGE_PRINT_POS_ADJUST = False
            Exit Function
        End If

        'read FW version
        CxStat.CvGetVersion(GetCvPort.CvPort, ss)

        'Check DS40 existing
        fwver = Left(ss, Len(FIRMVER_MP))
        If fwver <> FIRMVER_MP Then
            CHANGE_PRINT_POS_ADJUST = False
            Exit Function 'Core version don't match, don't enable Print Pos Adjust. 
        End If

        ' Only DS40 firmware reaches this point, and versions 1.00 and 1.01 stop here.
        fwver = Left(ss, FIRMVER_LEN)
        Select Case fwver
            Case Left(FIRMVER_0101, FIRMVER_LEN)
                CHANGE_PRINT_POS_ADJUST = False
                Exit Function

            Case Left(FIRMVER_0100, FIRMVER_LEN)
                CHANGE_PRINT_POS_ADJUST = False
                Exit Function
        End Select

        'read resolution dot per inch
        ires = CxStat.CvGetResolutionV(GetCvPort.CvPort)

        'read printer print position
        ss = PRINTER_MNTR_PrintPosAdj()

        ' At 300 dpi a reply of "PPA+024" is 24 dots, which is 2.032 mm, rounded to 2.0 mm, minus
        ' 1 mm gives 1.0 mm, and that is written back as 12 dots.
        If Left(ss, 3) <> "PPA" Then
            CHANGE_PRINT_POS_ADJUST = False
            Exit Function 'Error that firmware management read command support print pos adj data.
            'printer dealer need to upgrade the firmware. 
        Else
            '3 char to 4 digit print position
            ppos = Val(Mid(ss, 4, 4))
            'convert print pos. from dot/unit to mm
            PrintPos = (Math.Round(ppos / ires * 25.4, 1) - PRINT_POS_OFFSET)
        End If

        'convert print pos. from mm to dots
        'dots = mm / 25.4 * dots per inch
        i = CShort(Math.Round(PrintPos / 25.4 * ires, 0))

        'send value to CX by cmdline
        If PRINTER_MNTW_PrintPosAdj(i) = False Then
            CHANGE_PRINT_POS_ADJUST = False
            Exit Function 'write error
        End If

        'read print position back from printer
        ss = PRINTER_MNTR_PrintPosAdj()

        If Left(ss, 3) = "PPA" Then
            ppos = Val(Mid(ss, 4, 4))
            ' The read-back must match the written dots exactly, so a value the printer did not
            ' store is reported as a failure.
            If ppos <> i Then
                CHANGE_PRINT_POS_ADJUST = False
                Exit Function 'print pos. read back differs from the value written
            End If
        Else
            CHANGE_PRINT_POS_ADJUST = False
            Exit Function
        End If

        CHANGE_PRINT_POS_ADJUST = True
    End Function

    'cmd 'MNT_RD PRINT_POS_ADJUST'
    'Printer read print position adjust parameter 
    'return value : 1 - 4 digit print position
    Public Function PRINTER_MNTR_PrintPosAdj() As String
        Dim i As Long 'return value
        Dim cmdln As String

        ' -1 fills the length field with spaces because a read sends no data.
        cmdln = SetCommandStr("MNT_RD", "PRINT_POS_ADJUST", -1)
        i = CxStat.CvGetCommandEX(GetCvPort.CvPort, cmdln, Len(cmdln), rb, 512)
        If i >= 0 Then
            ' A negative result returns "", which then fails the callers' "PPA" check.
            PRINTER_MNTR_PrintPosAdj = Left(rb, CInt(i))
        Else
            PRINTER_MNTR_PrintPosAdj = ""
        End If
    End Function

    'cmd 'MNT_WT PRINT_POS_ADJUST xxx'
    'printer reply 'ESCX' for success
    Public Function PRINTER_MNTW_PrintPosAdj(ByRef pos As Short) As Boolean
        Dim rtn As Boolean 'True = Success, False = Fail
        Dim cmdln As String

        cmdln = SetCommandStr("MNT_WT", "PRINT_POS_ADJUST", 8)
        ' Negative values already carry "-" and others get "+", so the data is always "PPA", a
        ' sign, 3 digits and CR, which is the 8 bytes declared in the header. The length stays 8
        ' only from -999 to 999.
        If pos < 0 Then
            cmdln = cmdln + "PPA" + Format(pos, "000") + Chr(13)
        Else
            cmdln = cmdln + "PPA" + Format(pos, "+000") + Chr(13)
        End If

        If CxStat.SetCommand(GetCvPort.CvPort, cmdln, Len(cmdln)) = 0 Then
            rtn = False
        Else
            rtn = True
        End If
        PRINTER_MNTW_PrintPosAdj = rtn
    End Function

    'Create a command line for maintenance command read
    'read or write
    'command is PRINT_POS_ADJUST
    'parameter is PPAdddd
    'data length 8
    Public Function SetCommandStr(ByRef s1 As String, ByRef s2 As String, ByRef ar As Integer) As String
        Dim s As String

        ' The header is ESC, "P", a 6-character command, a 16-character parameter and an
        ' 8-character data length, 32 characters in all.
        s = Chr(ESC) & "P" + s1.PadRight(6, " "c) + s2.PadRight(16, " "c)
        If ar < 0 Then
            SetCommandStr = s + Space(8)
        Else
            SetCommandStr = s + Format(ar, "00000000")
        End If
    End Function

End Module
