Module GetCvPort
    'Port number of the printer that the maintenance calls talk to (0 = first printer)
    Public CvPort As Integer = 0
End Module
