''' <summary>
''' Splits strings into delimited tokens and does small string conversions. GetToken keeps its scan
''' position in Static locals. A call with a non-empty string starts a new scan, and calls with an
''' empty string continue it. StrSpn finds where each token starts and StrBrk where it ends.
''' </summary>
Module mdlScanner

    Public Structure typToken
        Dim Type As Short
        Dim SubType As Short
        Dim Value As String
    End Structure

    Public Token As typToken

    Public Function GetToken(ByRef SEARCH As String, ByRef Offset As Short, ByRef Delim As String) As String
        Static m_lngLocation As Integer
        Static m_strSEARCH As String
        Static m_ndx As Integer
        Dim m_strtoken As String

        ' An empty SEARCH resumes the previous scan from m_ndx, so only one scan can run at a
        ' time.
        If SEARCH <> "" Then
            m_ndx = 1
            m_strSEARCH = SEARCH
        End If

        m_strtoken = Mid(m_strSEARCH, m_ndx, Len(m_strSEARCH))
        m_lngLocation = StrSpn(m_strtoken, Delim)

        If m_lngLocation Then
            ' For example, scanning "  ab cd" on spaces: StrSpn gives 3, so the token starts at 3.
            ' StrBrk then gives 3, so the end is 5. "ab" is returned with Offset 3, and the next
            ' call resumes at 5.
            m_ndx = m_lngLocation + m_ndx - 1
        Else
            GetToken = ""
            Exit Function
        End If

        m_strtoken = Mid(m_strSEARCH, m_ndx, Len(m_strSEARCH))

        'find end StrBrk()
        m_lngLocation = StrBrk(m_strtoken, Delim)

        If m_lngLocation Then
            m_lngLocation = m_ndx + m_lngLocation - 1
        Else
            'has we reached end of SEARCH
            m_lngLocation = Len(m_strSEARCH) + 1
        End If
        'update offset into string *for calling program
        GetToken = Mid(m_strSEARCH, m_ndx, m_lngLocation - m_ndx)
        Offset = CShort(m_ndx)

        m_ndx = m_lngLocation
    End Function

    Public Function StrBrk(ByRef InString As String, ByRef Separator As String) As Short
        Static Max, Count As Object
        Max = Len(InString)
        Count = 1
        ' Past the end, Mid yields an empty string, which InStr finds at 1. The loop then stops,
        ' so the result is Len+1 when no separator occurs.
        Do While InStr(Separator, Mid(InString, CInt(Count), 1)) = 0
            If Count > Max Then
                StrBrk = 0
                Exit Function
            End If

            Count += 1
        Loop
        StrBrk = CShort(Count)
    End Function

    Function StringToInt2(ByVal strSource As String) As Integer
        Dim intAns As Integer
        Dim strNum As String = ""
        Try
            Dim str As String = strSource.Trim()
            ' Only leading digits count: "12ab" gives 12, while "-5", "ab" or a value beyond
            ' Integer range gives -1.
            For Each ch As Char In str
                If "0"c <= ch And ch <= "9"c Then
                    strNum &= ch.ToString()
                Else
                    Exit For
                End If
            Next ch
            If Integer.TryParse(strNum, intAns) Then
                Return intAns
            End If
            Return -1
        Catch ex As Exception
            Throw New ApplicationException(" Error.")
        End Try
    End Function

    Public Function StrSpn(ByRef InString As String, ByRef Separator As String) As Short
        Static Max, Count As Object

        Max = Len(InString)
        Count = 1

        ' Yields the 1-based position of the first character not in Separator, or 0 if every
        ' character is one, or if the string is empty.
        Do While InStr(Separator, Mid(InString, CInt(Count), 1))
            If Count > Max Then
                StrSpn = 0
                Exit Function
            End If

            Count += 1
        Loop

        StrSpn = CShort(Count)
    End Function

    Public Sub strRemoveSubstring(ByRef strSource As String, ByRef strSubString As String)
        Dim ndx As Short
        Dim strResult As String

        strResult = strSource
        ndx = CShort(InStr(strResult, strSubString))

        ' Only the first match is removed, so "abcde" minus "cd" becomes "abe". When there is no
        ' match, the source is left unchanged.
        If ndx >= 1 Then
            If ndx + Len(strSubString) - 1 < Len(strResult) Then
                strResult = Left(strResult, ndx - 1) & Right(strResult, Len(strResult) - (ndx + Len(strSubString) - 1))
            Else
                strResult = Left(strResult, ndx - 1)
            End If

            strSource = strResult
        End If
    End Sub

End Module
