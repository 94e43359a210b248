' Handles the totals, stock and cartage side of a purchase-order entry form. RefrTotal sums the
' item grid into the total boxes and, in add mode, spreads the invoice discount and the cartage
' over the rows so that each row's itemconsprice is its net amount plus its share. The discount
' and cartage boxes call RefrTotal on each change, and ShowStock reports per-batch stock and the
' packing unit for the current item. The form-level AddMode value drives the flow: cmdCopy moves
' it to vbNull to start a new voucher, and cmdSwBranch resets it to vbEmpty. The other handlers
' look up the cartage account, switch branch, close the form and show an HTML report.
Partial Public Class POUpdtPRT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Row count of the item grid, recounted on each RefrTotal pass.
    ''' </summary>
    Dim mtranno As Integer

    Private Sub RefrTotal()
        ' Any failing line, such as a missing grid column, is skipped and the rest of the totals
        ' still run.
        On Error Resume Next
        Dim i As Integer
        Dim j As Integer
        Dim nShare As Double
        Dim nItemNetAmnt As Double
        Dim nRatio As Double
        Dim nRemain As Double
        tqty.Text = 0
        tamount.Text = 0
        tdiscamnt.Text = 0
        tstaxamnt.Text = 0
        tnetamnt.Text = 0
        nnetamnt.Text = 0
        mtranno = 0
        ' Val turns blank or non-numeric cells into 0, so such rows add nothing to the totals.
        For i = 0 To DataGridView1.Rows.Count - 1
            mtranno = mtranno + 1
            tqty.Text = Val(tqty.Text) + Val(DataGridView1.Rows(i).Cells("qty").Value)
            tamount.Text = Val(tamount.Text) + Val(DataGridView1.Rows(i).Cells("amount").Value)
            tdiscamnt.Text = Val(tdiscamnt.Text) + Val(DataGridView1.Rows(i).Cells("discamnt").Value)
            tstaxamnt.Text = Val(tstaxamnt.Text) + Val(DataGridView1.Rows(i).Cells("staxamnt").Value)
        Next
        ' Net is gross amount less line discounts plus tax; the invoice discount and cartage are
        ' applied to it in the next two lines.
        tnetamnt.Text = Val(tamount.Text) - Val(tdiscamnt.Text) + Val(tstaxamnt.Text)
        gnetamnt.Text = Val(tnetamnt.Text) - Val(invdisca.Text)

        nnetamnt.Text = Val(gnetamnt.Text) + Val(cartamnt.Text)

        ' The allocation runs only in add mode; otherwise only the total boxes are refreshed.
        If AddMode >= vbNull Then
            ' A non-zero percentage overrides any discount amount typed in. Assigning
            ' invdisca.Text raises invdisca_TextChanged, which runs RefrTotal again while in add
            ' mode.
            If Val(invdiscp.Text) <> 0 Then
                If Val(tnetamnt.Text) <> 0 Then
                    invdisca.Text = Math.Round(Val(tnetamnt.Text) * calcDiv(Val(invdiscp.Text), 100), 2)
                Else
                    invdisca.Text = 0
                End If
            End If

            ' Recomputed because invdisca may have just changed, which alters the grand and final
            ' net.
            tnetamnt.Text = Val(tamount.Text) - Val(tdiscamnt.Text) + Val(tstaxamnt.Text)
            gnetamnt.Text = Val(tnetamnt.Text) - Val(invdisca.Text)
            nnetamnt.Text = Val(gnetamnt.Text) + Val(cartamnt.Text)

            ' othramnt is cleared first because the cartage pass below adds to it rather than
            ' overwriting it.
            For i = 0 To DataGridView1.Rows.Count - 1
                DataGridView1.Rows(i).Cells("othramnt").Value = 0
            Next

            If Val(invdisca.Text) <> 0 Then

                ' nRemain tracks how much discount is still unassigned so the last row can absorb
                ' the rounding.
                nRemain = Val(invdisca.Text)
                nRatio = calcDiv(Val(invdisca.Text), Val(tamount.Text))

                For j = 0 To DataGridView1.Rows.Count - 1
                    ' Each share is rounded to 2 places, and the last row takes whatever remains.
                    ' If the ratio comes out as 10/300 on three rows of 100, the first two get
                    ' 3.33 each and the last gets 10 - 6.66 = 3.34, so the shares add up to
                    ' exactly 10.
                    nShare = Math.Round(nRatio * Val(DataGridView1.Rows(j).Cells("amount").Value), 2)

                    If j = DataGridView1.Rows.Count - 1 Then
                        nShare = nRemain
                    End If

                    ' Discount is stored as a negative so it lowers the row's net cost.
                    DataGridView1.Rows(j).Cells("othramnt").Value = nShare * (-1)
                    nRemain = nRemain - nShare
                Next
            End If

            If Val(cartamnt.Text) <> 0 Then

                nRemain = Val(cartamnt.Text)
                ' Cartage is spread by the same ratio and remainder scheme as the discount, but as
                ' a positive amount.
                nRatio = calcDiv(Val(cartamnt.Text), Val(tamount.Text))

                For j = 0 To DataGridView1.Rows.Count - 1
                    nShare = Math.Round((nRatio * Val(DataGridView1.Rows(j).Cells("amount").Value)), 2)
                    If j = DataGridView1.Rows.Count - 1 Then
                        nShare = nRemain
                    End If
                    ' The cartage share is added on top of the discount share already stored in
                    ' othramnt.
                    DataGridView1.Rows(j).Cells("othramnt").Value = Val(DataGridView1.Rows(j).Cells("othramnt").Value) + nShare
                    nRemain = nRemain - nShare
                Next
            End If

            For j = 0 To DataGridView1.Rows.Count - 1
                ' itemconsprice is the row's net amount after its share of the invoice discount
                ' and cartage.
                nItemNetAmnt = Val(DataGridView1.Rows(j).Cells("netamnt").Value) + Val(DataGridView1.Rows(j).Cells("othramnt").Value)
                DataGridView1.Rows(j).Cells("itemconsprice").Value = nItemNetAmnt
            Next
        End If
        On Error GoTo 0
    End Sub

    Private Sub cartamnt_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Recomputes the totals only in add mode.
        If AddMode >= vbNull Then
            RefrTotal()
        End If
    End Sub

    Private Sub ExitToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem2.Click
        Me.Close()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ShowStock()
        Dim i As Integer
        Dim mTable As DataTable
        Dim cTable As DataTable
        ' Stock per batch is the inward costqty less the consumed qty, taken from two year-tagged
        ' tables joined by UNION ALL and then summed per batch key.
        mQuery = "select dt.itembatchno,dt.mrprate,dt.expdate,dt.batchid,dt.sysbatchid,sum(ifnull(dt.Stock,0)) as Stock,x.costrate from ("
        mQuery = mQuery & "select a.itembatchno,a.mrprate,a.expdate,a.batchid,a.sysbatchid,sum(ifnull(a.costqty,0)) as Stock "
        mQuery = mQuery & "from ictraninw" & sYearTag & " a "
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.itemcode=" & Val(itemcode.Text) & " "
        mQuery = mQuery & "group by a.itembatchno,a.mrprate,a.expdate,a.batchid,a.sysbatchid "
        mQuery = mQuery & "union all "
        mQuery = mQuery & "select a.itembatchno,a.mrprate,a.expdate,a.batchid,a.sysbatchid,sum(ifnull(a.qty,0)*-1) as Stock "
        mQuery = mQuery & "from ictrancns" & sYearTag & " a "
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.itemcode=" & Val(itemcode.Text) & " "
        mQuery = mQuery & "group by a.itembatchno,a.mrprate,a.expdate,a.batchid,a.sysbatchid "
        mQuery = mQuery & ") dt "
        ' Cost rate is the highest non-cancelled inward cost for each sysbatchid. The left join
        ' keeps batches that have no match, with a null cost.
        mQuery = mQuery & "left join (select sysbatchid,max(costrate) as costrate from ictraninw" & sYearTag & " where (iscancel is null or iscancel<=0) group by sysbatchid) x on x.sysbatchid=dt.sysbatchid "
        mQuery = mQuery & "group by dt.itembatchno,dt.mrprate,dt.expdate,dt.batchid,dt.sysbatchid,x.costrate "
        ' Ordered by expiry date newest first, then by batch number, MRP, batchid and sysbatchid.
        mQuery = mQuery & "order by 3 desc,1,2,4,5 "
        mTable = getdata(dsnCompType, dsnCompStr, mQuery)
        GridStock.DataSource = mTable
        GridStock.Refresh()
        With GridStock
            .Columns("Stock").Width = 100
        End With
        stockqty.Text = 0
        ' The stock total skips null Stock values.
        For i = 0 To mTable.Rows.Count - 1
            If IsDBNull(mTable.Rows(i)("Stock")) Then
            Else
                stockqty.Text = CDbl(stockqty.Text) + Val(mTable.Rows(i)("Stock"))
            End If
        Next
        mQuery = "Select a.* "
        mQuery = mQuery & "from icitems" & sYearTag & " a "
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) "
        mQuery = mQuery & "and (a.inactive is null or a.inactive<=0) "
        mQuery = mQuery & "and a.itemcode=" & Val(itemcode.Text) & " "
        cTable = getdata(dsnCompType, dsnCompStr, mQuery)
        ' If there is no active, non-cancelled item row, pkngunit keeps its previous text.
        If cTable.Rows.Count <= 0 Then
            Exit Sub
        End If
        If IsDBNull(cTable.Rows(0)("itemcode")) Then
            Exit Sub
        End If
        On Error Resume Next
        If IsDBNull(cTable.Rows(0)("pkngunit")) Then
        Else
            pkngunit.Text = Trim(cTable.Rows(0)("pkngunit"))
        End If
        On Error GoTo 0
    End Sub

    Private Sub cmdSwBranch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSwBranch.Click
        ' Branch switching is allowed only when no record is being added.
        If AddMode <= vbEmpty Then
            Dim brcd As String
            brcd = ""
            brcd = HelpShow("brancode", Me.Name, brancode.Text, "brancode", Val(brancode.Text), "")
            ' A blank return from the picker leaves the branch unchanged.
            If Len(Trim(brcd)) > 0 Then
                brancode.Text = brcd
                Dim xbranches As DataTable
                Dim xbranname As String
                Dim xbranchcode As Integer
                xbranchcode = Val(brancode.Text)
                xbranname = ""
                xbranches = GetADBranches(brancode.Text)
                If xbranches.Rows.Count > 0 Then
                    If IsDBNull(xbranches.Rows(0)("brandesc")) Then
                    Else
                        xbranname = Trim(xbranches.Rows(0)("brandesc"))
                    End If
                End If
                ' The button caption shows the branch code and description, or just the code and a
                ' dash if no description is found.
                cmdSwBranch.Text = CStr(xbranchcode) & " - " & xbranname
                ' The mode and current record are reset before InitReco so the form reloads for
                ' the new branch.
                AddMode = vbEmpty
                CurRec = vbEmpty
                InitReco()
            End If
        End If
    End Sub

    Private Sub invdiscp_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles invdiscp.TextChanged
        If AddMode >= vbNull Then
            RefrTotal()
        End If
    End Sub

    Private Sub invdisca_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles invdisca.TextChanged
        If AddMode >= vbNull Then
            RefrTotal()
        End If
    End Sub

    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        Me.TabControl1.SelectedTab = TabPage1
        ' If already in add mode, the voucher number, date and mode are left as they are, and only
        ' ActiForm runs.
        If AddMode = vbEmpty Then 'hndl_add mode
            vochno.Text = "**NEW**"
            CurRec = vbEmpty
            vochdate.Value = Now
            AddMode = vbNull
        End If
        ActiForm()
    End Sub

    Private Sub h_cartcode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles h_cartcode.Click
        If AddMode >= vbNull Then
            ' A blank pick (the list closed without a choice) keeps the code already entered.
            Dim FetchCode As String = HelpShow("acctcode", Me.Name, cartcode.Text, "acctcode", brancode.Text, "")
            If Len(Trim(FetchCode)) > 0 Then cartcode.Text = FetchCode
            ' Focus returns to the code box, so leaving it afterwards runs the validation in
            ' cartcode_LostFocus.
            cartcode.Focus()
        End If
    End Sub

    Private Sub cartcode_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cartcode.KeyDown
        ' Outside add mode the F2 lookup does nothing.
        If AddMode < vbNull Then
            Exit Sub
        End If

        If e.KeyCode = Keys.F2 Then
            Dim FetchCode As String = HelpShow("acctcode", Me.Name, cartcode.Text, "acctcode", brancode.Text, "")
            If Len(Trim(FetchCode)) > 0 Then cartcode.Text = FetchCode
            cartcode.Focus()
        End If
    End Sub

    Private Sub cartcode_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cartcode.LostFocus
        cartdesc.Text = ""
        If Len(Trim(cartcode.Text)) <> 0 Then
            Dim mTable As DataTable
            ' Single quotes in the code are doubled so they stay inside the SQL string literal.
            mQuery = "Select * from glaccts" & sYearTag & " where brancode=" & Val(brancode.Text) & " and acctcode='" & cartcode.Text.Replace("'", "''") & "' "
            mTable = getdata(dsnCompType, dsnCompStr, mQuery)
            ' If no account matches in this branch, the description stays blank and, while adding,
            ' a message asks for a correct code (the box is not refocused: that would leave it
            ' again at once and repeat the message).
            If mTable.Rows.Count >= 1 Then
                ' A null account description is shown as blank.
                cartdesc.Text = IIf(IsDBNull(mTable.Rows(0)("acctdesc")) = True, "", mTable.Rows(0)("acctdesc"))
            ElseIf AddMode >= vbNull Then
                MsgBox("Invalid Code, Please re-enter correct one!")
            End If
        End If
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        Me.TabControl1.SelectedTab = TabPage1
        ' The busy cursor is shown only while the HTML is being built.
        Me.Cursor = Cursors.AppStarting
        Dim RptForm As ShowHTMLRpt
        Dim reportHtml As String = ""
        reportHtml = ConvertToHtmlFile_with_Images()
        Me.Cursor = Cursors.Default
        RptForm = New ShowHTMLRpt
        With RptForm
            .WebBrowser1.DocumentText = reportHtml
            ' The report is shown modally, and the viewer form is disposed once it closes.
            .ShowDialog()
            .Dispose()
        End With
    End Sub

End Class
