' Declares three public module-level arrays of PrintSettings.tprnTBL entries, visible to all code
' in the namespace.
Namespace IdeaAI2025
Module basPrnTable

    ''' <summary>
    ''' Each array is Nothing until code sizes it with ReDim.
    ''' </summary>
    Public WKPrnTable() As PrintSettings.tprnTBL
    Public WKPrnTableC() As PrintSettings.tprnTBL
    Public WKPrnTableT() As PrintSettings.tprnTBL

End Module
End Namespace
