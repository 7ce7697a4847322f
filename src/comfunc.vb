Option Compare Text

Public Class comfunc
    ' バイト数は Shift_JIS で数える（CustomDataGridViewTextBoxEditingControl と同じ）
    Private Shared ReadOnly Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    ''' <summary>
    ''' 左から inLen バイト以内の文字列（全角文字を半分にしない）
    ''' </summary>
    Public Shared Function LeftB(ByVal inStr As String, ByVal inLen As Integer) As String
        ' Grows the prefix one character at a time until the next one would pass inLen bytes. For
        ' example, "あいう" with 3 gives "あ" because "あい" is 4 bytes. Empty input skips the loop and
        ' returns "".
        Dim i As Integer = 0
        Do While i < inStr.Length AndAlso Enc.GetByteCount(inStr.Substring(0, i + 1)) <= inLen
            i += 1
        Loop
        Return inStr.Substring(0, i)
    End Function

    ''' <summary>
    ''' 右から inLen バイト以内の文字列（全角文字を半分にしない）
    ''' </summary>
    Public Shared Function RightB(ByVal inStr As String, ByVal inLen As Integer) As String
        Dim i As Integer = 0
        ' Same scan from the end: i counts characters taken from the right, so "あいう" with 3 gives
        ' "う".
        Do While i < inStr.Length AndAlso Enc.GetByteCount(inStr.Substring(inStr.Length - i - 1)) <= inLen
            i += 1
        Loop
        Return inStr.Substring(inStr.Length - i)
    End Function

    ''' <summary>
    ''' 項目の種類（名前の末尾2文字）に合わせた書式。知らない種類や変換できない値はそのまま返す
    ''' </summary>
    Public Shared Function strFormat(ByVal inKind As String, ByVal inValue As String, ByVal inByteLength As Integer) As String
        ' Option Compare Text makes these Case matches ignore letter case.
        Select Case inKind
            Case "SU", "TK", "KN"
                If IsNumeric(inValue) Then Return Format(CDec(inValue), "#,0")
            Case "CD"
                ' コードは桁数まで前ゼロ埋め
                If IsNumeric(inValue) AndAlso inByteLength > 0 Then Return inValue.PadLeft(inByteLength, "0"c)
            Case "DT"
                ' Invariant culture keeps "/" as the separator whatever the machine's date
                ' settings are.
                If IsDate(inValue) Then Return CDate(inValue).ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture)
            Case "YM"
                If IsDate(inValue) Then Return CDate(inValue).ToString("yyyy/MM", Globalization.CultureInfo.InvariantCulture)
        End Select
        Return inValue
    End Function
End Class
