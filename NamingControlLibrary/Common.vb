' Turns the interface's IP and MAC address structures into display strings, printing Adr1 first
' and the lowest-offset byte last.
#Region "Programs Common other"
Module Common

    Friend Function IPNumberToString(ByRef IP As ITF_Definitions.Type_ITF_AddressIP) As String
        Return IP.Adr1.ToString("d3") & "." & IP.Adr2.ToString("d3") & "." & IP.Adr3.ToString("d3") & "." & IP.Adr4.ToString("d3")
    End Function

    Friend Function MAC_ITF_to_MACString(ByRef MAC_ITF As ITF_Definitions.Type_ITF_MacAddress, Optional ByRef strSeparator As String = ":") As String
        Return MAC_ITF.Adr1.ToString("X2") & strSeparator & MAC_ITF.Adr2.ToString("X2") & strSeparator & MAC_ITF.Adr3.ToString("X2") & strSeparator & MAC_ITF.Adr4.ToString("X2") & strSeparator & MAC_ITF.Adr5.ToString("X2") & strSeparator & MAC_ITF.Adr6.ToString("X2")
    End Function


End Module
#End Region
