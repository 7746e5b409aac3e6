Module funkcijos
    Public Function txt_arr(ByVal t As String, ByVal sk As String) As Array
        Dim m As String

        Dim p As Integer
        Dim sarr() As String = {}

        p = InStr(1, t, sk, vbTextCompare)

        Do While p <> 0
            ReDim Preserve sarr(UBound(sarr) + 1)

            m = Left(t, p - 1)
            sarr(UBound(sarr)) = m
            t = Right(t, Len(t) - p + 1 - Len(sk))
            p = InStr(1, t, sk, vbTextCompare)
        Loop

        ReDim Preserve sarr(UBound(sarr) + 1)
        sarr(UBound(sarr)) = t

        Return sarr
    End Function

    ''' <summary>
    ''' The sign and 16 characters of a GSI16 word's value, padded with leading zeros: "-123460"
    ''' gives "-0000000000123460" and "B1" gives "+00000000000000B1".
    ''' </summary>
    Public Function gsi16_format(ByVal s As String) As String
        Dim zenklas As String = "+"
        If s.StartsWith("-") Then
            zenklas = "-"
            s = s.Substring(1)
        End If
        ''************   papildomi nuliai suformuojami 16 skaiciu ilgio formata GSI16  
        Dim nuliai As String = ""
        Dim u As Integer = Len(s)
        If u < 16 Then
            For m As Integer = 1 To 16 - u
                nuliai = nuliai + "0"
            Next
        End If
        Return zenklas + nuliai + s
    End Function
End Module
