' Validates and recalculates the current row of DataGridView1, choosing what to do from the
' upper-cased name of the current column. Location and item code columns are checked against the
' icloca and icitems tables named with sYearTag. The lookup from HelpShow opens on the help key,
' in the H_ columns, or when "?" is typed, and any found description, unit, expiry and tax rate is
' copied into the row. Quantity, rate, discount and tax edits feed a fixed chain (amount,
' discamnt, staxamnt, netamnt, itemconsprice) in which each step reads the cell written just
' before it. The code branches copy the row's codes into the locacode, itemcode and itemdesc text
' boxes before calling ShowStock, H_EXPDATE opens a date picker, and RefrTotal runs last unless a
' negative quantity or rate ends the call early.
Partial Public Class POUpdtPRT
    Inherits System.Windows.Forms.Form

#Region "DataGrid"

    ''' <summary>
    ''' Works on the grid's CurrentRow and CurrentCell. M_RowIndex is only compared with the last
    ''' row index to decide whether some blank-code warnings apply. MIs_HelpKey opens the lookup for
    ''' the current code column first. MIsEdit decides whether an ITEMCODE entry is looked up again;
    ''' it is passed ByVal, so setting it inside this method never reaches the caller.
    ''' </summary>
    Private Sub Datagridupdate1(ByVal M_RowIndex As Double, ByVal MIs_HelpKey As Boolean, ByVal MIsEdit As Boolean)
        ' Nothing happens unless AddMode is at least vbNull, the grid is editable and it holds a
        ' row. Every later step reads CurrentCell and CurrentRow, so a current cell must exist.
        If AddMode >= vbNull And Not DataGridView1.ReadOnly And DataGridView1.RowCount > 0 Then
            txtMessage.Text = " "
            ' The help key fills the code cell from HelpShow, passing the branch number taken from
            ' brancode. The column checks below then run on the returned value within this same
            ' call.
            If MIs_HelpKey = True Then
                With DataGridView1
                    If UCase(.Columns.Item(.CurrentCell.ColumnIndex).Name) = "ACCTCODE" Then
                        .CurrentRow.Cells("acctcode").Value = HelpShow("acctcode", Me.Name, "", "acctcode", CInt(Val(brancode.Text)), "")
                    ElseIf UCase(DataGridView1.Columns.Item(.CurrentCell.ColumnIndex).Name) = "LOCACODE" Then
                        .CurrentRow.Cells("locacode").Value = HelpShow("locacode", Me.Name, "", "locacode", CInt(Val(brancode.Text)), "")
                    ElseIf UCase(DataGridView1.Columns.Item(.CurrentCell.ColumnIndex).Name) = "ITEMCODE" Then
                        .CurrentRow.Cells("itemcode").Value = HelpShow("itemcode", Me.Name, "", "itemcode", CInt(Val(brancode.Text)), "")
                    End If
                    ' Puts focus back on the grid once the lookup has returned.
                    .Focus()
                End With
            End If
            With DataGridView1
                ' Only the current column's name decides which branch runs. Names are compared
                ' upper-cased, so the grid's column names may use any case.
                If UCase(DataGridView1.Columns.Item(.CurrentCell.ColumnIndex).Name) = "LOCACODE" Then 'to accept only valid ones on datagrid
                    ' A lone "?" typed in the cell opens the location lookup, and the chosen code
                    ' is validated instead of the question mark.
                    If .CurrentRow.Cells("locacode").Value = "?" Then
                        .CurrentRow.Cells("locacode").Value = HelpShow("locacode", Me.Name, "", "locacode", CInt(Val(brancode.Text)), "")
                    End If
                    ' Looks up the location in icloca plus sYearTag, keeping only rows for this
                    ' branch whose iscancel and inactive are null or not above 0. Val turns the
                    ' cell text into a number, so text with no leading digits searches for
                    ' location 0.
                    mQuery = "Select * from icloca" & sYearTag & " "
                    mQuery = mQuery & "where (iscancel is null or iscancel<=0) and brancode=" & Val(brancode.Text) & "" & " "
                    mQuery = mQuery & "and (inactive is null or inactive<=0) "
                    mQuery = mQuery & "and locacode=" & Val(.CurrentRow.Cells("locacode").Value) & " "
                    ' msdatatable is a form field, so this result replaces whatever an earlier
                    ' call left in it.
                    msdatatable = getdata(dsnCompType, dsnCompStr, mQuery)
                    txtMessage.Text = " "
                    If msdatatable.Rows.Count > 0 Then
                        ' A found row with a null locacode counts as invalid. The warning is
                        ' suppressed for a blank cell and for the grid's last row, where
                        ' M_RowIndex equals Rows.Count - 1.
                        If IsDBNull(msdatatable.Rows(0).Item("locacode")) Then
                            If Len(Trim(.CurrentRow.Cells("locacode").Value)) > 0 And M_RowIndex <> .Rows.Count - 1 Then
                                txtMessage.Text = "Invalid Code, please enter a valid one!"
                                .CurrentCell.Selected = True
                                Beep()
                            End If
                        Else
                            ' Copies the description, writing an empty string when the stored one
                            ' is null.
                            .CurrentRow.Cells("locadesc").Value = IIf(IsDBNull(msdatatable.Rows(0).Item("locadesc")), "", msdatatable.Rows(0).Item("locadesc"))
                        End If
                    Else
                        ' No matching row: the warning appears only if something non-blank was
                        ' typed, so clearing the cell gives no message. Here the last-row
                        ' exception does not apply.
                        If Len(Trim(.CurrentRow.Cells("locacode").Value)) > 0 Then
                            txtMessage.Text = "Invalid Code, please enter a valid one!"
                            .CurrentCell.Selected = True
                            Beep()
                        End If
                    End If
                    ' Keeps this row's location as the default. The code is read from column
                    ' position 1 rather than by name, so this depends on the grid's column order.
                    mlocacode_defa = DataGridView1.Item(1, .CurrentCell.RowIndex).Value
                    mlocadesc_defa = .CurrentRow.Cells("locadesc").Value
                    ' The text boxes are filled before ShowStock is called, so they already show
                    ' this row's location and item when it runs.
                    locacode.Text = .CurrentRow.Cells("locacode").Value
                    itemcode.Text = .CurrentRow.Cells("itemcode").Value
                    itemdesc.Text = .CurrentRow.Cells("itemdesc").Value
                    ShowStock()
                ElseIf UCase(DataGridView1.Columns.Item(.CurrentCell.ColumnIndex).Name) = "H_LOCACODE" Then 'to accept only valid ones on datagrid
                    .CurrentRow.Cells("locacode").Value = HelpShow("locacode", Me.Name, "", "locacode", CInt(Val(brancode.Text)), "")
                    mQuery = "Select * from icloca" & sYearTag & " "
                    mQuery = mQuery & "where (iscancel is null or iscancel<=0) and brancode=" & Val(brancode.Text) & "" & " "
                    mQuery = mQuery & "and (inactive is null or inactive<=0) "
                    mQuery = mQuery & "and locacode=" & Val(.CurrentRow.Cells("locacode").Value) & " "
                    msdatatable2 = getdata(dsnCompType, dsnCompStr, mQuery)
                    txtMessage.Text = " "
                    If msdatatable2.Rows.Count > 0 Then
                        If IsDBNull(msdatatable2.Rows(0).Item("locacode")) Then
                            If Len(Trim(.CurrentRow.Cells("locacode").Value)) > 0 And M_RowIndex <> .Rows.Count - 1 Then
                                txtMessage.Text = "Invalid Code, please enter a valid one!"
                                .CurrentCell.Selected = True
                                Beep()
                            End If
                        Else
                            .CurrentRow.Cells("locadesc").Value = IIf(IsDBNull(msdatatable2.Rows(0).Item("locadesc")), "", msdatatable2.Rows(0).Item("locadesc"))
                        End If
                    Else
                        If Len(Trim(.CurrentRow.Cells("locacode").Value)) > 0 Then
                            txtMessage.Text = "Invalid Code, please enter a valid one!"
                            .CurrentCell.Selected = True
                            Beep()
                        End If
                    End If
                    mlocacode_defa = DataGridView1.Item(1, .CurrentCell.RowIndex).Value
                    mlocadesc_defa = .CurrentRow.Cells("locadesc").Value
                    locacode.Text = .CurrentRow.Cells("locacode").Value
                    itemcode.Text = .CurrentRow.Cells("itemcode").Value
                    itemdesc.Text = .CurrentRow.Cells("itemdesc").Value
                    ShowStock()
                Else
                    ' Item code branch: the row is looked up only when asked to, but its amounts
                    ' are always recomputed afterwards.
                    If UCase(DataGridView1.Columns.Item(.CurrentCell.ColumnIndex).Name) = "ITEMCODE" Then 'to accept only valid ones on datagrid
                        ' A "?" opens the item lookup and forces MIsEdit on, so the newly chosen
                        ' code is always looked up.
                        If .CurrentRow.Cells("itemcode").Value = "?" Then
                            .CurrentRow.Cells("itemcode").Value = HelpShow("itemcode", Me.Name, "", "itemcode", CInt(Val(brancode.Text)), "")
                            MIsEdit = True
                        End If
                        ' Without MIsEdit the item table is not read, and the row keeps its
                        ' current description, unit, expiry and tax rate.
                        If MIsEdit = True Then
                            mQuery = "Select a.* "
                            mQuery = mQuery & "from icitems" & sYearTag & " a "
                            mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) "
                            mQuery = mQuery & "and (a.inactive is null or a.inactive<=0) "
                            mQuery = mQuery & "and a.itemcode=" & Val(.CurrentRow.Cells("itemcode").Value) & " "
                            msdatatable4 = getdata(dsnCompType, dsnCompStr, mQuery)
                            txtMessage.Text = " "
                            ' Blanks the description before the lookup, so an unknown code leaves
                            ' a blank description rather than the previous item's.
                            .CurrentRow.Cells("itemdesc").Value = " "
                            If msdatatable4.Rows.Count > 0 Then
                                ' Same rule as for locations: a null code in a found row is warned
                                ' about only when the cell is non-blank and the row is not the
                                ' last.
                                If IsDBNull(msdatatable4.Rows(0).Item("itemcode")) Then
                                    If Len(Trim(.CurrentRow.Cells("itemcode").Value)) > 0 And M_RowIndex <> .Rows.Count - 1 Then
                                        txtMessage.Text = "Invalid Code, please enter a valid one!"
                                        .CurrentCell.Selected = True
                                        Beep()
                                    End If
                                Else
                                    .CurrentRow.Cells("itemdesc").Value = IIf(IsDBNull(msdatatable4.Rows(0).Item("ItemDesc")), "", msdatatable4.Rows(0).Item("ItemDesc"))
                                    ' Unit, expiry and tax rate are copied only when not null, so
                                    ' a null field keeps whatever value the row already had.
                                    If IsDBNull(msdatatable4.Rows(0).Item("pkngunit")) = False Then
                                        .CurrentRow.Cells("pkngunit").Value = Trim(msdatatable4.Rows(0).Item("pkngunit"))
                                    End If
                                    If IsDBNull(msdatatable4.Rows(0).Item("itemexpiry")) = False Then
                                        .CurrentRow.Cells("itemexpiry").Value = Trim(msdatatable4.Rows(0).Item("itemexpiry"))
                                    End If
                                    If IsDBNull(msdatatable4.Rows(0).Item("staxpct")) = False Then
                                        .CurrentRow.Cells("staxpct").Value = Val(msdatatable4.Rows(0).Item("staxpct"))
                                    End If
                                    ' Errors raised while filling the pkngunit text box are
                                    ' ignored, and On Error GoTo 0 restores normal error handling
                                    ' right after.
                                    On Error Resume Next
                                    If IsDBNull(msdatatable4.Rows(0).Item("pkngunit")) = False Then
                                        pkngunit.Text = Trim(msdatatable4.Rows(0).Item("pkngunit"))
                                    End If
                                    On Error GoTo 0
                                End If
                            Else
                                ' Unknown item code: warned only when the cell is non-blank, on
                                ' any row.
                                If Len(Trim(.CurrentRow.Cells("itemcode").Value)) > 0 Then
                                    txtMessage.Text = "Invalid Code, please enter a valid one!"
                                    .CurrentCell.Selected = True
                                    Beep()
                                End If
                            End If
                        End If
                        ' Recomputes the whole chain from qty and rate. Example, assuming calcDiv
                        ' and Calc_Divide return the plain quotient: qty 4 and rate 25 give amount
                        ' 100. A discpct of 7.5 gives 7.5, which rounds to 8. A staxpct of 12
                        ' taxes 92, giving 11.04. netamnt is then 100 - 8 + 11.04 = 103.04, and an
                        ' othramnt of 5 makes itemconsprice 108.04.
                        .CurrentRow.Cells("amount").Value = Math.Round(Val(.CurrentRow.Cells("qty").Value) * Val(.CurrentRow.Cells("rate").Value), 2)
                        ' The discount is rounded to a whole number while the other amounts keep
                        ' two decimals. Math.Round rounds halves to even, so 7.5 becomes 8 and 6.5
                        ' becomes 6.
                        .CurrentRow.Cells("discamnt").Value = Math.Round(Val(.CurrentRow.Cells("amount").Value) * calcDiv(Val(.CurrentRow.Cells("discpct").Value), 100), 0)
                        ' Tax is charged on the amount after discount, so discamnt must be written
                        ' before this line reads it.
                        .CurrentRow.Cells("staxamnt").Value = Math.Round(((Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value)) * Calc_Divide(Val(.CurrentRow.Cells("staxpct").Value), 100)), 2)

                        .CurrentRow.Cells("netamnt").Value = Math.Round(Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value) + Val(.CurrentRow.Cells("staxamnt").Value), 2)
                        .CurrentRow.Cells("itemconsprice").Value = Math.Round(Val(.CurrentRow.Cells("netamnt").Value) + Val(.CurrentRow.Cells("othramnt").Value), 2)
                        locacode.Text = .CurrentRow.Cells("locacode").Value
                        itemcode.Text = .CurrentRow.Cells("itemcode").Value
                        itemdesc.Text = .CurrentRow.Cells("itemdesc").Value
                        ShowStock()
                    ElseIf UCase(DataGridView1.Columns.Item(.CurrentCell.ColumnIndex).Name) = "H_ITEMCODE" Then
                        .CurrentRow.Cells("itemcode").Value = HelpShow("itemcode", Me.Name, "", "itemcode", CInt(Val(brancode.Text)), "")
                        MIsEdit = True
                        If MIsEdit = True Then
                            mQuery = "Select a.* "
                            mQuery = mQuery & "from icitems" & sYearTag & " a "
                            mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) "
                            mQuery = mQuery & "and (a.inactive is null or a.inactive<=0) "
                            mQuery = mQuery & "and a.itemcode=" & Val(.CurrentRow.Cells("itemcode").Value) & " "
                            msdatatable3 = getdata(dsnCompType, dsnCompStr, mQuery)
                            txtMessage.Text = " "
                            .CurrentRow.Cells("itemdesc").Value = " "
                            If msdatatable3.Rows.Count > 0 Then
                                If IsDBNull(msdatatable3.Rows(0).Item("itemcode")) Then
                                    If Len(Trim(.CurrentRow.Cells("itemcode").Value)) > 0 And M_RowIndex <> .Rows.Count - 1 Then
                                        txtMessage.Text = "Invalid Code, please enter a valid one!"
                                        .CurrentCell.Selected = True
                                        Beep()
                                    End If
                                Else
                                    .CurrentRow.Cells("itemdesc").Value = IIf(IsDBNull(msdatatable3.Rows(0).Item("ItemDesc")), "", msdatatable3.Rows(0).Item("ItemDesc"))
                                    If IsDBNull(msdatatable3.Rows(0).Item("pkngunit")) = False Then
                                        .CurrentRow.Cells("pkngunit").Value = Trim(msdatatable3.Rows(0).Item("pkngunit"))
                                    End If
                                    If IsDBNull(msdatatable3.Rows(0).Item("itemexpiry")) = False Then
                                        .CurrentRow.Cells("itemexpiry").Value = Trim(msdatatable3.Rows(0).Item("itemexpiry"))
                                    End If
                                    If IsDBNull(msdatatable3.Rows(0).Item("staxpct")) = False Then
                                        .CurrentRow.Cells("staxpct").Value = Val(msdatatable3.Rows(0).Item("staxpct"))
                                    End If
                                    On Error Resume Next
                                    If IsDBNull(msdatatable3.Rows(0).Item("pkngunit")) = False Then
                                        pkngunit.Text = Trim(msdatatable3.Rows(0).Item("pkngunit"))
                                    End If
                                    On Error GoTo 0
                                End If
                            Else
                                If Len(Trim(.CurrentRow.Cells("itemcode").Value)) > 0 Then
                                    txtMessage.Text = "Invalid Code, please enter a valid one!"
                                    .CurrentCell.Selected = True
                                    Beep()
                                End If
                            End If
                        End If
                        .CurrentRow.Cells("amount").Value = Math.Round(Val(.CurrentRow.Cells("qty").Value) * Val(.CurrentRow.Cells("rate").Value), 2)
                        .CurrentRow.Cells("discamnt").Value = Math.Round(Val(.CurrentRow.Cells("amount").Value) * calcDiv(Val(.CurrentRow.Cells("discpct").Value), 100), 0)
                        .CurrentRow.Cells("staxamnt").Value = Math.Round(((Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value)) * Calc_Divide(Val(.CurrentRow.Cells("staxpct").Value), 100)), 2)
                        .CurrentRow.Cells("netamnt").Value = Math.Round(Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value) + Val(.CurrentRow.Cells("staxamnt").Value), 2)
                        .CurrentRow.Cells("itemconsprice").Value = Math.Round(Val(.CurrentRow.Cells("netamnt").Value) + Val(.CurrentRow.Cells("othramnt").Value), 2)
                        locacode.Text = .CurrentRow.Cells("locacode").Value
                        itemcode.Text = .CurrentRow.Cells("itemcode").Value
                        itemdesc.Text = .CurrentRow.Cells("itemdesc").Value
                        ShowStock()
                    Else
                        ' H_EXPDATE: the stored expiry is handled as yyyyMMdd text. Before the
                        ' picker opens, it is copied into the shared sPickDate as yyyy-MM-dd, or
                        ' today's date is used when the cell is null or blank.
                        If UCase(DataGridView1.Columns.Item(.CurrentCell.ColumnIndex).Name) = "H_EXPDATE" Then
                            ' IsPickDate is cleared first, so the cell changes only if IsPickDate
                            ' is True once the dialog has closed.
                            IsPickDate = False
                            If IsDBNull(.CurrentRow.Cells("expdate").Value) Then
                                sPickDate = Format(Now, "yyyy-MM-dd")
                            Else
                                If Len(Trim(.CurrentRow.Cells("expdate").Value)) > 0 Then
                                    sPickDate = .CurrentRow.Cells("expdate").Value
                                    ' Characters 1-4, 5-6 and 7-8 of the stored text become year,
                                    ' month and day, so a yyyyMMdd value becomes yyyy-MM-dd.
                                    sPickDate = Mid(sPickDate, 1, 4) & "-" & Mid(sPickDate, 5, 2) & "-" & Mid(sPickDate, 7, 2)
                                Else
                                    sPickDate = Format(Now, "yyyy-MM-dd")
                                End If
                            End If
                            ' ShowDialog blocks until the picker closes. This code then reads the
                            ' result from the shared sPickDate and IsPickDate.
                            Dim MDateSelector As New ADPickDate
                            With MDateSelector
                                .ShowDialog()
                            End With
                            If IsPickDate = True Then
                                If Len(Trim(sPickDate)) > 0 Then
                                    ' A value containing - or / is read as day, month, year. Once
                                    ' the separators are removed, characters 5-8, 3-4 and 1-2 are
                                    ' joined, so dd/MM/yyyy becomes yyyyMMdd. A value without
                                    ' separators is stored as it is.
                                    If sPickDate.Contains("-") Or sPickDate.Contains("/") Then
                                        sPickDate = Replace(sPickDate, "-", "")
                                        sPickDate = Replace(sPickDate, "/", "")
                                        sPickDate = Mid(sPickDate, 5, 4) & Mid(sPickDate, 3, 2) & Mid(sPickDate, 1, 2)
                                    End If
                                    .CurrentRow.Cells("expdate").Value = sPickDate
                                End If
                            End If
                        Else
                            If UCase(DataGridView1.Columns.Item(.CurrentCell.ColumnIndex).Name) = "QTY" Then 'checker to avoid negative values 0n qty
                                ' A negative quantity sets mErrMessage, not txtMessage, and leaves
                                ' the sub at once. No amounts are recomputed and RefrTotal is
                                ' skipped.
                                If Val(.CurrentRow.Cells("qty").Value) < 0 Then
                                    mErrMessage = "Negative Quantity is not allowed!"
                                    .CurrentCell.Selected = True
                                    Beep()
                                    Exit Sub
                                End If
                                ' Same full chain as in the item branches, starting with amount
                                ' from qty times rate.
                                .CurrentRow.Cells("amount").Value = Math.Round(Val(.CurrentRow.Cells("qty").Value) * Val(.CurrentRow.Cells("rate").Value), 2)
                                .CurrentRow.Cells("discamnt").Value = Math.Round(Val(.CurrentRow.Cells("amount").Value) * calcDiv(Val(.CurrentRow.Cells("discpct").Value), 100), 0)
                                .CurrentRow.Cells("staxamnt").Value = Math.Round(((Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value)) * Calc_Divide(Val(.CurrentRow.Cells("staxpct").Value), 100)), 2)
                                .CurrentRow.Cells("netamnt").Value = Math.Round(Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value) + Val(.CurrentRow.Cells("staxamnt").Value), 2)
                                .CurrentRow.Cells("itemconsprice").Value = Math.Round(Val(.CurrentRow.Cells("netamnt").Value) + Val(.CurrentRow.Cells("othramnt").Value), 2)
                            ElseIf DataGridView1.Columns.Item(.CurrentCell.ColumnIndex).Name.ToUpper = "RATE" Then
                                ' Rate follows the same rule as quantity: a negative value stops
                                ' here with mErrMessage set and the row unchanged.
                                If Val(.CurrentRow.Cells("rate").Value) < 0 Then
                                    mErrMessage = "Negative Rate is not allowed!"
                                    .CurrentCell.Selected = True
                                    Beep()
                                    Exit Sub
                                End If
                                .CurrentRow.Cells("amount").Value = Math.Round(Val(.CurrentRow.Cells("qty").Value) * Val(.CurrentRow.Cells("rate").Value), 2)
                                .CurrentRow.Cells("discamnt").Value = Math.Round(Val(.CurrentRow.Cells("amount").Value) * calcDiv(Val(.CurrentRow.Cells("discpct").Value), 100), 0)
                                .CurrentRow.Cells("staxamnt").Value = Math.Round(((Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value)) * Calc_Divide(Val(.CurrentRow.Cells("staxpct").Value), 100)), 2)
                                .CurrentRow.Cells("netamnt").Value = Math.Round(Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value) + Val(.CurrentRow.Cells("staxamnt").Value), 2)
                                .CurrentRow.Cells("itemconsprice").Value = Math.Round(Val(.CurrentRow.Cells("netamnt").Value) + Val(.CurrentRow.Cells("othramnt").Value), 2)
                            ElseIf DataGridView1.Columns.Item(.CurrentCell.ColumnIndex).Name.ToUpper = "AMOUNT" Then
                                ' A hand-edited amount is kept as typed, and only the steps after
                                ' it are recomputed. Each later column below likewise starts the
                                ' chain one step further on, so the value just typed is never
                                ' overwritten.
                                .CurrentRow.Cells("discamnt").Value = Math.Round(Val(.CurrentRow.Cells("amount").Value) * calcDiv(Val(.CurrentRow.Cells("discpct").Value), 100), 0)
                                .CurrentRow.Cells("staxamnt").Value = Math.Round(((Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value)) * Calc_Divide(Val(.CurrentRow.Cells("staxpct").Value), 100)), 2)
                                .CurrentRow.Cells("netamnt").Value = Math.Round(Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value) + Val(.CurrentRow.Cells("staxamnt").Value), 2)
                                .CurrentRow.Cells("itemconsprice").Value = Math.Round(Val(.CurrentRow.Cells("netamnt").Value) + Val(.CurrentRow.Cells("othramnt").Value), 2)
                            ElseIf DataGridView1.Columns.Item(.CurrentCell.ColumnIndex).Name.ToUpper = "DISCPCT" Then
                                ' A new discount percent recomputes discamnt from the current
                                ' amount, then tax, net and price.
                                .CurrentRow.Cells("discamnt").Value = Math.Round(Val(.CurrentRow.Cells("amount").Value) * calcDiv(Val(.CurrentRow.Cells("discpct").Value), 100), 0)
                                .CurrentRow.Cells("staxamnt").Value = Math.Round(((Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value)) * Calc_Divide(Val(.CurrentRow.Cells("staxpct").Value), 100)), 2)
                                .CurrentRow.Cells("netamnt").Value = Math.Round(Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value) + Val(.CurrentRow.Cells("staxamnt").Value), 2)
                                .CurrentRow.Cells("itemconsprice").Value = Math.Round(Val(.CurrentRow.Cells("netamnt").Value) + Val(.CurrentRow.Cells("othramnt").Value), 2)
                            ElseIf DataGridView1.Columns.Item(.CurrentCell.ColumnIndex).Name.ToUpper = "DISCAMNT" Then
                                ' Keeps the typed discount even if it differs from discpct, and
                                ' recomputes tax, net and price from it.
                                .CurrentRow.Cells("staxamnt").Value = Math.Round(((Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value)) * Calc_Divide(Val(.CurrentRow.Cells("staxpct").Value), 100)), 2)
                                .CurrentRow.Cells("netamnt").Value = Math.Round(Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value) + Val(.CurrentRow.Cells("staxamnt").Value), 2)
                                .CurrentRow.Cells("itemconsprice").Value = Math.Round(Val(.CurrentRow.Cells("netamnt").Value) + Val(.CurrentRow.Cells("othramnt").Value), 2)
                            ElseIf DataGridView1.Columns.Item(.CurrentCell.ColumnIndex).Name.ToUpper = "STAXPCT" Then
                                ' A new tax percent recomputes the tax on amount minus discamnt,
                                ' then net and price.
                                .CurrentRow.Cells("staxamnt").Value = Math.Round(((Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value)) * Calc_Divide(Val(.CurrentRow.Cells("staxpct").Value), 100)), 2)
                                .CurrentRow.Cells("netamnt").Value = Math.Round(Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value) + Val(.CurrentRow.Cells("staxamnt").Value), 2)
                                .CurrentRow.Cells("itemconsprice").Value = Math.Round(Val(.CurrentRow.Cells("netamnt").Value) + Val(.CurrentRow.Cells("othramnt").Value), 2)
                            ElseIf DataGridView1.Columns.Item(.CurrentCell.ColumnIndex).Name.ToUpper = "STAXAMNT" Then
                                ' Keeps the typed tax amount and rebuilds net and price from
                                ' amount, discount and that tax.
                                .CurrentRow.Cells("netamnt").Value = Math.Round(Val(.CurrentRow.Cells("amount").Value) - Val(.CurrentRow.Cells("discamnt").Value) + Val(.CurrentRow.Cells("staxamnt").Value), 2)
                                .CurrentRow.Cells("itemconsprice").Value = Math.Round(Val(.CurrentRow.Cells("netamnt").Value) + Val(.CurrentRow.Cells("othramnt").Value), 2)
                            ElseIf DataGridView1.Columns.Item(.CurrentCell.ColumnIndex).Name.ToUpper = "NETAMNT" Then
                                ' itemconsprice is always netamnt plus othramnt. This method reads
                                ' othramnt but never sets it.
                                .CurrentRow.Cells("itemconsprice").Value = Math.Round(Val(.CurrentRow.Cells("netamnt").Value) + Val(.CurrentRow.Cells("othramnt").Value), 2)
                            End If
                        End If
                    End If
                End If
            End With
            ' Totals are refreshed on every path that does not exit early, including columns that
            ' match no branch above.
            RefrTotal()
        End If
    End Sub

#End Region

End Class
