''' <summary>
''' Holds global settings; DebagMode turns on extra on-screen text such as the net's pollen count.
''' </summary>
Public Module SystemParameter
    Public DebagMode As Boolean = False
#Region "Pollen Parameter"
#End Region
End Module
