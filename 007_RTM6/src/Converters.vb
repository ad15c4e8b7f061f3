Imports System.Text

''' <summary>
''' Turns the bytes of a UTF-8 text into a String and back.
''' </summary>
Public Class Converters
    Public Function ByteArrayToUTF8String(ByVal bytes As Byte()) As String
        Return New UTF8Encoding().GetString(bytes)
    End Function

    Public Function StringToUTF8ByteArray(ByVal testo As String) As Byte()
        Return New UTF8Encoding().GetBytes(testo)
    End Function
End Class
