' Provides helper steps for code generation: stopping when braces are unbalanced, inserting debug
' position blocks, and tidying line breaks in generated text.
Partial Public Class ClsInterpreter

    Public Sub PreCompilation(ArrStructurePointer As Integer, message As String)
        ' A pointer above zero reports missing braces and lists at most the first two gSource_from
        ' entries. The application then exits after a one-second pause.
        If ArrStructurePointer > 0 Then
            ConsWrite("{} missing before " + message + ". Generation interrupted.", 0)
            Dim l As Integer = 0
            Dim cnt As Integer = 0
            ConsWrite(vbCrLf + "Verify module(s): " + vbCrLf, 0)

            For l = gSource_from.Count To 1 Step -1
                cnt = cnt + 1
                ConsWrite("   -> " & gSource_from(cnt), 0)
                If cnt = 2 Then
                    Exit For
                End If
            Next
            ConsWrite(vbCrLf, 0)
            Threading.Thread.Sleep(1000)
            Application.Exit()
        End If
    End Sub


    Public Sub AddDebug(posizione As Integer, ByRef codice As String)
        ' Position 0 and a repeat of the last emitted position are skipped, so consecutive calls
        ' for one position add only one SetDebugPos block.
        If posizione = 0 Or posizione = LastGenDebug Then Exit Sub
        If GenerateDebug = False Then Exit Sub
        LastGenDebug = posizione
        codice = codice & vbCrLf & "If InDebug then" & vbCrLf & vbCrLf & "   InternalReflection.SetDebugPos(" & posizione & ")" & vbCrLf & vbCrLf & "End If" & vbCrLf
    End Sub

    ''' <summary>
    ''' Replaces each line feed with a space and leaves carriage returns in place.
    ''' </summary>
    Public Function filtra10(stringa As String) As String
        Dim filtro As String = ""
        For xfiltra = 1 To Len(stringa)
            If Mid(stringa, xfiltra, 1) = vbLf Then
                filtro = filtro + " "
            Else
                filtro = filtro + Mid(stringa, xfiltra, 1)
            End If
        Next

        Return filtro
    End Function

    Public Function RemoveLastCrLf(codice As String) As String
        Dim lnout As String = codice

        ' Trailing CR and LF characters are removed, but text of length 0 or 1 is returned
        ' unchanged.
        If Len(codice) > 1 Then
            For px As Integer = Len(codice) To 1 Step -1
                If Mid(codice, px, 1) = vbCr Or Mid(codice, px, 1) = vbLf Then
                    lnout = Mid(lnout, 1, (px - 1))
                Else
                    Exit For
                End If
            Next
        End If

        Return lnout
    End Function


End Class
