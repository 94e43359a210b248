Partial Public Class POUpdtPRT
    Inherits System.Windows.Forms.Form

    Dim mlocacode_defa As String
    Dim mlocadesc_defa As String

#Region " cancel button "
    Private Sub cmdrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRev.Click
        ' Both flags are reset before InitReco so the record is reloaded in view mode.
        CurRec = Nothing : AddMode = Nothing : InitReco()
    End Sub
#End Region

#Region " Main Buttons [ Find, Next, Prev ] "
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        TabControl1.SelectedTab = TabPage1 ''set the focus on main page
        Dim FetchResult As String = ""

        FetchResult = HelpShow("vochno", Me.Name, vochtype.Text, "vochno", Val(brancode.Text), "")
        ' HelpShow returns blank when nothing is picked, and the current voucher is then kept as
        ' it is.
        If Len(Trim(FetchResult)) <> 0 Then
            vochno.Text = FetchResult
            AddMode = Nothing : InitReco()
        End If
    End Sub

    Private Sub cmdPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrev.Click
        TabControl1.SelectedTab = TabPage1 ''set the focus on main page
        Dim FetchResult As String = ""
        Dim mDt As DataTable


        ' Voucher numbers are compared as text, not as numbers, so "10" sorts before "9" and the
        ' previous voucher of "10" is "1" or "09", not "9".
        mQuery = "select max(vochno) as vochno From glmast" & sYearTag & " where brancode=" & Val(brancode.Text) & " and vochtype='" & Replace(vochtype.Text, "'", "''") & "' and "
        mQuery = mQuery & "vochno<'" & Replace(vochno.Text, "'", "''") & "' "
        ' A limit of 0 means no date filter; with 30 only vouchers dated on or after today minus
        ' 30 days are stepped through.
        If sReportLimitDays = 0 Then
        Else
            mQuery = mQuery & "and vochdate>='" & Format(Now.AddDays(-sReportLimitDays), sDtQuery) & "' "
        End If
        mDt = getdata(dsnCompType, dsnCompStr, mQuery)
        If mDt.Rows.Count <= 0 Then
        Else
            ' MAX over no matching rows still returns one row holding NULL, so reaching the first
            ' voucher leaves FetchResult blank and the screen unchanged.
            FetchResult = IIf(IsDBNull(mDt.Rows(0)("vochno")), "", mDt.Rows(0)("vochno"))
        End If

        If Len(Trim(FetchResult)) <> 0 Then
            vochno.Text = FetchResult
            AddMode = Nothing : InitReco()
        End If
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        TabControl1.SelectedTab = TabPage1 ''set the focus on main page
        Dim FetchResult As String = ""
        Dim mDt As DataTable


        mQuery = "select min(vochno) as vochno From glmast" & sYearTag & " where brancode=" & Val(brancode.Text) & " and vochtype='" & Replace(vochtype.Text, "'", "''") & "' and "
        ' MIN of numbers greater than the current one as text, so "9" is followed by "90" before
        ' "10" is ever reached.
        mQuery = mQuery & "vochno>'" & Replace(vochno.Text, "'", "''") & "' "
        If sReportLimitDays = 0 Then
        Else
            mQuery = mQuery & "and vochdate>='" & Format(Now.AddDays(-sReportLimitDays), sDtQuery) & "' "
        End If
        mDt = getdata(dsnCompType, dsnCompStr, mQuery)
        If mDt.Rows.Count <= 0 Then
        Else
            FetchResult = IIf(IsDBNull(mDt.Rows(0)("vochno")), "", mDt.Rows(0)("vochno"))
        End If

        If Len(Trim(FetchResult)) <> 0 Then
            vochno.Text = FetchResult
            AddMode = Nothing : InitReco()
        End If
    End Sub
#End Region

#Region " Total Calculations etc... "
    Private Sub cartamnt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cartamnt.TextChanged
        ' Totals are recalculated only while adding or editing; after Nothing is assigned AddMode
        ' is 0 and nothing runs.
        If AddMode >= vbNull Then
            RefrTotal()
        End If
    End Sub
#End Region

#Region " Received From / By Code "
    Private Sub h_corrcode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles h_corrcode.Click
        If AddMode >= vbNull Then
            ' A blank pick (the list closed without a choice) keeps the code already entered.
            Dim FetchCode As String = HelpShow("acctcode", Me.Name, corrcode.Text, "acctcode", Val(brancode.Text), "")
            If Len(Trim(FetchCode)) > 0 Then corrcode.Text = FetchCode
            corrcode.Focus()
        End If
    End Sub

    Private Sub corrcode_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles corrcode.KeyDown
        If AddMode >= vbNull Then
            If e.KeyCode = Keys.F2 Then
                Dim FetchCode As String = HelpShow("acctcode", Me.Name, corrcode.Text, "acctcode", Val(brancode.Text), "")
                If Len(Trim(FetchCode)) > 0 Then corrcode.Text = FetchCode
                corrcode.Focus()
            End If
        End If
    End Sub

    Private Sub corrcode_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles corrcode.LostFocus
        Dim mDt As DataTable
        If AddMode >= vbNull Then
            ' Only the name is cleared up front; address and phone keep their old values unless a
            ' matching account is found.
            prtyname.Text = ""
            If Len(Trim(corrcode.Text)) <> 0 Then
                ' Single quotes are doubled so a code containing one stays inside the SQL string
                ' literal.
                mQuery = "Select * from glaccts" & sYearTag & " where brancode=" & Val(brancode.Text) & " and acctcode='" & Replace(corrcode.Text, "'", "''") & "' "
                mDt = getdata(dsnCompType, dsnCompStr, mQuery)
                If mDt.Rows.Count >= 1 Then
                    prtyname.Text = IIf(IsDBNull(mDt.Rows(0).Item("acctdesc")), "", mDt.Rows(0).Item("acctdesc"))
                    address.Text = IIf(IsDBNull(mDt.Rows(0).Item("address")), "", mDt.Rows(0).Item("address"))
                    telno.Text = IIf(IsDBNull(mDt.Rows(0).Item("telno")), "", mDt.Rows(0).Item("telno"))
                Else
                    ' No match: a message asks for a correct code. The box is not refocused, as that
                    ' would leave it again at once and repeat the message.
                    MsgBox("Invalid Code, Please re-enter correct one!")
                End If
            End If
        End If
    End Sub
#End Region

#Region " Form Resize Code "
    Private Sub POUpdtPRT_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Resize can fire while the panels have no usable size, and any failing assignment is
        ' skipped instead of raising.
        On Error Resume Next          'NOTE: If any error comes at runtime then it will automatically skips the error line and continues from next line
        TabControl1.Width = Panel2.Width - 5
        TabControl1.Height = Panel2.Height - 5
        TabControl1.Left = 0
        TabControl1.Top = 0

        DataGridView1.Width = Panel4.Width - 10
        DataGridView1.Height = Panel4.Height - 10
        DataGridView1.Top = 0
        DataGridView1.Left = 0

        On Error GoTo 0     'This code is used to set normal error detection is occurred
    End Sub
#End Region

#Region " Add-Row, Del-Row "
    Private Sub BAdd1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BAdd1.Click
        On Error Resume Next          'NOTE: If any error comes at runtime then it will automatically skips the error line and continues from next line
        With DataGridView1
            ' The row count plus one becomes the first cell, the line number; with 3 rows the new
            ' row gets 4.
            .Rows.Add(Val(DataGridView1.Rows.Count.ToString) + 1)           'NOTE: Add Blank Row To DataGridView1 And Set LineNo Property
            .Rows(DataGridView1.Rows.Count - 1).Cells("locacode").Value = mlocacode_defa
            .Rows(DataGridView1.Rows.Count - 1).Cells("locadesc").Value = mlocadesc_defa
        End With
        On Error GoTo 0     'This code is used to set normal error detection is occurred
        DataGridView1.Focus()
    End Sub

    Private Sub BDel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BDel1.Click
        On Error Resume Next          'NOTE: If any error comes at runtime then it will automatically skips the error line and continues from next line
        ' The new row placeholder cannot be removed, and a missing current row is skipped by the
        ' error handler.
        If Not DataGridView1.CurrentRow.IsNewRow Then
            DataGridView1.Rows.Remove(DataGridView1.CurrentRow)
        End If

        On Error GoTo 0     'This code is used to set normal error detection is occurred

        ' Totals are recalculated after the removed row is gone.
        RefrTotal()
    End Sub
#End Region

End Class
