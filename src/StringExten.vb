''' <summary>
''' Offers shared helpers that clip a string to its leftmost or rightmost characters and word-wrap
''' text to a column width. Split2Max turns line breaks into spaces, then repeatedly takes oLeft up
''' to MaxCol and cuts it back to its last space.
''' </summary>
Public Class StringExten

    Public Shared Function oLeft(ByVal Value As String, ByVal length As Integer) As String
        If Value.Length > length Then
            oLeft = Value.Substring(0, length)
        Else
            oLeft = Value
        End If
    End Function
    Public Shared Function oRight(ByVal value As String, ByVal length As Integer) As String
        If value.Length > length Then
            oRight = value.Substring(value.Length - length)
        Else
            oRight = value
        End If
    End Function
    Public Shared Function Split2Max(ByVal SplitContent As String, ByVal MaxCol As Integer) As String
        Dim nCount As Integer
        Dim sLine As String
        Try
            SplitContent = SplitContent.Replace(Chr(13).ToString, " ")
            SplitContent = SplitContent.Replace(Chr(10).ToString, " ")
            ' This is a single pass, so a run of three spaces becomes two.
            SplitContent = SplitContent.Replace("  ", " ")
            Split2Max = ""
            Do While SplitContent.Length > MaxCol
                sLine = oLeft(SplitContent, MaxCol)
                ' The search stops at index 1, so a chunk with no later space is cut hard at
                ' MaxCol.
                For nCount = sLine.Length - 1 To 1 Step -1
                    If sLine.Substring(nCount, 1) = " " Then
                        sLine = oLeft(sLine, nCount)
                        Exit For
                    End If
                Next
                SplitContent = SplitContent.Substring(sLine.Length, SplitContent.Length - sLine.Length)
                ' In VB "\n" is a literal backslash-n marker, which becomes Environment.NewLine at
                ' the end.
                Split2Max = Split2Max & sLine & "\n"
            Loop
            Split2Max = Split2Max & SplitContent
            Split2Max = Split2Max.Replace("\n", Environment.NewLine)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
