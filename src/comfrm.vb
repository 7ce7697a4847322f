' Walks a control tree recursively to reset, clear, change-check and require-check text boxes, and
' builds DataGridView columns from a DataTable. Set_Init, Set_Permit and Set_dgvColumns all get
' their allowed character set from Get_PermitChar, which picks it from the suffix that
' comfunc.RightB returns for a name. Option Compare Text makes the Like and Select Case string
' matches below case-insensitive.
Option Compare Text

Public Class comfrm
    Public Shared strActiveCtl As Object
    Public Shared strActiveCtlNM As String = ""

    Public Shared Sub Set_Init(pCtl As Control)
        For Each ctl As Control In pCtl.Controls
            ' Children are handled before the control itself, so nested panels and group boxes are
            ' covered at any depth.
            If ctl.HasChildren = True Then
                Call Set_Init(ctl)
            End If

            If TypeOf ctl Is CustomTextBox Then
                ctl.Text = String.Empty
                ' Clearing Modified after setting Text keeps Chk_Change from reporting this reset
                ' as a user edit.
                CType(ctl, CustomTextBox).Modified = False
                CType(ctl, CustomTextBox).PermitChars = Get_PermitChar(ctl.Name)
            End If
        Next
    End Sub

    Public Shared Sub Set_Permit(pCtl As Control)
        For Each ctl As Control In pCtl.Controls
            If ctl.HasChildren = True Then
                Call Set_Permit(ctl)
            End If

            If TypeOf ctl Is CustomTextBox Then
                CType(ctl, CustomTextBox).PermitChars = Get_PermitChar(ctl.Name)
            End If
        Next
    End Sub

    Public Shared Sub Clr_TextBox(pCtl As Control)

        For Each ctl As Control In pCtl.Controls
            If ctl.HasChildren = True Then
                Call Clr_TextBox(ctl)
            End If

            ' Labels are cleared only when their name matches txt*, and the match ignores case, so
            ' "TxtName" is cleared too.
            If TypeOf ctl Is TextBoxBase Then
                ctl.Text = String.Empty
                CType(ctl, TextBoxBase).Modified = False
            ElseIf TypeOf ctl Is Label Then
                If ctl.Name Like "txt*" Then
                    ctl.Text = String.Empty
                End If
            End If
        Next
    End Sub

    Public Shared Sub Clr_Change(pCtl As Control)
        For Each ctl As Control In pCtl.Controls
            If ctl.HasChildren = True Then
                Call Clr_Change(ctl)
            End If

            If TypeOf ctl Is TextBoxBase Then
                CType(ctl, TextBoxBase).Modified = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True at the first modified TextBoxBase found in depth-first order and returns False
    ''' only when none is modified.
    ''' </summary>
    Public Shared Function Chk_Change(pCtl As Control) As Boolean
        For Each ctl As Control In pCtl.Controls
            If ctl.HasChildren = True Then
                If Chk_Change(ctl) Then
                    Return True
                End If
            End If

            If TypeOf ctl Is TextBoxBase Then
                If CType(ctl, TextBoxBase).Modified = True Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    Public Shared Function Chk_Require(pCtl As Control) As Boolean
        For Each ctl As Control In pCtl.Controls
            If ctl.HasChildren = True Then
                If Not Chk_Require(ctl) Then
                    Return False
                End If
            End If

            If TypeOf ctl Is CustomTextBox Then
                If CType(ctl, CustomTextBox).Require = True Then
                    ' Trim means a value such as "   " counts as blank. Focus goes to the first
                    ' blank required box in traversal order, and the search stops there.
                    If Trim(ctl.Text) = "" Then
                        ctl.Focus()
                        Return False
                    End If
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Only DataTable columns whose Caption is a key in inCol are built, in DataTable order. In
    ''' each inCol array, index 1 is the header, index 2 the visible flag and index 3 the read-only
    ''' flag. A value of "0" means false, and any other integer means true.
    ''' </summary>
    Public Shared Function Set_dgvColumns(inDt As DataTable, inCol As Dictionary(Of String, String()), Optional inOPT As Dictionary(Of String, Object()) = Nothing) As DataGridViewColumn()
        Dim dgvColumns As New List(Of DataGridViewColumn)
        Dim col As CustomDataGridViewTextBoxColumn

        For Each dc As DataColumn In inDt.Columns
            If inCol.ContainsKey(dc.Caption) Then
                col = New CustomDataGridViewTextBoxColumn

                col.DataPropertyName = dc.Caption
                col.Name = dc.Caption
                col.MaxByteLength = dc.MaxLength
                col.HeaderText = inCol(dc.Caption)(1)
                col.Visible = (CInt(inCol(dc.Caption)(2)) <> 0)
                col.ReadOnly = (CInt(inCol(dc.Caption)(3)) <> 0)

                ' Columns with these suffixes show thousand separators and align right, so 1234567
                ' shows as 1,234,567.
                Select Case comfunc.RightB(dc.Caption, 2)
                    Case "SU", "TK", "KN"
                        col.DefaultCellStyle.Format = "#,0"
                        col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End Select

                col.PermitCharsOn = True
                col.PermitChars = Get_PermitChar(dc.Caption)

                ' An empty or missing set turns filtering off for the column and does not block
                ' every character.
                If col.PermitChars Is Nothing OrElse col.PermitChars.Count = 0 Then
                    col.PermitCharsOn = False
                End If

                col.FormatOn = False
                col.FormatType = ""

                ' inOPT entries replace the derived settings. Index 0 is the on/off flag, 1 the
                ' characters, 2 the format flag and 3 the format type.
                If inOPT IsNot Nothing AndAlso inOPT.ContainsKey(dc.Caption) Then
                    col.PermitCharsOn = inOPT(dc.Caption)(0)
                    col.PermitChars = inOPT(dc.Caption)(1)

                    col.FormatOn = inOPT(dc.Caption)(2)
                    col.FormatType = inOPT(dc.Caption)(3)
                End If

                ' A non-nullable DataColumn makes the grid column required.
                If dc.AllowDBNull = False Then
                    col.Require = True
                Else
                    col.Require = False
                End If

                dgvColumns.Add(col)
            End If
        Next

        Return dgvColumns.ToArray()
    End Function

    Private Shared Function Get_PermitChar(inName As String) As Char()
        ' A temporary CustomTextBox is created only to read its predefined character sets. A name
        ' with an unknown suffix gets an empty array.
        Dim buf As New CustomTextBox

        Select Case comfunc.RightB(inName, 2)
            Case "CD", "DD", "SU", "KB"
                Return buf.PerNum
            Case "ZP", "TL", "FX"
                Return buf.PerTel
            Case "DT", "YM"
                Return buf.PerDate
            Case "NK"
                Return buf.Per1Byte
            Case "ID", "SB"
                Return buf.PerEisu
            Case "DU"
                Return buf.PerDec
            Case Else
                Return New Char() {}
        End Select
    End Function
End Class
