' Plain stand-in for SAP Crystal Reports (CrystalDecisions.Shared), not a renderer: only the
' export format the program asks for.
Namespace CrystalDecisions.[Shared]
    Public Enum ExportFormatType
        PortableDocFormat = 5
    End Enum
End Namespace
