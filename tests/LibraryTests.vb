<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' clsLibrary の仕事（../shared/JOBS.md）ごとのテスト。画面は clsForm を継承し、Xvfb の上で開く。
''' </summary>
Public Class LibraryTests

    ' clsForm を継承した画面。閉じるときの問い合わせには Answer で答える
    Private Class frmTest
        Inherits clsForm
        Public Answer As Boolean
        Public ReadOnly txtSHTL As New CustomTextBox With {.Name = "txtSHTL", .Text = "x"}
        Public ReadOnly txtMEMO As New CustomTextBox With {.Name = "txtMEMO"}
        Public ReadOnly pnlSub As New Panel With {.Name = "pnlSub"}
        Public ReadOnly txtSHCD As New CustomTextBox With {.Name = "txtSHCD", .Require = True}
        Public ReadOnly dgv As New TestGrid With {.Name = "dgv", .Top = 100}

        Public Sub New()
            Me.Name = "frmTest"
            ' txtSHCD sits inside pnlSub so the tests check that the comfrm helpers reach controls
            ' nested in containers.
            pnlSub.Controls.Add(txtSHCD)
            Me.Controls.AddRange({txtSHTL, txtMEMO, pnlSub, dgv})
        End Sub

        ''' <summary>
        ''' The first test shows False cancelling Close and True letting the form close and dispose.
        ''' </summary>
        Protected Overrides Function EndCm_GetEvent() As Boolean
            Return Answer
        End Function

        Public Function PressKey(keyData As Keys) As Boolean
            ' Exposes the protected ProcessDialogKey so tests can press Enter without a real
            ' keyboard.
            Return ProcessDialogKey(keyData)
        End Function

        Public ReadOnly Property ReportId As String
            Get
                Return REPID
            End Get
        End Property
    End Class

    ' CustomDataGridView のキー処理とチェックボックスのクリックをテストから呼ぶ
    Private Class TestGrid
        Inherits CustomDataGridView
        Public Function PressKey(keyData As Keys) As Boolean
            Return ProcessDataGridViewKey(New KeyEventArgs(keyData))
        End Function
        Public Sub ClickContent(col As Integer, row As Integer)
            OnCellContentClick(New DataGridViewCellEventArgs(col, row))
        End Sub
        Public Sub RaiseDataError(row As Integer)
            ' Raises a commit-time DataError on column 0 of the given row with a
            ' NoNullAllowedException, matching codeCD's AllowDBNull False.
            OnDataError(False, New DataGridViewDataErrorEventArgs(New NoNullAllowedException, 0, row, DataGridViewDataErrorContexts.Commit))
        End Sub
    End Class

    ''' <summary>
    ''' Reflection flags for reaching protected instance members of Control.
    ''' </summary>
    Private Shared ReadOnly NonPublic As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance

    ' 文字入力（WM_CHAR）をコントロールへ送る
    Private Shared Sub TypeText(ctl As Control, text As String)
        For Each ch As Char In text
            ' WndProc is protected, so it is invoked by reflection with one message per character.
            ' Reading ctl.Handle creates the window if needed, and vbBack arrives as a character
            ' like any other.
            GetType(Control).GetMethod("WndProc", NonPublic).Invoke(ctl, {Message.Create(ctl.Handle, &H102, New IntPtr(AscW(ch)), IntPtr.Zero)})
        Next
    End Sub

    ' 明細：コード（必須・前ゼロ埋め）、名称（5バイト）、数量、率、確認
    Private Shared Function OpenGrid(f As frmTest) As DataTable
        ' Column suffixes drive the grid. CD pads codes, NM limits input by bytes, and SU is
        ' numeric and, with caption {"0","1"}, hidden and read-only. RT takes its FormatType from
        ' opts, and memo has no entry in cols and does not show in the grid.
        Dim dt As New DataTable
        dt.Columns.Add(New DataColumn("codeCD", GetType(String)) With {.MaxLength = 5, .AllowDBNull = False})
        dt.Columns.Add(New DataColumn("nameNM", GetType(String)) With {.MaxLength = 5})
        dt.Columns.Add(New DataColumn("qtySU", GetType(Decimal)))
        dt.Columns.Add(New DataColumn("rateRT", GetType(Decimal)))
        dt.Columns.Add(New DataColumn("memo", GetType(String)))
        dt.Columns.Add(New DataColumn("okFL", GetType(Boolean)))
        dt.Rows.Add("00001", "a", 1D, 1.5D, "", False)
        Dim cols As New Dictionary(Of String, String()) From {
            {"codeCD", {"", "Code", "1", "0"}}, {"nameNM", {"", "Name", "1", "0"}},
            {"qtySU", {"", "Qty", "0", "1"}}, {"rateRT", {"", "Rate", "1", "0"}}}
        Dim opts As New Dictionary(Of String, Object()) From {
            {"codeCD", {True, "0123456789".ToCharArray(), True, ""}},
            {"rateRT", {False, New Char() {}, True, "{0:#,0.00}"}}}
        f.dgv.Columns.AddRange(comfrm.Set_dgvColumns(dt, cols, opts))
        ' okFL is added by hand as a check box column after the built columns, so it ends the
        ' column list.
        f.dgv.Columns.Add(New DataGridViewCheckBoxColumn With {.Name = "okFL", .DataPropertyName = "okFL"})
        f.dgv.DataSource = dt
        ' Shown before returning so the grid has a handle and can edit cells.
        f.Show()
        Return dt
    End Function

    ' 1. clsForm
    <Fact>
    Public Sub ClsForm_OpensClearedMovesOnEnterAndAsksBeforeClosing()
        Dim f As New frmTest
        Assert.NotNull(f.Icon)
        f.Show()
        ' Showing the form cleared the "x" that txtSHTL was created with.
        Assert.Equal("", f.txtSHTL.Text)
        ' The TL suffix gives txtSHTL the PerTel character set.
        Assert.Equal(f.txtSHTL.PerTel, f.txtSHTL.PermitChars)
        Assert.Equal("Test", f.ReportId)

        f.txtSHTL.Focus()
        ' Enter moves to the next box and Shift+Enter moves back; ProcessDialogKey returns True
        ' for the handled key.
        Assert.True(f.PressKey(Keys.Enter))
        Assert.Same(f.txtMEMO, f.ActiveControl)
        f.PressKey(Keys.Shift Or Keys.Enter)
        Assert.Same(f.txtSHTL, f.ActiveControl)

        f.Answer = False
        f.Close()
        ' Answer False cancels the close, so the form survives; with True it closes and, being
        ' non-modal, is disposed.
        Assert.False(f.IsDisposed)
        f.Answer = True
        f.Close()
        Assert.True(f.IsDisposed)
    End Sub

    ' 2. CustomTextBox
    <Fact>
    Public Sub CustomTextBox_RefusesCharactersOutsideItsSuffixSet()
        Using f As New frmTest
            f.Show()
            ' Trace: a is refused, 0 and - are kept, 1 is kept, b is refused, then backspace
            ' removes the 1, leaving 0-.
            TypeText(f.txtSHTL, "a0-1b" & vbBack)
            Assert.Equal("0-", f.txtSHTL.Text)
            TypeText(f.txtMEMO, "a1")
            Assert.Equal("a1", f.txtMEMO.Text)
            Clipboard.SetText("a1-")
            ' Ctrl+V filters the pasted text too: a is dropped and 1- is appended to 0-, giving
            ' 0-1-.
            GetType(Control).GetMethod("OnKeyDown", NonPublic).Invoke(f.txtSHTL, {New KeyEventArgs(Keys.Control Or Keys.V)})
            Assert.Equal("0-1-", f.txtSHTL.Text)
        End Using
    End Sub

    ' 3. comfrm の画面ヘルパー
    <Fact>
    Public Sub Comfrm_ClearsTracksChangesAndFocusesFirstEmptyRequiredBox()
        Using f As New frmTest
            ' A Label named like a text box and one named like a label show that Clr_TextBox goes
            ' by the txt name prefix, not by control type.
            Dim txtLabel As New Label With {.Name = "txtNAME", .Text = "x"}
            Dim lblLabel As New Label With {.Name = "lblNAME", .Text = "x"}
            f.pnlSub.Controls.AddRange({txtLabel, lblLabel})
            f.Show()
            Assert.False(comfrm.Chk_Change(f))
            TypeText(f.txtMEMO, "m")
            Assert.True(comfrm.Chk_Change(f))
            ' Clr_Change resets the baseline without touching the text, as the later check for "m"
            ' shows.
            comfrm.Clr_Change(f)
            Assert.False(comfrm.Chk_Change(f))

            f.txtSHTL.Focus()
            ' A failed check also moves focus to the empty required box, even inside pnlSub.
            Assert.False(comfrm.Chk_Require(f))
            Assert.Same(f.txtSHCD, f.ActiveControl)
            f.txtSHCD.Text = "1"
            Assert.True(comfrm.Chk_Require(f))

            f.txtSHTL.PermitChars = Nothing
            ' Set_Permit restores each box's PermitChars from its name suffix.
            comfrm.Set_Permit(f)
            Assert.Equal(f.txtSHTL.PerTel, f.txtSHTL.PermitChars)
            Assert.Equal("m", f.txtMEMO.Text)
            comfrm.Clr_TextBox(f)
            Assert.Equal("", f.txtMEMO.Text)
            Assert.Equal("", txtLabel.Text)
            Assert.Equal("x", lblLabel.Text)
        End Using
    End Sub

    ' 4. comfrm.Set_dgvColumns
    <Fact>
    Public Sub SetDgvColumns_BuildsColumnsFromCaptionsSuffixesAndOptions()
        Using f As New frmTest
            OpenGrid(f)
            Dim col = Function(name As String) DirectCast(f.dgv.Columns(name), CustomDataGridViewTextBoxColumn)
            ' memo is absent, and okFL comes last because it was added after the built columns.
            Assert.Equal({"codeCD", "nameNM", "qtySU", "rateRT", "okFL"}, f.dgv.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name))
            Assert.Equal("Code", col("codeCD").HeaderText)
            ' The byte limit of 5 matches the DataColumn's MaxLength of 5.
            Assert.Equal(5, col("codeCD").MaxByteLength)
            Assert.True(col("codeCD").Require)
            Assert.False(col("nameNM").Require)
            Assert.False(col("qtySU").Visible)
            Assert.True(col("qtySU").ReadOnly)
            ' The SU suffix alone, with no opts entry, gives a thousands format, right alignment
            ' and the PerNum characters.
            Assert.Equal("#,0", col("qtySU").DefaultCellStyle.Format)
            Assert.Equal(DataGridViewContentAlignment.MiddleRight, col("qtySU").DefaultCellStyle.Alignment)
            Assert.True(col("qtySU").PermitCharsOn)
            Assert.Equal(f.txtSHTL.PerNum, col("qtySU").PermitChars)
            Assert.False(col("nameNM").PermitCharsOn)
            Assert.False(col("nameNM").FormatOn)
            Assert.True(col("codeCD").FormatOn)
            Assert.Equal("{0:#,0.00}", col("rateRT").FormatType)
        End Using
    End Sub

    ' 5. CustomDataGridView での入力
    <Fact>
    Public Sub Grid_EnterMovesTypingKeepsLimitsAndCommitFormats()
        Using f As New frmTest
            Dim dt = OpenGrid(f)
            f.dgv.CurrentCell = f.dgv(0, 0)
            f.dgv.PressKey(Keys.Enter)
            ' Enter moves one cell to the right, from column 0 to column 1, not down a row.
            Assert.Equal(1, f.dgv.CurrentCell.ColumnIndex)

            f.dgv.BeginEdit(True)
            TypeText(f.dgv.EditingControl, "あいう")
            ' nameNM allows 5 Shift_JIS bytes: two full-width characters make 4 and a third would
            ' make 6, so the third is refused.
            Assert.Equal("あい", f.dgv.EditingControl.Text)

            f.dgv.CurrentCell = f.dgv(0, 0)
            f.dgv.BeginEdit(True)
            TypeText(f.dgv.EditingControl, "1a2")
            Assert.Equal("12", f.dgv.EditingControl.Text)
            Assert.True(f.dgv.EndEdit())
            ' Only the digits were kept, and committing pads 12 to the 5-character code.
            Assert.Equal("00012", dt.Rows(0)("codeCD"))
        End Using
    End Sub

    <Fact>
    Public Sub Grid_PasteIsCutFormatTypeWinsCheckBoxCommitsAndDecimalsAlignRight()
        Using f As New frmTest
            Dim dt = OpenGrid(f)
            f.dgv.CurrentCell = f.dgv(1, 0)
            f.dgv.BeginEdit(True)
            Clipboard.SetText("いうえ")
            GetType(Control).GetMethod("OnKeyDown", NonPublic).Invoke(f.dgv.EditingControl, {New KeyEventArgs(Keys.Control Or Keys.V)})
            ' Pasting is cut to the same 5-byte limit.
            Assert.Equal("いう", f.dgv.EditingControl.Text)

            f.dgv.CurrentCell = f.dgv(0, 0)
            f.dgv.BeginEdit(True)
            Clipboard.SetText("1a2")
            GetType(Control).GetMethod("OnKeyDown", NonPublic).Invoke(f.dgv.EditingControl, {New KeyEventArgs(Keys.Control Or Keys.V)})
            Assert.Equal("12", f.dgv.EditingControl.Text)
            ' Cancel so the pasted 12 is not committed before moving on.
            f.dgv.CancelEdit()

            f.dgv.CurrentCell = f.dgv(3, 0)
            f.dgv.BeginEdit(True)
            f.dgv.EditingControl.Text = "1234.5"
            f.dgv.EndEdit()
            ' FormatType の書式 "1,234.50" が FormatOn より先に使われ、小数2桁の値で入る
            Assert.Equal("1234.50", dt.Rows(0)("rateRT").ToString())

            f.dgv.CurrentCell = f.dgv(4, 0)
            f.dgv.ClickContent(4, 0)
            ' Clicking the check box content commits straight to the DataTable, with no EndEdit
            ' call.
            Assert.Equal(True, dt.Rows(0)("okFL"))

            Dim aligns As New Dictionary(Of Integer, DataGridViewContentAlignment)
            ' Reading FormattedValue raises CellFormatting, which records each column's alignment:
            ' the Decimal rateRT is right-aligned and the String nameNM is not.
            AddHandler f.dgv.CellFormatting, Sub(sender, e) aligns(e.ColumnIndex) = e.CellStyle.Alignment
            Dim shown = f.dgv(3, 0).FormattedValue & f.dgv(1, 0).FormattedValue
            Assert.Equal(DataGridViewContentAlignment.MiddleRight, aligns(3))
            Assert.NotEqual(DataGridViewContentAlignment.MiddleRight, aligns(1))
        End Using
    End Sub

    <Fact>
    Public Sub Grid_YesRemovesOnlyTheRowWithEmptyRequiredCells()
        Using f As New frmTest
            Dim dt = OpenGrid(f)
            ' With both codeCD and nameNM required and empty in row 0, only that row should be
            ' removed; the added second row stays filled.
            DirectCast(f.dgv.Columns("nameNM"), CustomDataGridViewTextBoxColumn).Require = True
            dt.Rows(0)("codeCD") = ""
            dt.Rows(0)("nameNM") = ""
            dt.Rows.Add("00002", "b", 2D, 1D, "", False)
            ' 問い合わせ（MessageBox）が開いたら「はい」と答える
            Dim asked As Integer = 0
            ' The question is modal, so messages keep pumping and this timer still fires. It
            ' answers Yes on any open form other than f, and asked counts those answers; exactly
            ' one is expected.
            Dim answer As New Timer With {.Interval = 100, .Enabled = True}
            AddHandler answer.Tick, Sub()
                                        For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot f).ToArray()
                                            asked += 1
                                            box.DialogResult = DialogResult.Yes
                                        Next
                                    End Sub
            f.dgv.RaiseDataError(0)
            ' Disposed right away so it cannot answer anything later.
            answer.Dispose()
            Assert.Equal(1, asked)
            Assert.Equal({"00002"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("codeCD")))
        End Using
    End Sub

    ' 6. comXML
    <Fact>
    Public Sub ComXML_ReadsASectionWritesItAndAddsAMissingOne()
        Dim path As String = IO.Path.GetTempFileName()
        Try
            IO.File.WriteAllText(path, "<settings><Test><txtSHCD>1</txtSHCD><txtSHTL>2</txtSHTL></Test></settings>")
            Assert.Equal("2", comXML.ReadXML(path, "settings/Test")("txtSHTL"))
            ' Rewrites Test with a value holding XML special characters and adds a new Other
            ' section.
            comXML.WriteXML(path, "settings", "Test", New Dictionary(Of String, String) From {{"txtSHCD", "3"}, {"txtSHTL", "4&<5>"}})
            comXML.WriteXML(path, "settings", "Other", New Dictionary(Of String, String) From {{"txtMEMO", "5"}})
            ' Keys come back in element order, and only the two that were written.
            Assert.Equal({"txtSHCD", "txtSHTL"}, comXML.ReadXML(path, "settings/Test").Keys)
            Assert.Equal("4&<5>", comXML.ReadXML(path, "settings/Test")("txtSHTL"))
            Assert.Equal("5", comXML.ReadXML(path, "settings/Other")("txtMEMO"))
            ' A missing section reads as an empty dictionary, not an error.
            Assert.Empty(comXML.ReadXML(path, "settings/Missing"))
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    ' 7. wndVersion
    <Fact>
    Public Sub WndVersion_ShowsTheLibrarysAssemblyInformation()
        Using v As New wndVersion
            v.Show()
            ' Version data is read from the library's assembly file, so the window must show the
            ' library's details, not the test runner's.
            Dim info = FileVersionInfo.GetVersionInfo(GetType(wndVersion).Assembly.Location)
            Assert.Equal("clsLibrary", v.Controls("lblSysName").Text)
            Assert.Equal(info.ProductVersion, v.Controls("lblVersion").Text)
            Assert.Equal("Copyright © 2016 by Sample Works Co., Ltd.", info.LegalCopyright)
            Assert.Equal(info.LegalCopyright, v.Controls("lblCopyright").Text)
            Assert.NotNull(DirectCast(v.Controls("PictureBox1"), PictureBox).Image)
        End Using
    End Sub

    ' 8. 表示用コントロール
    <Fact>
    Public Sub Labels_HoldBackTheFirstAutoSize()
        For Each lbl As Label In {New CustomTitleLabel, New CustomLabel, New CustomReadOnlyTextBox}
            ' The first True is swallowed and only the second takes effect.
            lbl.AutoSize = True
            Assert.False(lbl.AutoSize)
            lbl.AutoSize = True
            Assert.True(lbl.AutoSize)
        Next
    End Sub

    <Fact>
    Public Sub ProgressBar_DrawsItsPercentage()
        Using f As New Form With {.ClientSize = New Size(220, 60)}
            ' Value 0 leaves the bar unfilled, so dark pixels in its middle point to drawn text.
            Dim pb As New CustomProgressBar With {.Bounds = New Rectangle(10, 10, 200, 30), .Value = 0}
            f.Controls.Add(pb)
            f.Show()
            pb.Refresh()
            ' Lets the paint finish before the screen is copied.
            Application.DoEvents()
            Using bmp As New Bitmap(40, 30)
                Using g = Graphics.FromImage(bmp)
                    ' Copies a 40 by 30 strip starting 80 px into the 200 px bar, which is its
                    ' middle 40 px.
                    g.CopyFromScreen(pb.PointToScreen(New Point(80, 0)), Point.Empty, bmp.Size)
                End Using
                ' Counts pixels with brightness below 0.3; more than 10 is taken as text.
                Dim dark = Enumerable.Range(0, 40 * 30).Count(Function(i) bmp.GetPixel(i Mod 40, i \ 40).GetBrightness() < 0.3)
                Assert.True(dark > 10, "no text drawn: " & dark)
            End Using
        End Using
    End Sub

    ' 9. comfunc
    <Fact>
    Public Sub Comfunc_CutsByShiftJisBytesAndFormatsBySuffix()
        ' Full-width kana are 2 bytes in Shift_JIS, so 3 bytes hold one.
        Assert.Equal("あ", comfunc.LeftB("あいう", 3))
        Assert.Equal("TL", comfunc.RightB("txtSHTL", 2))
        Assert.Equal("う", comfunc.RightB("あいう", 3))
        ' Half-width katakana is 1 byte: a plus ｱ makes 2, and adding い would make 4.
        Assert.Equal("aｱ", comfunc.LeftB("aｱい", 3))
        Assert.Equal("", comfunc.LeftB("", 2))

        Assert.Equal("1,234,567", comfunc.strFormat("SU", "1234567", 10))
        Assert.Equal("00012", comfunc.strFormat("CD", "12", 5))
        ' A negative length skips padding.
        Assert.Equal("12", comfunc.strFormat("CD", "12", -1))
        Assert.Equal("2024/01/05", comfunc.strFormat("DT", "2024/1/5", 10))
        Assert.Equal("2024/01", comfunc.strFormat("YM", "2024/1/5", 7))
        ' Non-numeric values and unknown kinds come back unchanged.
        Assert.Equal("abc", comfunc.strFormat("KN", "abc", 10))
        Assert.Equal("12", comfunc.strFormat("NM", "12", 5))
    End Sub
End Class
