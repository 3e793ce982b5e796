Public Class clsNumberMng

    ''' <summary>
    ''' Increments the stored counter, then pads it and keeps the last six digits. For example,
    ''' 42 gives "000000042", which becomes "T000042".
    ''' </summary>
    Public Function GenerateTorihikiNo() As String
        Dim drNumber As DataRow

        ' A TORIHIKI_NO row must exist, or indexing the empty result throws.
        drNumber = g_objDataMng.NumberTable.Select("NUMBER_KIND='TORIHIKI_NO'")(0)
        drNumber.Item("NUMBER_VALUE") = CLng(drNumber.Item("NUMBER_VALUE")) + 1

        GenerateTorihikiNo = "000000" & g_objDataMng.NumberTable.Select("NUMBER_KIND='TORIHIKI_NO'")(0).Item("NUMBER_VALUE")
        GenerateTorihikiNo = "T" & Right(GenerateTorihikiNo, 6)

    End Function

    ''' <summary>
    ''' Below 1000, the counter becomes the code, for example 7 gives "K007". At exactly 1000,
    ''' the first unused code from K001 to K999 is returned instead, and the counter goes back to
    ''' 999 so the next call scans again.
    ''' </summary>
    Public Function GenerateKouzaCode() As String
        Dim i As Int16
        Dim drNumber As DataRow

        drNumber = g_objDataMng.NumberTable.Select("NUMBER_KIND='KOUZA_CODE'")(0)
        drNumber.Item("NUMBER_VALUE") = CLng(drNumber.Item("NUMBER_VALUE")) + 1

        If CLng(drNumber.Item("NUMBER_VALUE")) = 1000 Then
            For i = 1 To 999
                If g_objDataMng.KouzaMasterTable.Select("KOUZA_CODE='" & "K" & Format(i, "000") & "'").Length = 0 Then 'OK
                    GenerateKouzaCode = "K" & Format(i, "000")
                    drNumber.Item("NUMBER_VALUE") = 999
                    Exit Function
                End If
            Next i

            ' When every code is taken, the counter is also set back to 999 so the next call
            ' rescans. The empty return means no code is free.
            drNumber.Item("NUMBER_VALUE") = 999

            GenerateKouzaCode = ""
        Else
            GenerateKouzaCode = "K" & Format(drNumber.Item("NUMBER_VALUE"), "000")
        End If

    End Function

    ''' <summary>
    ''' Same scheme as GenerateKouzaCode, using the HIMOKU_CODE counter and the H prefix.
    ''' </summary>
    Public Function GenerateHimokuCode() As String
        Dim i As Int16
        Dim drNumber As DataRow

        drNumber = g_objDataMng.NumberTable.Select("NUMBER_KIND='HIMOKU_CODE'")(0)
        drNumber.Item("NUMBER_VALUE") = CLng(drNumber.Item("NUMBER_VALUE")) + 1

        If CLng(drNumber.Item("NUMBER_VALUE")) = 1000 Then
            For i = 1 To 999
                If g_objDataMng.HimokuMasterTable.Select("HIMOKU_CODE='" & "H" & Format(i, "000") & "'").Length = 0 Then 'OK
                    GenerateHimokuCode = "H" & Format(i, "000")
                    drNumber.Item("NUMBER_VALUE") = 999
                    Exit Function
                End If
            Next i

            drNumber.Item("NUMBER_VALUE") = 999

            GenerateHimokuCode = ""
        Else
            GenerateHimokuCode = "H" & Format(drNumber.Item("NUMBER_VALUE"), "000")
        End If

    End Function

End Class
