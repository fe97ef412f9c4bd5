'All tests share the stand-in printer, so they stay in this one class and run one at a time.
Public Class Module2Tests
    Public Sub New()
        GetCvPort.CvPort = 0
        CxStat.PrinterPort = 0
        CxStat.SerialNo = "DS4X75000003"
        CxStat.FirmwareVersion = "DS40  1.10"
        CxStat.ResolutionV = 300
        CxStat.PrintPosAdjust = 24
    End Sub

    <Theory>
    <InlineData("DS4X75000003", "DS40  1.01", True)>
    <InlineData("XY1234567890", "CX_PP 2.00", True)>
    <InlineData("XY1234567890", "CX_CS 2.00", True)>
    <InlineData("DS4X75000008", "DS40  1.00A", False)>
    <InlineData("DS4X75000003", "DS40  1.10", False)>
    <InlineData("DS4X75000003", "AB12", False)>
    <InlineData("DS4X", "DS40  1.00", True)>
    Public Sub SerialAndVersionDecideTheResult(serial As String, version As String, expected As Boolean)
        ' Only the serial number changes here; the version under test is passed straight to the
        ' call.
        CxStat.SerialNo = serial
        Assert.Equal(expected, PRINTER_SN_AND_VER(version))
    End Sub

    ''' <summary>
    ''' Both rows expect the stored value to fall by 12 dots at the 300 dpi set above: 24 becomes
    ''' 12, and -12 becomes -24.
    ''' </summary>
    <Theory>
    <InlineData(24, 12)>
    <InlineData(-12, -24)>
    Public Sub ChangePrintPosAdjustMovesTheStoredValueByOneMillimetre(stored As Integer, expected As Integer)
        CxStat.PrintPosAdjust = stored
        Assert.True(CHANGE_PRINT_POS_ADJUST(True))
        Assert.Equal(expected, CxStat.PrintPosAdjust)
    End Sub

    ''' <summary>
    ''' Each row expects a refusal and the stored 24 left untouched.
    ''' </summary>
    <Theory>
    <InlineData(False, "DS40  1.10")>
    <InlineData(True, "DS40  1.00A")>
    <InlineData(True, "DS40  1.01")>
    <InlineData(True, "CX_PP 2.00")>
    Public Sub ChangePrintPosAdjustRefusesWithoutWriting(flag As Boolean, version As String)
        CxStat.FirmwareVersion = version
        Assert.False(CHANGE_PRINT_POS_ADJUST(flag))
        Assert.Equal(24, CxStat.PrintPosAdjust)
    End Sub

    <Fact>
    Public Sub WrittenPrintPosAdjustIsReadBack()
        Assert.True(PRINTER_MNTW_PrintPosAdj(-7))
        Assert.Equal("PPA-007" & vbCr, PRINTER_MNTR_PrintPosAdj())
    End Sub

    <Fact>
    Public Sub NoPrinterOnThePortFailsReadAndWrite()
        GetCvPort.CvPort = 1
        Assert.Equal("", PRINTER_MNTR_PrintPosAdj())
        Assert.False(PRINTER_MNTW_PrintPosAdj(5))
    End Sub

    <Fact>
    Public Sub SetCommandStrBuildsThe32CharacterHeader()
        ' The header is 1+1+6+16+8 = 32 characters; a length of -1 leaves eight spaces, and 8
        ' becomes "00000008".
        Assert.Equal(Chr(27) & "PMNT_RDPRINT_POS_ADJUST" & Space(8), SetCommandStr("MNT_RD", "PRINT_POS_ADJUST", -1))
        Assert.Equal(Chr(27) & "PMNT_WTPRINT_POS_ADJUST00000008", SetCommandStr("MNT_WT", "PRINT_POS_ADJUST", 8))
    End Sub
End Class
