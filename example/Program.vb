Module Program
    'args: serial number, firmware version, vertical dpi, stored print position adjust in dots
    Sub Main(ByVal args As String())
        CxStat.SerialNo = If(args.Length > 0, args(0), "DS4X75000003")
        CxStat.FirmwareVersion = If(args.Length > 1, args(1), "DS40  1.10")
        CxStat.ResolutionV = If(args.Length > 2, CInt(args(2)), 300)
        CxStat.PrintPosAdjust = If(args.Length > 3, CInt(args(3)), 24)

        Console.WriteLine(PRINTER_SN_AND_VER(CxStat.FirmwareVersion))
        Console.WriteLine(PRINTER_MNTR_PrintPosAdj())
        Console.WriteLine(CHANGE_PRINT_POS_ADJUST(True))
        Console.WriteLine(PRINTER_MNTR_PrintPosAdj())
    End Sub
End Module
