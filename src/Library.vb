' Provides Windows Forms controls and a base form that limit text entry by Shift_JIS byte counts
' and by lists of permitted characters, plus styled buttons, labels and a progress bar that shows
' a percentage. In the grid, each CustomDataGridViewTextBoxColumn holds the limits. Its
' CustomDataGridViewTextBoxCell copies them into the grid's
' CustomDataGridViewTextBoxEditingControl each time editing starts, and that control filters
' keystrokes and pastes. When an edit is committed, the grid's CellParsing handler formats the
' text; under Mono the cell raises CellParsing itself. The grid's DataError and CellParsing
' handlers cast text-box columns to CustomDataGridViewTextBoxColumn, so columns of text-box cells
' must be of that type. Option Compare Text makes every string = and <> here ignore case,
' including the change checks in the FormatType and PermitChars setters.
Option Compare Text

''' <summary>
''' CustomButton
''' </summary>
Public Class CustomButton
    Inherits Button

    Public Sub New()
        BackColor = Color.FromArgb(182, 196, 84)
        Font = New Font("Microsoft Sans Serif", 12.0!, FontStyle.Bold)
        ForeColor = System.Drawing.Color.White
        ' With this left on, a visual-style button draws its themed background and the BackColor
        ' set above would not show.
        UseVisualStyleBackColor = False
    End Sub
End Class


''' <summary>
''' CustomDataGridView
''' </summary>
Public Class CustomDataGridView
    Inherits DataGridView

    ''' <summary>
    ''' This and ProcessDataGridViewKey together turn Enter into Tab movement, whether the key
    ''' arrives through dialog-key processing while a cell is being edited or through the grid's own
    ''' key handling.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        ' Masking with KeyCode matches Enter with any modifiers. The whole keyData, modifier bits
        ' included, is passed on to the tab handling.
        If (keyData And Keys.KeyCode) = Keys.Enter Then
            Return MyBase.ProcessTabKey(keyData)
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function

    Protected Overrides Function ProcessDataGridViewKey(e As KeyEventArgs) As Boolean
        If e.KeyCode = Keys.Enter Then
            ' Only the key code is passed here, so modifier bits do not reach the tab handling on
            ' this path.
            Return MyBase.ProcessTabKey(e.KeyCode)
        Else
            Return MyBase.ProcessDataGridViewKey(e)
        End If
    End Function

    ''' <summary>
    ''' Columns are never generated from a data source, so every column, and its type, comes from
    ''' the form that owns the grid.
    ''' </summary>
    Public Sub New()
        AutoGenerateColumns = False                                           ' 列自動生成禁止 
        AllowUserToResizeColumns = False                                      ' 列サイズ変更禁止 
        AllowUserToResizeRows = False                                         ' 行サイズ変更禁止
        AllowUserToAddRows = False                                            ' 行追加禁止 
        AllowUserToDeleteRows = False                                         ' 行削除禁止 
        MultiSelect = False                                                   ' 複数行選択禁止
        RowHeadersWidth = 25                                                  ' 行ヘッダー幅指定
        RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing   ' 行ヘッダー幅サイズ変更禁止
        RowTemplate.Height = 25                                               ' 行テンプレートの高さ指定
        RowsDefaultCellStyle.BackColor = System.Drawing.Color.White          ' 偶数行の背景色指定
        AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.LightCyan ' 奇数行の背景色指定


    End Sub

    ' フォーマット
    Private Sub CustomDataGridView_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles Me.CellFormatting
        ' The alignment is set on this formatting call's style only, so only cells whose current
        ' value is a Decimal are drawn right-aligned.
        If TypeOf e.Value Is Decimal Then
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End If
    End Sub

    ' セルの確定（Mono では CustomDataGridViewTextBoxCell から呼ぶ）
    Friend Sub RaiseCellParsing(ByVal e As DataGridViewCellParsingEventArgs)
        ' OnCellParsing raises CellParsing, which this class handles itself below, so the Mono
        ' commit path gets the same formatting as .NET.
        OnCellParsing(e)
    End Sub

    ' データエラー
    Private Sub CustomDataGridView_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles Me.DataError
        ' Runs when a row fails to commit. The whole row is scanned, not only the cell that
        ' failed, looking for required text cells that are Nothing or "".
        Dim dgv As DataGridView = DirectCast(sender, DataGridView)
        Dim c As DataGridViewCell
        For Each c In dgv.Rows(e.RowIndex).Cells
            If TypeOf c Is DataGridViewTextBoxCell Then
                ' DirectCast throws if a text-box cell belongs to a column that is not a
                ' CustomDataGridViewTextBoxColumn.
                Dim col As CustomDataGridViewTextBoxColumn = DirectCast(dgv.Columns(c.ColumnIndex), CustomDataGridViewTextBoxColumn)
                If col.Require = True Then
                    If c.Value Is Nothing OrElse c.Value.ToString = "" Then
                        ' This asks for each empty required text cell in the row until Yes. The
                        ' default button is No, so Enter keeps the row, and answering No sets Cancel.
                        If MessageBox.Show("必須項目が入力されていません。" & vbCr & "削除されますが宜しいですか？", Me.Text, _
                                       MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                            e.Cancel = True
                        Else
                            ' The edit is cancelled first, or removing the row commits it again
                            ' and raises this event anew. A bound row is removed from its data,
                            ' since Mono's Rows.RemoveAt leaves the data and drops another row.
                            dgv.CancelEdit()
                            If dgv.DataSource Is Nothing Then
                                dgv.Rows.RemoveAt(e.RowIndex)
                            Else
                                ' For a bound grid, the CurrencyManager for this DataSource and
                                ' DataMember removes the list item at the row's index.
                                CType(dgv.BindingContext(dgv.DataSource, dgv.DataMember), CurrencyManager).RemoveAt(e.RowIndex)
                            End If
                            ' After a removal, the row's remaining cells are not checked again.
                            Exit For
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ' エディット開始（Mono はチェックボックスのクリックで CurrentCellDirtyStateChanged を発生させず、CellContentClick だけを発生させる）
    Private Sub CustomDataGridView_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.CurrentCellDirtyStateChanged, Me.CellContentClick
        ' Wired to both events because of the Mono difference noted above. The type check ignores
        ' clicks and dirty changes on other cell types.
        Dim dgv As DataGridView = DirectCast(sender, DataGridView)
        If TypeOf dgv.CurrentCell Is DataGridViewCheckBoxCell Then
            'チェックを入れた時点で確定（エディット終了）する
            dgv.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ' 入力チェック（入力後エンターキーまたはフォーカスを離した瞬間）
    Private Sub CustomDataGridView_CellParsing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellParsingEventArgs) Handles Me.CellParsing
        ' When a column has a non-blank FormatType, numeric text is reformatted. For example,
        ' FormatType "{0:#,0}" and input "1234" give "1,234". Text that is not numeric falls
        ' through to default parsing.
        Dim dgv As DataGridView = DirectCast(sender, DataGridView)
        Dim formatType As String
        ' The type test uses the current cell, while the column is taken from e.ColumnIndex.
        If TypeOf dgv.CurrentCell Is DataGridViewTextBoxCell Then
            Dim col As CustomDataGridViewTextBoxColumn = DirectCast(dgv.Columns(e.ColumnIndex), CustomDataGridViewTextBoxColumn)
            formatType = col.FormatType
            If formatType IsNot Nothing AndAlso formatType.Trim <> "" Then
                If IsNumeric(e.Value.ToString) Then
                    e.Value = String.Format(formatType, CDec(e.Value.ToString))
                    ' ParsingApplied tells the grid to store e.Value as it is, without converting
                    ' it to the cell's ValueType.
                    e.ParsingApplied = True
                End If
            Else
                ' FormatOn starts True on the column, so this branch runs for every column without
                ' a FormatType unless FormatOn is turned off.
                If col.FormatOn Then
                    ' comfunc.strFormat receives comfunc.RightB over the column's Name and 2, the
                    ' typed text, and the column's MaxByteLength.
                    e.Value = comfunc.strFormat(comfunc.RightB(dgv.Columns(e.ColumnIndex).Name, 2), e.Value.ToString, col.MaxByteLength)
                    e.ParsingApplied = True
                End If
            End If
        End If
    End Sub

End Class


''' <summary>
''' CustomDataGridViewTextBoxColumn
''' </summary>
Public Class CustomDataGridViewTextBoxColumn
    Inherits DataGridViewTextBoxColumn

    Public Sub New()
        ' 65535 is the default byte limit. The cell template makes every cell of this column a
        ' CustomDataGridViewTextBoxCell, which passes these settings to the editing control.
        MaxByteLength = 65535
        CellTemplate = New CustomDataGridViewTextBoxCell
    End Sub

    Public Overridable Property MaxByteLength() As Integer
        Get
            Return Me._MaxByteLength
        End Get
        Set(ByVal Value As Integer)
            If Me._MaxByteLength <> Value Then
                _MaxByteLength = Value

            End If
        End Set
    End Property
    Private _MaxByteLength As Integer

    Public Property FormatOn As Boolean
        Get
            Return _FormatOn
        End Get
        Set(value As Boolean)
            If _FormatOn <> value Then
                _FormatOn = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True, so the comfunc.strFormat branch of the grid's CellParsing applies unless a
    ''' column turns it off.
    ''' </summary>
    Private _FormatOn As Boolean = True

    Public Property FormatType As String
        Get
            Return _FormatType
        End Get
        Set(value As String)
            If _FormatType <> value Then
                _FormatType = value
            End If
        End Set
    End Property
    Private _FormatType As String

    Public Property PermitCharsOn As Boolean
        Get
            Return _PermitCharsOn
        End Get
        Set(value As Boolean)
            If _PermitCharsOn <> value Then
                _PermitCharsOn = value
            End If
        End Set
    End Property
    Private _PermitCharsOn As Boolean

    Public Property PermitChars As Char()
        Get
            Return _PermitChars
        End Get
        Set(value As Char())
            ' New String turns both arrays into strings, so the check compares contents rather
            ' than references, without regard to case under Option Compare Text.
            If New String(_PermitChars) <> New String(value) Then
                _PermitChars = value
            End If
        End Set
    End Property
    Private _PermitChars As Char()

    Public Property Require As Boolean
        Get
            Return _Require
        End Get
        Set(value As Boolean)
            If _Require <> value Then
                _Require = value
            End If
        End Set
    End Property
    Private _Require As Boolean

    ''' <summary>
    ''' The grid and the designer copy columns through Clone. The base copy does not know these
    ''' properties, so each one is copied here to keep the settings on the copy.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim col As CustomDataGridViewTextBoxColumn = DirectCast(MyBase.Clone(), CustomDataGridViewTextBoxColumn)
        col.MaxByteLength = Me.MaxByteLength
        col.FormatOn = Me.FormatOn
        col.FormatType = Me.FormatType
        col.PermitCharsOn = Me.PermitCharsOn
        ' The array itself is assigned, so the original and the clone hold the same PermitChars
        ' array.
        col.PermitChars = Me.PermitChars
        col.Require = Me.Require
        Return col
    End Function
End Class


''' <summary>
''' CustomDataGridViewTextBoxCell
''' </summary>
Public Class CustomDataGridViewTextBoxCell
    Inherits DataGridViewTextBoxCell

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The empty body keeps the base cell's key-down handling from running for these cells.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs, ByVal rowIndex As Integer)
    End Sub

    Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, ByVal cellStyle As DataGridViewCellStyle, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal valueTypeConverter As System.ComponentModel.TypeConverter) As Object
        ' Mono commits an edit through this function without raising CellParsing, so the grid's
        ' CellParsing is raised here. .NET raises it itself before calling this function.
        If Type.GetType("Mono.Runtime") IsNot Nothing AndAlso TypeOf Me.DataGridView Is CustomDataGridView Then
            ' The event carries the cell's ValueType as the desired type, just as the grid-raised
            ' event would.
            Dim e As New DataGridViewCellParsingEventArgs(RowIndex, ColumnIndex, formattedValue, ValueType, cellStyle)
            DirectCast(Me.DataGridView, CustomDataGridView).RaiseCellParsing(e)
            ' When no handler applied parsing, the base parse below still converts the text to
            ' ValueType.
            If e.ParsingApplied Then
                Return e.Value
            End If
        End If
        Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
    End Function

    Public Overrides ReadOnly Property EditType() As System.Type
        Get
            ' Makes the grid create a CustomDataGridViewTextBoxEditingControl, with its key and
            ' paste filtering, for editing these cells.
            Return GetType(CustomDataGridViewTextBoxEditingControl)
        End Get
    End Property

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        ' Mono's DataGridViewTextBoxCell keeps its own editing control in this field and would
        ' replace the EditType control with a plain one, so the grid's control is handed to it.
        Dim fld As System.Reflection.FieldInfo = GetType(DataGridViewTextBoxCell).GetField("editingControl", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
        If fld IsNot Nothing AndAlso TypeOf Me.DataGridView.EditingControl Is CustomDataGridViewTextBoxEditingControl Then
            fld.SetValue(Me, Me.DataGridView.EditingControl)
        End If
        ' The base call sets up the text and style first. The limits are then copied from this
        ' cell's column, because the grid reuses one editing control across cells and columns of
        ' the same edit type.
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)

        Dim col As CustomDataGridViewTextBoxColumn = DirectCast(Me.OwningColumn, CustomDataGridViewTextBoxColumn)
        ' Throws if the editing control is not a CustomDataGridViewTextBoxEditingControl.
        Dim ctl As CustomDataGridViewTextBoxEditingControl = DirectCast(Me.DataGridView.EditingControl, CustomDataGridViewTextBoxEditingControl)
        ctl.MaxByteLength = col.MaxByteLength
        ctl.FormatOn = col.FormatOn
        ctl.FormatType = col.FormatType
        ctl.PermitChars = col.PermitChars
        ctl.PermitCharsOn = col.PermitCharsOn
        ctl.Require = col.Require
    End Sub
End Class

''' <summary>
''' CustomDataGridViewTextBoxEditingControl
''' </summary>
Public Class CustomDataGridViewTextBoxEditingControl
    Inherits DataGridViewTextBoxEditingControl

    Public Sub New()
    End Sub

    Public Overridable Property MaxByteLength() As Integer
        Get
            Return Me._MaxByteLength
        End Get
        Set(ByVal Value As Integer)
            If Me._MaxByteLength <> Value Then
                _MaxByteLength = Value

            End If
        End Set
    End Property
    ''' <summary>
    ''' Stays 0 until InitializeEditingControl copies the column's value. OnChar and OnPaste treat 0
    ''' or less as no byte limit.
    ''' </summary>
    Private _MaxByteLength As Integer

    Public Property FormatOn As Boolean
        Get
            Return _FormatOn
        End Get
        Set(value As Boolean)
            If _FormatOn <> value Then
                _FormatOn = value
            End If
        End Set
    End Property
    Private _FormatOn As Boolean = True

    Public Property FormatType As String
        Get
            Return _FormatType
        End Get
        Set(value As String)
            If _FormatType <> value Then
                _FormatType = value
            End If
        End Set
    End Property
    Private _FormatType As String

    Public Property PermitCharsOn As Boolean
        Get
            Return _PermitCharsOn
        End Get
        Set(value As Boolean)
            If _PermitCharsOn <> value Then
                _PermitCharsOn = value
            End If
        End Set
    End Property
    Private _PermitCharsOn As Boolean

    Public Property PermitChars As Char()
        Get
            Return _PermitChars
        End Get
        Set(value As Char())
            If New String(_PermitChars) <> New String(value) Then
                _PermitChars = value
            End If
        End Set
    End Property
    Private _PermitChars As Char()

    Public Property Require As Boolean
        Get
            Return _Require
        End Get
        Set(value As Boolean)
            If _Require <> value Then
                _Require = value
            End If
        End Set
    End Property
    Private _Require As Boolean

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            ' Each typed character is checked in OnChar before the base text box sees it. When it
            ' is rejected, the message is dropped by returning without calling the base.
            Case &H102  'WM_CHAR
                Dim e As New KeyPressEventArgs(ChrW(m.WParam.ToInt32()))
                Me.OnChar(e)
                If e.Handled = True Then
                    Return
                End If
            Case &H302  'WM_PASTE
                ' Paste is handled here when PermitChars is on, or when MaxLength characters could
                ' exceed the byte limit, counting each character as at most two bytes. With
                ' MaxLength 10 and MaxByteLength 10, 20 > 10, so the byte-trimming paste runs. With
                ' MaxByteLength 20 the base paste is used, and MaxLength alone keeps the text
                ' within the byte limit.
                If MaxLength * 2 > _MaxByteLength OrElse _PermitCharsOn Then   '**Unicode固定
                    ' OnPaste inserts the text itself, so returning here keeps the base from
                    ' pasting a second time.
                    Me.OnPaste(New EventArgs)
                    Return
                End If
        End Select
        MyBase.WndProc(m)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        ' Mono pastes Ctrl+V itself and never sends WM_PASTE, so the byte-trimming paste that
        ' WndProc would choose is run here.
        If e.KeyData = (Keys.Control Or Keys.V) AndAlso (MaxLength * 2 > _MaxByteLength OrElse _PermitCharsOn) AndAlso Type.GetType("Mono.Runtime") IsNot Nothing Then
            Me.OnPaste(New EventArgs)
            ' Handled stops the key from going further, so Mono does not also run its own paste
            ' after OnPaste.
            e.Handled = True
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overridable Sub OnChar(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Control characters such as Backspace always pass, even at the byte limit.
        If Char.IsControl(e.KeyChar) Then
            Exit Sub
        End If
        Dim Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        ' The typed character replaces the selection, so the new size is text + key - selection.
        ' For example, with MaxByteLength 10 and 9 bytes of text, a 1-byte "j" gives 10 and is
        ' allowed, while a 2-byte character gives 11 and is rejected.
        Dim text_len As Integer = Enc.GetByteCount(Me.Text)
        Dim key_len As Integer = Enc.GetByteCount(e.KeyChar.ToString)
        Dim sel_len As Integer = Enc.GetByteCount(Me.SelectedText)
        ' The limit is checked first. The permitted list is checked only for a character that
        ' fits.
        If text_len + key_len - sel_len > _MaxByteLength AndAlso _MaxByteLength > 0 Then
            e.Handled = True
        ElseIf _PermitCharsOn Then
            If Not HasPermitChars(e.KeyChar, _PermitChars) Then
                e.Handled = True
            End If
        End If
    End Sub

    Protected Overridable Sub OnPaste(ByVal e As System.EventArgs)
        ' クリップボードからコントロールに貼り付けるデータを取得する（Mono は Text 形式だと全角文字を ? にする）
        Dim clpbrd As IDataObject = Clipboard.GetDataObject()
        ' UnicodeText is read rather than Text, for the Mono reason above. When the clipboard has
        ' no Unicode text, nothing is pasted.
        Dim cbText As Object = clpbrd.GetData(DataFormats.UnicodeText)
        If cbText IsNot Nothing Then
            Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
            Dim sPaste As String = cbText.ToString
            ' 許可されていない文字は貼り付けない
            If _PermitCharsOn Then
                ' Characters that are not permitted are dropped before counting, so they take up
                ' no room against the byte limit.
                sPaste = New String(sPaste.Where(Function(ch) HasPermitChars(ch, _PermitChars)).ToArray())
            End If

            ' 現在のバイト数を調べる
            Dim cText As Integer = enc.GetByteCount(Me.Text)
            Dim cPaste As Integer = enc.GetByteCount(sPaste)
            Dim cSel As Integer = enc.GetByteCount(Me.SelectedText)

            ' 貼り付けることにより文字が溢れる場合はカットする（MaxByteLength が 0 以下なら制限しない）
            Dim c As Integer = If(_MaxByteLength > 0, _MaxByteLength - (cText - cSel), cPaste)
            ' With no room left, the selection and the text stay as they are.
            If c > 0 Then
                If c >= cPaste Then
                    Me.SelectedText = sPaste
                Else
                    Me.SelectedText = comfunc.LeftB(sPaste, c)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A linear search that returns True at the first equal character. An empty array gives False,
    ''' so no character is permitted.
    ''' </summary>
    Friend Shared Function HasPermitChars(ByVal chTarget As Char, ByVal chPermits() As Char) As Boolean
        Dim ch As Char
        For Each ch In chPermits
            If chTarget = ch Then
                Return True
            End If
        Next ch
        Return False
    End Function

End Class

''' <summary>
''' clsForm
''' </summary>
Public Class clsForm

    <System.Security.Permissions.UIPermission(System.Security.Permissions.SecurityAction.Demand, Window:=System.Security.Permissions.UIPermissionWindow.AllWindows)> _
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        'Tabキーで強制的に次の項目へ移動
        If (TypeOf (Me.ActiveControl) Is TextBoxBase) AndAlso ((keyData And Keys.KeyCode) = Keys.Enter) AndAlso ((keyData And (Keys.Control Or Keys.Alt)) = 0) Then
            ' Enter, with or without Shift but without Ctrl or Alt, moves focus from any text box:
            ' forward for plain Enter, back for Shift+Enter. Returning True consumes the key, so
            ' it does not reach the form's default handling.
            ProcessTabKey((keyData And Keys.Shift) <> Keys.Shift)
            Return True
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function

    Protected Friend REPID As String
    Protected Friend dtSlistSel As DataTable
    Protected Friend diSilstInfo As Dictionary(Of String, String())

    Private Sub clsForm_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ' Read on Load, after a derived form's InitializeComponent has set its Name. The first
        ' three characters are dropped: "frmSample" gives "Sample", and a Name shorter than three
        ' characters throws.
        REPID = Me.Name.Substring(3)
        ' Runs after REPID is set, so an overriding InitDisp can already use it.
        InitDisp()              '画面表示設定
    End Sub

    Private Sub clsForm_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Every close that raises FormClosing asks first. Answering No cancels the close.
        If EndCm_GetEvent() = False Then
            e.Cancel = True
        End If
    End Sub

    Private Sub clsForm_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    End Sub

    Public Sub New()
        InitializeComponent()


        ' Runs inside the base constructor, so a derived override of these hooks runs before the
        ' derived class's own field initializers and constructor body.
        InitializeForm()        '初期処理
    End Sub


    ''' <summary>
    ''' Calls the menu hook, then the toolbar hook. Both are empty here and are meant to be
    ''' overridden.
    ''' </summary>
    Protected Friend Overridable Sub InitializeForm()
        InitializeMenubar()
        InitializeToolbar()
    End Sub
    Protected Friend Overridable Sub InitializeMenubar()

    End Sub
    Protected Friend Overridable Sub InitializeToolbar()

    End Sub

    ''' <summary>
    ''' 画面表示設定
    ''' </summary>
    Protected Friend Overridable Sub InitDisp()
        ' The text boxes are cleared before comfrm.Set_Init runs on the same form.
        comfrm.Clr_TextBox(Me)                         ' TextBoxコントロールクリア
        comfrm.Set_Init(Me)                            '画面表示設定
    End Sub

    ''' <summary>
    ''' 閉じるボタンのイベント
    ''' </summary>
    Protected Friend Overridable Function EndCm_GetEvent() As Boolean
        Dim wrt As String
        wrt = "終了してよろしいですか？"
        ' The default button is No, so pressing Enter keeps the form open. The form closes only on
        ' Yes.
        If MessageBox.Show(wrt, Me.Text, MessageBoxButtons.YesNo, _
            MessageBoxIcon.Question, _
            MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
            Return False
        Else
            Return True
        End If
    End Function
End Class


''' <summary>
''' CustomTitleLabel
''' </summary>
Public Class CustomTitleLabel
    Inherits Label

    Private _Autosize As Boolean

    Public Sub New()
        BackColor = Color.FromArgb(217, 163, 38)
        Font = New Font("Microsoft Sans Serif", 9.0!, FontStyle.Regular)
        ForeColor = System.Drawing.Color.White
        Padding = New Padding(4, 0, 4, 0)
        Size = New Size(79, 19)
        TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        ' Font and BackColor are assigned a second time here, and these later values are the ones
        ' kept.
        Font = New Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        BackColor = Color.FromArgb(217, 163, 38)
        BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        _Autosize = False
    End Sub

    Public Overrides Property AutoSize As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(value As Boolean)
            ' _Autosize starts False, so the first attempt to set True is absorbed: the base stays
            ' False and only the flag turns True. Later sets, True or False, pass straight to the
            ' base, and setting False before any True also goes to the base.
            If (_Autosize = value) = False And _Autosize = False Then
                MyBase.AutoSize = False
                _Autosize = value
            Else
                MyBase.AutoSize = value
            End If
        End Set
    End Property
End Class

''' <summary>
''' CustomLabel
''' </summary>
Public Class CustomLabel
    Inherits Label

    Private _Autosize As Boolean

    Public Sub New()

        Font = New Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        _Autosize = False
    End Sub

    Public Overrides Property AutoSize As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(value As Boolean)
            ' Same rule as CustomTitleLabel: the first True leaves the base AutoSize False, and
            ' every later value is passed through.
            If (_Autosize = value) = False And _Autosize = False Then
                MyBase.AutoSize = False
                _Autosize = value
            Else
                MyBase.AutoSize = value
            End If
        End Set
    End Property
End Class


''' <summary>
''' CustomProgressBar
''' </summary>
Public Class CustomProgressBar
    Inherits ProgressBar

    Private WM_PAINT As Integer = 15
    Public Sub New()
        ' UserPaint sends painting to OnPaint below, and OptimizedDoubleBuffer keeps the redraw
        ' from flickering.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If ProgressBarRenderer.IsSupported Then
            ProgressBarRenderer.DrawHorizontalBar(e.Graphics, ClientRectangle)
            Const Margin As Integer = 1
            ' Value - Minimum divided by the range gives a Double fraction. For example, Minimum
            ' 0, Maximum 200 and Value 50 give 0.25; with a client width of 102, w = (102 - 2) ×
            ' 0.25 = 25 and the text is "25%".
            Dim rate As Double = (Value - Minimum) / (Maximum - Minimum)
            Dim w As Integer = (ClientSize.Width - Margin * 2) * rate
            Dim h As Integer = ClientSize.Height - Margin * 2
            Dim sr As New Rectangle(Margin, Margin, w, h)
            ProgressBarRenderer.DrawHorizontalChunks(e.Graphics, sr)
            ' Truncate keeps 99.6% showing as "99%" until the bar is actually full.
            Dim progBarText As String = String.Format("{0}%", CInt(Math.Truncate(rate * 100)))
            Dim tff As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.HorizontalCenter
            TextRenderer.DrawText(e.Graphics, progBarText, Me.Font, ClientRectangle, SystemColors.ControlText, tff)
        Else
            MyBase.OnPaint(e)
        End If
    End Sub

    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, UnmanagedCode:=True)> _
    Protected Overrides Sub WndProc(ByRef m As Message)
        MyBase.WndProc(m)
        ' When the renderer is unavailable, the base draws the bar and the percentage is drawn
        ' over it after each WM_PAINT. Here CInt rounds, so 99.6% shows as "100%".
        If Not ProgressBarRenderer.IsSupported AndAlso m.Msg = WM_PAINT Then
            Dim rate As Double = (Value - Minimum) / (Maximum - Minimum)
            Dim progBarText As String = String.Format("{0}%", CInt(rate * 100))
            Dim tff As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.HorizontalCenter
            Dim g As Graphics = CreateGraphics()
            TextRenderer.DrawText(g, progBarText, Me.Font, Me.ClientRectangle, SystemColors.ControlText, tff)
            ' A Graphics from CreateGraphics is not owned by any paint event, so it is released
            ' here.
            g.Dispose()
        End If
    End Sub
End Class

''' <summary>
''' CustomReadOnlyTextBox
''' </summary>
Public Class CustomReadOnlyTextBox
    Inherits Label

    Private _Autosize As Boolean
    Public Sub New()
        BackColor = Color.White
        BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Size = New System.Drawing.Size(73, 19)
        MyBase.AutoSize = False
        Font = New Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        _Autosize = False
    End Sub

    Public Overrides Property AutoSize As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(value As Boolean)
            If (_Autosize = value) = False And _Autosize = False Then
                MyBase.AutoSize = False
                _Autosize = value
            Else
                MyBase.AutoSize = value
            End If
        End Set
    End Property

End Class


''' <summary>
''' CustomTextBox
''' </summary>
Public Class CustomTextBox
    Inherits TextBox

    Public ReadOnly PerNum As Char() = "0123456789".ToCharArray()             ' コード・数量
    Public ReadOnly PerTel As Char() = "0123456789-".ToCharArray()            ' 郵便番号・電話・FAX
    Public ReadOnly PerDate As Char() = "0123456789/".ToCharArray()           ' 日付・年月
    ''' <summary>
    ''' Range(&amp;H20, &amp;H5F) gives the 95 characters U+0020 to U+007E, and Range(&amp;HFF61,
    ''' &amp;H3F) gives the 63 characters U+FF61 to U+FF9F.
    ''' </summary>
    Public ReadOnly Per1Byte As Char() = Enumerable.Range(&H20, &H5F).Concat(Enumerable.Range(&HFF61, &H3F)).Select(Function(i) ChrW(i)).ToArray()  ' 1バイト文字（ASCII・半角カナ）
    Public ReadOnly PerEisu As Char() = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz".ToCharArray()  ' 英数字
    Public ReadOnly PerDec As Char() = "0123456789.-".ToCharArray()           ' 小数

    Public Property PermitChars As Char()
        Get
            Return _PermitChars
        End Get
        Set(value As Char())
            If New String(_PermitChars) <> New String(value) Then
                _PermitChars = value
            End If
        End Set
    End Property
    Private _PermitChars As Char()

    Public Property Require As Boolean
        Get
            Return _Require
        End Get
        Set(value As Boolean)
            If _Require <> value Then
                _Require = value
            End If
        End Set
    End Property
    Private _Require As Boolean

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        ' 制御文字（Backspace など）は通す。許可文字が空なら制限しない
        If Not Char.IsControl(e.KeyChar) AndAlso _PermitChars IsNot Nothing AndAlso _PermitChars.Length > 0 Then
            If Not CustomDataGridViewTextBoxEditingControl.HasPermitChars(e.KeyChar, _PermitChars) Then
                e.Handled = True
            End If
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' 貼り付け（WM_PASTE）も許可文字だけにする
        If m.Msg = &H302 AndAlso _PermitChars IsNot Nothing AndAlso _PermitChars.Length > 0 Then
            ' The paste is replaced by the clipboard text with characters that are not permitted
            ' removed. No byte limit applies in this text box.
            Me.SelectedText = New String(Clipboard.GetText().Where(Function(ch) CustomDataGridViewTextBoxEditingControl.HasPermitChars(ch, _PermitChars)).ToArray())
            Return
        End If
        MyBase.WndProc(m)
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' Mono は Ctrl+V で WM_PASTE を送らずに貼り付けるので、ここで WM_PASTE と同じ処理をする
        If e.KeyData = (Keys.Control Or Keys.V) AndAlso _PermitChars IsNot Nothing AndAlso _PermitChars.Length > 0 AndAlso Type.GetType("Mono.Runtime") IsNot Nothing Then
            ' A WM_PASTE message is passed straight into WndProc, so Ctrl+V under Mono goes
            ' through the same filtered paste as on .NET.
            Me.WndProc(Message.Create(Me.Handle, &H302, IntPtr.Zero, IntPtr.Zero))
            e.Handled = True
        End If
        MyBase.OnKeyDown(e)
    End Sub
End Class
