Imports System.Management

Public Class RTMU

    Private oEncriptKey As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ1234567890 -._()[]:/;{}=,"
    Private hDecryptKey As String = "-._(6PEV)17F[]:0G8OW/;{H2Z9I}=AQJR, Y3BSKUTCL4MXDN5"
    Private uDecryptKey As String = ":0JWF/3OX9;{PU4YA}BK5V=C,1GQ-D._ (LR6EZ7MS)[HT2NI8]"
    Private eDecryptKey As String = "0;H{AVI3}UW8JBXF=,1MYSKZG[TNDL2]9:/4 EO6-._(P5QC)R7"
    'could be generated randomly through random access to key by key code for code.
    Public Counter As String = ""
    Public Function GACd() As String

        Dim codice As String = ""

        Dim diskPropery As New ManagementObject("win32_logicaldisk.deviceid=""C:""")
        diskPropery.Get()

        Dim StrKeyCode As String = Format(Len(SystemInformation.ComputerName), "00") & SystemInformation.ComputerName & diskPropery("VolumeSerialNumber").ToString()
        Dim StrCarattere As String

        For i = 1 To Len(StrKeyCode)
            StrCarattere = Mid(StrKeyCode, i, 1)
            codice = codice & EChar(StrCarattere)
        Next i

        Return codice

    End Function

    Public Function DGC(ByVal Codice As String) As String

        Dim Dec_Txt As String = ""
        Dim StrCarattere As String

        For i = 1 To Len(Codice)
            StrCarattere = Mid(Codice, i, 1)
            Dec_Txt = Dec_Txt & DChar(StrCarattere)
        Next i

        Return Dec_Txt

    End Function

    Public Function EChar(ByVal carattere As String) As String

        Dim codice As String

        Dim retVal As Integer = InStr(oEncriptKey, carattere)

        If retVal = 0 Then
            codice = "?"
        Else
            codice = Mid(hDecryptKey, retVal, 1)
        End If

        'Carattere criptato -->
        Return codice

    End Function

    Public Function DChar(ByVal carattere As String) As String

        Dim codice As String
        Dim retVal As Integer = InStr(hDecryptKey, carattere)

        If retVal = 0 Then
            codice = "?"
        Else
            codice = Mid(oEncriptKey, retVal, 1)
        End If

        'Carattere Decriptato -->
        Return codice

    End Function

    Public Function GAKy(ByVal Codice As String) As String

        If Counter <> "@#--?**!" Then Return "@#yy6733a"

        Dim KKK As String = ""

        Codice = DGC(Codice)

        Dim security As String = Codice

        Dim StrCarattere As String

        For i = 1 To Len(security)
            StrCarattere = Mid(security, i, 1)
            KKK = KKK & EChar2(StrCarattere)
        Next i

        Return KKK

    End Function

    Public Function DGK(ByVal Codice As String) As String

        If Counter <> "@#--?**!" Then Return "@#yy6733a"

        Dim Dec_Txt As String = ""
        Dim StrCarattere As String

        For i = 1 To Len(Codice)
            StrCarattere = Mid(Codice, i, 1)
            Dec_Txt = Dec_Txt & DC2(StrCarattere)
        Next i

        Return Dec_Txt

    End Function

    Public Function EChar2(ByVal carattere As String) As String

        If Counter <> "@#--?**!" Then Return "@#yy6733a"

        Dim codice As String
        Dim retVal As Integer = InStr(oEncriptKey, carattere)

        If retVal = 0 Then
            codice = "?"
        Else
            codice = Mid(uDecryptKey, retVal, 1)
        End If

        'Carattere criptato -->
        Return codice


    End Function

    Public Function DC2(ByVal carattere As String) As String

        Dim codice As String
        Dim retVal As Integer = InStr(uDecryptKey, carattere)

        If retVal = 0 Then
            codice = "?"
        Else
            codice = Mid(oEncriptKey, retVal, 1)
        End If

        'Carattere Decriptato -->
        Return codice

    End Function

    Public Function GAKEU(ByVal Codice As String) As String

        If Counter <> "@#--?**!" Then Return "@#yy6733a"

        Dim KKK As String = ""

        Codice = DGC(Codice)

        Dim security As String = Codice

        Dim StrCarattere As String

        For i = 1 To Len(security)
            StrCarattere = Mid(security, i, 1)
            KKK = KKK & EC3(StrCarattere)
        Next i

        Return KKK

    End Function

    Public Function DGKEU(ByVal Codice As String) As String

        If Counter <> "@#--?**!" Then Return "@#yy6733a"

        Dim Dec_Txt As String = ""
        Dim StrCarattere As String

        For i = 1 To Len(Codice)
            StrCarattere = Mid(Codice, i, 1)
            Dec_Txt = Dec_Txt & DC3(StrCarattere)
        Next i

        Return Dec_Txt

    End Function

    Public Function EC3(ByVal carattere As String) As String

        If Counter <> "@#--?**!" Then Return "@#yy6733a"

        Dim codice As String
        Dim retVal As Integer = InStr(oEncriptKey, carattere)

        If retVal = 0 Then
            codice = "?"
        Else
            codice = Mid(eDecryptKey, retVal, 1)
        End If

        'Carattere criptato -->
        Return codice


    End Function

    Public Function DC3(ByVal carattere As String) As String

        If Counter <> "@#--?**!" Then Return "@#yy6733a"

        Dim codice As String
        Dim retVal As Integer = InStr(eDecryptKey, carattere)

        If retVal = 0 Then
            codice = "?"
        Else
            codice = Mid(oEncriptKey, retVal, 1)
        End If

        'Carattere Decriptato -->
        Return codice

    End Function

End Class
