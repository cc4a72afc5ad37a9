' Turns a byte count into readable text, either by picking a binary unit automatically or by
' dividing by a unit chosen from SizeFormats. Each unit's enum value equals its byte count, so
' that value serves as the divisor.
Imports Microsoft.VisualBasic
Module RoundBytesFormats
    <Flags()> _
    Enum SizeFormats As ULong
        Auto = 0
        Bytes = 1
        BytesOnly = 2
        KB = 1024
        MB = 1048576
        GB = 1073741824
        TB = 1099511627776
        PB = 1125899906842624
        EB = 1152921504606846976
    End Enum

    Function RoundBytes(ByVal value As ULong, Optional ByVal format As SizeFormats = SizeFormats.Auto, Optional ByVal digits As Integer = 2) As String
        If format = SizeFormats.Auto Then
            If value < 1024 Then
                Return value & " Bytes"
            ElseIf value < 1024 ^ 2 Then
                Return Math.Round(value / 1024, digits) & " KB"
            ElseIf value < 1024 ^ 3 Then
                Return Math.Round(value / 1024 ^ 2, digits) & " MB"
            ElseIf value < 1024 ^ 4 Then
                Return Math.Round(value / 1024 ^ 3, digits) & " GB"
            ElseIf value < 1024 ^ 5 Then
                Return Math.Round(value / 1024 ^ 4, digits) & " TB"
            ElseIf value < 1024 ^ 6 Then
                Return Math.Round(value / 1024 ^ 5, digits) & " PB"
            ElseIf value < 1024 ^ 7 Then
                Return Math.Round(value / 1024 ^ 6, digits) & " EB"
            ElseIf value < 1024 ^ 8 Then
                ' ULong tops out near 1024^6.4, so every value lands in the EB branch or earlier,
                ' and this branch and the ones after it are not reached.
                Return Math.Round(value / 1024 ^ 7, digits) & " ZB"
            ElseIf value < 1024 ^ 9 Then
                Return Math.Round(value / 1024 ^ 8, digits) & " YB"
            Else
                Return value & " Bytes"
            End If
        ElseIf format = SizeFormats.BytesOnly Then
            Return CStr(value)
        Else
            ' The member's value is the divisor and its name is the unit, so MB applied to 3145728
            ' gives "3 MB".
            Return Math.Round(value / format, digits) & " " & format.ToString()
        End If
    End Function
End Module
