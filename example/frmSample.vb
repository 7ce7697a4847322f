''' <summary>
''' clsLibrary を使う画面の例（clsForm を継承した1画面）
''' </summary>
Public Class frmSample
    Inherits clsForm

    ''' <summary>
    ''' btnSave_Click and btnRead_Click share this one file next to the executable.
    ''' </summary>
    Private ReadOnly xmlPath As String = IO.Path.Combine(Application.StartupPath, "settings.xml")
    Private ReadOnly dgvSample As New CustomDataGridView
    Private ReadOnly pbSample As New CustomProgressBar

    Public Shared Sub Main()
        Application.Run(New frmSample)
    End Sub

    Public Sub New()
        Me.Name = "frmSample"
        Me.Text = "clsLibrary Example"
        Me.ClientSize = New Size(640, 400)

        Me.Controls.Add(New CustomTitleLabel With {.Name = "lblTitle", .Text = "受注入力", .Location = New Point(10, 10)})
        ' frmSample_Load looks this box up by the name lblREPID and fills it with REPID, so both
        ' names must match.
        Me.Controls.Add(New CustomReadOnlyTextBox With {.Name = "lblREPID", .Location = New Point(100, 10)})
        ' Only the customer code box is created with require True; the phone and date boxes are
        ' optional.
        AddBox("得意先CD", "txtTKCD", 40, True)
        AddBox("電話番号", "txtTKTL", 70, False)
        AddBox("受注日", "txtJUDT", 100, False)

        ' 明細：Caption → {_, 見出し, 表示, 読取専用}、コードは前ゼロ埋め（FormatOn）
        Dim dt As New DataTable
        dt.Columns.Add(New DataColumn("SHCD", GetType(String)) With {.MaxLength = 5, .AllowDBNull = False})
        dt.Columns.Add(New DataColumn("SHNM", GetType(String)) With {.MaxLength = 10})
        dt.Columns.Add(New DataColumn("JUSU", GetType(Decimal)))
        dt.Columns.Add(New DataColumn("SHTK", GetType(Decimal)))
        dt.Rows.Add("00001", "りんご", 3D, 120D)
        dt.Rows.Add("00002", "みかん", 10D, 1500D)
        Dim cols As New Dictionary(Of String, String()) From {
            {"SHCD", {"", "商品CD", "1", "0"}}, {"SHNM", {"", "商品名", "1", "0"}},
            {"JUSU", {"", "数量", "1", "0"}}, {"SHTK", {"", "単価", "1", "0"}}}
        ' Only SHCD gets options. Digits are its permitted characters, and the empty last element
        ' gives no FormatType. So the code suffix rule applies on commit and pads a code to
        ' MaxLength 5, e.g. 12 becomes 00012.
        Dim opts As New Dictionary(Of String, Object()) From {{"SHCD", {True, "0123456789".ToCharArray(), True, ""}}}
        ' Columns are built before DataSource is set; in the grid tests a DataTable column absent
        ' from cols gets no grid column.
        dgvSample.Columns.AddRange(comfrm.Set_dgvColumns(dt, cols, opts))
        dgvSample.DataSource = dt
        dgvSample.SetBounds(10, 135, 500, 150)
        Me.Controls.Add(dgvSample)

        pbSample.SetBounds(10, 295, 500, 25)
        Me.Controls.Add(pbSample)

        AddButton("確認", 10, AddressOf btnCheck_Click)
        AddButton("保存", 130, AddressOf btnSave_Click)
        AddButton("読込", 250, AddressOf btnRead_Click)
        AddButton("バージョン", 370, Sub() Call New wndVersion().ShowDialog(Me))
    End Sub

    ''' <summary>
    ''' The caption label sits 3 px lower than its box so the text lines up, and it is named lbl
    ''' plus the box name.
    ''' </summary>
    Private Sub AddBox(caption As String, name As String, top As Integer, require As Boolean)
        Me.Controls.Add(New CustomLabel With {.Name = "lbl" & name, .Text = caption, .Location = New Point(10, top + 3)})
        Me.Controls.Add(New CustomTextBox With {.Name = name, .Require = require, .Location = New Point(120, top), .Width = 150})
    End Sub

    Private Sub AddButton(caption As String, left As Integer, onClick As EventHandler)
        ' All buttons share the row at y 335; callers step left by 120, a 110 px button plus a 10
        ' px gap.
        Dim btn As New CustomButton With {.Text = caption, .Location = New Point(left, 335), .Size = New Size(110, 40)}
        AddHandler btn.Click, onClick
        Me.Controls.Add(btn)
    End Sub

    Private Sub frmSample_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Controls("lblREPID").Text = REPID
    End Sub

    Private Sub btnCheck_Click(sender As Object, e As EventArgs)
        ' Required input is checked first; the change check runs only once the required boxes are
        ' filled.
        If Not comfrm.Chk_Require(Me) Then
            MessageBox.Show("必須項目が入力されていません。", Me.Text)
        Else
            MessageBox.Show(If(comfrm.Chk_Change(Me), "変更があります。", "変更はありません。"), Me.Text)
        End If
    End Sub

    ' テキストボックスの値を settings.xml の REPID の節へ保存
    Private Sub btnSave_Click(sender As Object, e As EventArgs)
        Dim values As New Dictionary(Of String, String)
        For Each name As String In {"txtTKCD", "txtTKTL", "txtJUDT"}
            values.Add(name, Me.Controls(name).Text)
        Next
        comXML.WriteXML(xmlPath, "settings", REPID, values)
        ' Integer division keeps the value within 0 to 100: with two of the three boxes filled, 2
        ' * 100 \ 3 = 66.
        pbSample.Value = values.Values.Where(Function(v) v <> "").Count() * 100 \ values.Count    ' 入力済みの割合
        ' Resets the change baseline so btnCheck_Click reports no changes until something is
        ' edited again.
        comfrm.Clr_Change(Me)
    End Sub

    Private Sub btnRead_Click(sender As Object, e As EventArgs)
        ' A missing section reads as empty and leaves the boxes untouched. Each key must name a
        ' control placed directly on the form, because Controls(name) returns Nothing for a name
        ' it does not find there.
        For Each kvp As KeyValuePair(Of String, String) In comXML.ReadXML(xmlPath, "settings/" & REPID)
            Me.Controls(kvp.Key).Text = kvp.Value
        Next
        comfrm.Clr_Change(Me)
    End Sub
End Class
