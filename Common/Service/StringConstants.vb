''' <summary>
''' Holds fifteen shared string fields, Text01 to Text15; they are writable fields rather than
''' constants, so any code can reassign them at run time and every reader then sees the new value.
''' </summary>
Friend NotInheritable Class StringConstants
    Public Shared Text01 As String = "TEXT_01"
    Public Shared Text02 As String = "TEXT_02"
    Public Shared Text03 As String = "TEXT_03"
    Public Shared Text04 As String = "TEXT_04"
    Public Shared Text05 As String = "TEXT_05"
    Public Shared Text06 As String = "TEXT_06"
    Public Shared Text07 As String = "TEXT_07"
    Public Shared Text08 As String = "TEXT_08"
    Public Shared Text09 As String = "TEXT_09"
    Public Shared Text10 As String = "TEXT_10"
    Public Shared Text11 As String = "TEXT_11"
    Public Shared Text12 As String = "TEXT_12"
    Public Shared Text13 As String = "TEXT_13"
    Public Shared Text14 As String = "TEXT_14"
    Public Shared Text15 As String = "TEXT_15"
End Class
