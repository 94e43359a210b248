' Form for viewing, adding, editing and cancelling one voucher: a party, a carton charge,
' discounts and item lines, with its header stored in glmast and account details in glaccts. Every
' table name gets sYearTag appended. AddMode and CurRec hold the shared mode state: RefrForm fills
' or clears the header from them, ActiForm locks or unlocks the controls, and ButtRefr sets the
' toolbar buttons. Editing and cancelling are both refused while live consumption rows in
' ictrancns use a batch of this voucher. Cancelling flags the voucher's rows in ictran, gltran and
' glmast, deletes its consumption rows and then removes its ledger links.
Imports MySql.Data.MySqlClient
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports VB = Microsoft.VisualBasic


Partial Public Class POUpdtPRT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Record position: a value above 0 means a saved voucher is loaded, and vbEmpty means none is,
    ''' as when adding a new voucher.
    ''' </summary>
    Dim CurRec As VariantType
    Dim AddMode As VariantType
    ''' <summary>
    ''' Counts failed cancellations. While it is above zero, cmdDel_Click returns before asking for
    ''' confirmation, so the button silently does nothing.
    ''' </summary>
    Dim misErrors As VariantType
    Dim mQuery As String
    Dim mErrMessage As String
    ''' <summary>
    ''' Default date placed on a new voucher by RefrForm.
    ''' </summary>
    Dim mCurrDate As Date
    ''' <summary>
    ''' Permission flags that ButtRefr combines with the record state to enable New, Edit, Delete
    ''' and Print.
    ''' </summary>
    Dim AlowAdd As Boolean
    Dim AlowEdt As Boolean
    Dim AlowDel As Boolean
    Dim AlowPrnt As Boolean

    ''' <summary>
    ''' Fills the header from glmast or resets it for a new voucher, refreshes the party and carton
    ''' names from glaccts, then rebuilds the grid and totals.
    ''' </summary>
    Private Sub RefrForm()
        ' AddMode holds VariantType constants: vbEmpty (0) means viewing and vbNull (1) means
        ' adding or editing, so "AddMode >= vbNull" elsewhere means editing. Fields are cleared
        ' when viewing, or when adding with no current record (CurRec = vbEmpty).
        If (AddMode = vbEmpty Or (AddMode = vbNull And CurRec = vbEmpty)) Then
            isCancel.Visible = False
            txtMessage.Text = ""
            corrcode.Text = ""
            prtyname.Text = ""
            address.Text = ""
            telno.Text = ""
            tqty.Text = 0
            tamount.Text = 0
            tdiscamnt.Text = 0
            tstaxamnt.Text = 0
            tnetamnt.Text = 0
            cartcode.Text = ""
            cartdesc.Text = ""
            cartamnt.Text = 0
            remarks.Text = ""
            invdiscp.Text = 0
            invdisca.Text = 0
            nnetamnt.Text = 0
            refno.Text = ""

            ' The outer test lets CurRec above 0 get here only while viewing, so a stored voucher
            ' is read only in view mode. For example, AddMode = vbNull with CurRec = 0 shows
            ' "**NEW**" and the default date instead.
            If CurRec <= 0 Then
                If AddMode = vbNull Then
                    vochno.Text = "**NEW**"
                    vochdate.Value = Format(mCurrDate, sDTDefaultFMT)
                End If

            Else
                ' Len is used as a Boolean here: any non-blank voucher number counts as True and
                ' allows the lookup.
                If Len(Trim(vochno.Text)) Then
                    mQuery = "Select * from glmast" & sYearTag
                    mQuery = mQuery & " where brancode=" & Val(brancode.Text)
                    ' Single quotes in the type and number are doubled, so the values stay inside
                    ' their SQL string literals.
                    mQuery = mQuery & " and vochtype='" & Replace(vochtype.Text, "'", "''") & "' and vochno='" & Replace(vochno.Text, "'", "''") & "' "

                    ' Only the first matching row is used; when no row matches, the fields keep
                    ' their cleared values.
                    Dim RecTbl As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)
                    If RecTbl.Rows.Count >= 1 Then
                        With RecTbl.Rows(0)
                            ' Any iscancel above 0 shows the cancelled marker, which ButtRefr uses
                            ' to block Edit, Delete and Print.
                            isCancel.Visible = IIf(IsDBNull(.Item("iscancel")), False, IIf(.Item("iscancel") <= 0, False, True))
                            vochno.Text = IIf(IsDBNull(RecTbl.Rows(0).Item("vochno")), "", RecTbl.Rows(0).Item("vochno"))
                            vochdate.Value = Format(RecTbl.Rows(0).Item("vochdate"), sDTDefaultFMT)
                            corrcode.Text = IIf(IsDBNull(RecTbl.Rows(0).Item("corrcode")), "", RecTbl.Rows(0).Item("corrcode"))
                            prtyname.Text = IIf(IsDBNull(RecTbl.Rows(0).Item("prtyname")), "", RecTbl.Rows(0).Item("prtyname"))
                            address.Text = IIf(IsDBNull(RecTbl.Rows(0).Item("address")), "", RecTbl.Rows(0).Item("address"))
                            telno.Text = IIf(IsDBNull(RecTbl.Rows(0).Item("telno")), "", RecTbl.Rows(0).Item("telno"))

                            If IsDBNull(.Item("cartcode")) Then
                                cartcode.Text = ""
                            Else
                                cartcode.Text = .Item("cartcode")
                            End If

                            If IsDBNull(.Item("cartamnt")) Then
                                cartamnt.Text = 0
                            Else
                                cartamnt.Text = .Item("cartamnt")
                            End If


                            If IsDBNull(.Item("remarks")) Then
                                remarks.Text = ""
                            Else
                                remarks.Text = .Item("remarks")
                            End If

                            ' A null discount leaves the 0 set by the clearing step above.
                            If IsDBNull(.Item("invdisca")) Then
                            Else
                                invdisca.Text = Val(.Item("invdisca"))
                            End If

                            If IsDBNull(.Item("invdiscp")) Then
                            Else
                                invdiscp.Text = Val(.Item("invdiscp"))
                            End If

                            If IsDBNull(.Item("refno")) Then
                                refno.Text = ""
                            Else
                                refno.Text = .Item("refno")
                            End If
                        End With
                    End If
                End If

            End If
        End If

        ' Runs in every mode. When the party code matches an account, the account's name, address
        ' and phone replace the values stored on the voucher.
        mQuery = "Select * from glaccts" & sYearTag
        mQuery = mQuery & " where brancode=" & Val(brancode.Text)
        mQuery = mQuery & " and acctcode='" & Replace(corrcode.Text, "'", "''") & "' "

        Dim CoRecTbl As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)
        If CoRecTbl.Rows.Count >= 1 Then
            With CoRecTbl.Rows(0)
                prtyname.Text = IIf(IsDBNull(.Item("acctdesc")), "", .Item("acctdesc"))
                address.Text = IIf(IsDBNull(.Item("address")), "", .Item("address"))
                telno.Text = IIf(IsDBNull(.Item("telno")), "", .Item("telno"))
            End With
        End If

        ' Looks up the carton account only to show its description; the carton amount still comes
        ' from the voucher.
        mQuery = "Select * from glaccts" & sYearTag
        mQuery = mQuery & " where brancode=" & Val(brancode.Text)
        mQuery = mQuery & " and acctcode='" & Replace(cartcode.Text, "'", "''") & "' "

        Dim itemtbl As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)
        If itemtbl.Rows.Count >= 1 Then
            With itemtbl.Rows(0)
                cartdesc.Text = IIf(IsDBNull(.Item("acctdesc")), "", .Item("acctdesc"))
            End With
        End If
        ' Reset before the grid and totals are rebuilt. ButtRefr reads this flag to block Edit and
        ' Delete.
        ReturnsExist.Visible = False
        PopulateDataGridView()
        RefrTotal()

    End Sub

    ''' <summary>
    ''' Sets which controls are editable or visible for the current AddMode, fills the stock lookup
    ''' from the selected grid row, and then refreshes the buttons.
    ''' </summary>
    Private Sub ActiForm()
        TabControl1.SelectedTab = TabPage1
        ' Header, carton, discount and line controls are editable only while AddMode >= vbNull.
        ' The stock lookup panel is shown only then.
        vochdate.Enabled = AddMode >= vbNull
        corrcode.ReadOnly = AddMode < vbNull
        h_corrcode.Enabled = AddMode >= vbNull
        refno.ReadOnly = AddMode < vbNull
        cartcode.ReadOnly = AddMode < vbNull
        h_cartcode.Enabled = AddMode >= vbNull
        cartamnt.ReadOnly = AddMode < vbNull
        txtlocacode.Visible = AddMode >= vbNull
        locacode.Visible = AddMode >= vbNull
        itemdesc.Visible = AddMode >= vbNull
        itemcode.Visible = AddMode >= vbNull
        GridStock.Visible = AddMode >= vbNull
        txtstockqty.Visible = AddMode >= vbNull
        stockqty.Visible = AddMode >= vbNull
        remarks.ReadOnly = AddMode < vbNull
        pkngunit.Visible = AddMode >= vbNull
        txtpkngunit.Visible = AddMode >= vbNull

        DataGridView1.ReadOnly = AddMode < vbNull
        BAdd1.Enabled = AddMode >= vbNull
        BDel1.Enabled = AddMode >= vbNull
        invdisca.ReadOnly = AddMode < vbNull
        invdiscp.ReadOnly = AddMode < vbNull

        ' Errors are suppressed while the selected grid row is copied into the stock fields, so a
        ' missing current row or an empty cell does not stop the method.
        On Error Resume Next
        If AddMode >= vbNull Then
            locacode.Text = DataGridView1.CurrentRow.Cells("locacode").Value
            itemcode.Text = DataGridView1.CurrentRow.Cells("itemcode").Value
            itemdesc.Text = DataGridView1.CurrentRow.Cells("itemdesc").Value
            ShowStock()
        End If
        ' Error trapping is restored before the buttons are refreshed.
        On Error GoTo 0

        ButtRefr()

        ' In view mode no control gets focus; in edit mode the date gets it when it is enabled.
        If AddMode = vbEmpty Then Exit Sub
        If (vochdate.Enabled) Then vochdate.Focus()


    End Sub
    ''' <summary>
    ''' Disables every button except Exit, then enables the rest by mode, so no button state carries
    ''' over from the previous mode.
    ''' </summary>
    Private Sub ButtRefr()

        cmdNew.Enabled = False
        cmdEdt.Enabled = False
        cmdDel.Enabled = False
        cmdSav.Enabled = False
        cmdRev.Enabled = False
        cmdExt.Enabled = True
        cmdPrint.Enabled = False
        cmdPrev.Enabled = False
        cmdNext.Enabled = False
        cmdCopy.Enabled = False
        cmdSwBranch.Enabled = False

        If AddMode = vbEmpty Then
            cmdSwBranch.Enabled = True
            cmdNew.Enabled = AlowAdd
            ' Edit and Delete need the permission, a loaded record, no cancel marker and no
            ' returns marker. Print only needs the permission, a loaded record and no cancel
            ' marker.
            cmdEdt.Enabled = AlowEdt And CurRec > 0 And isCancel.Visible = False And ReturnsExist.Visible = False
            cmdDel.Enabled = AlowDel And CurRec > 0 And isCancel.Visible = False And ReturnsExist.Visible = False
            cmdCopy.Enabled = CurRec > 0
            cmdPrint.Enabled = AlowPrnt And CurRec > 0 And isCancel.Visible = False
            cmdSav.Enabled = False
            cmdRev.Enabled = False
            cmdExt.Enabled = True
            cmdPrev.Enabled = True
            cmdNext.Enabled = True
        Else
            cmdSav.Enabled = True
            cmdRev.Enabled = True
        End If

    End Sub
    Private Sub cmdNew_Click(sender As Object, e As EventArgs) Handles cmdNew.Click

        TabControl1.SelectedTab = TabPage1

        ' Clicks made while already adding or editing are ignored.
        If AddMode = vbEmpty Then
            ' Clearing CurRec makes RefrForm treat the form as a new blank voucher.
            AddMode = vbNull : CurRec = vbEmpty
            InitReco()
        Else
        End If
    End Sub


    Private Sub cmdEdt_Click(sender As Object, e As EventArgs) Handles cmdEdt.Click

        TabControl1.SelectedTab = TabPage1

        Dim TraTbl As DataTable
        If AddMode = vbEmpty Then
            ' Counts live consumption rows whose sysbatchid belongs to any live ictraninw row of
            ' this voucher. An empty result or a null count still allows editing.
            mQuery = "select count(*) as cnt from ictrancns" & sYearTag & " where (iscancel is null or iscancel<=0) and "
            mQuery = mQuery & "sysbatchid in(select x.sysbatchid from ictraninw" & sYearTag & " x "
            mQuery = mQuery & "where (x.iscancel is null or x.iscancel<=0) and x.brancode=" & Val(brancode.Text) & " and "
            mQuery = mQuery & "x.vochtype='" & Replace(Trim(vochtype.Text), "'", "''") & "' and x.vochno='" & Replace(Trim(vochno.Text), "'", "''") & "' "
            mQuery = mQuery & ") "
            TraTbl = getdata(dsnCompType, dsnCompStr, mQuery)
            If TraTbl.Rows.Count <= 0 Then
            ElseIf IsDBNull(TraTbl.Rows(0).Item("cnt")) Then
            ElseIf Val(TraTbl.Rows(0).Item("cnt")) > 0 Then
                MsgBox("Item - System Batch is in used, cannot edit/delete this Record")
                Exit Sub
            End If
            ' CurRec is left unchanged, so the loaded voucher stays on screen while the controls
            ' are unlocked.
            AddMode = vbNull

        End If
        ActiForm()
    End Sub

    ''' <summary>
    ''' Cancels the voucher after the same batch-use check as Edit and a Yes/No confirmation. Each
    ''' database step runs only when the previous one returned an empty error text.
    ''' </summary>
    Private Sub cmdDel_Click(sender As Object, e As EventArgs) Handles cmdDel.Click


        TabControl1.SelectedTab = TabPage1

        Dim TraTbl As DataTable
        If AddMode = vbEmpty Then
            mQuery = "select count(*) as cnt from ictrancns" & sYearTag & " where (iscancel is null or iscancel<=0) and "
            mQuery = mQuery & "sysbatchid in(select x.sysbatchid from ictraninw" & sYearTag & " x "
            mQuery = mQuery & "where (x.iscancel is null or x.iscancel<=0) and x.brancode=" & Val(brancode.Text) & " and "
            mQuery = mQuery & "x.vochtype='" & Replace(Trim(vochtype.Text), "'", "''") & "' and x.vochno='" & Replace(Trim(vochno.Text), "'", "''") & "' "
            mQuery = mQuery & ") "
            TraTbl = getdata(dsnCompType, dsnCompStr, mQuery)
            If TraTbl.Rows.Count <= 0 Then
            ElseIf IsDBNull(TraTbl.Rows(0).Item("cnt")) Then
            ElseIf Val(TraTbl.Rows(0).Item("cnt")) > 0 Then
                MsgBox("Item - System Batch is in used, cannot edit/delete this Record")
                Exit Sub
            End If

            If (misErrors > 0) Then Exit Sub

            Dim DelRec As Object
            DelRec = MsgBox("Are You Sure, Cancel this document ?", vbYesNo, "Question")
            If DelRec <> vbYes Then Exit Sub

            misErrors = 0 : mErrMessage = ""


            ' Flags the voucher's item rows as cancelled; no rows are deleted from ictran, gltran
            ' or glmast.
            mQuery = "Update ictran" & sYearTag & " set "
            mQuery = mQuery & "iscancel=1 "
            mQuery = mQuery & "where brancode=" & Val(brancode.Text)
            mQuery = mQuery & " and vochtype='" & Replace(vochtype.Text, "'", "''") & "' and vochno='" & Replace(vochno.Text, "'", "''") & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)

            If Len(Trim(mErrMessage)) <= 0 Then
                mQuery = "Update gltran" & sYearTag & " set "
                mQuery = mQuery & "iscancel=1 "
                mQuery = mQuery & "where brancode=" & Val(brancode.Text)
                mQuery = mQuery & " and vochtype='" & Replace(vochtype.Text, "'", "''") & "' and vochno='" & Replace(vochno.Text, "'", "''") & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            End If

            If Len(Trim(mErrMessage)) <= 0 Then
                ' The header row also records the cancelling user and the time, formatted with a
                ' 24-hour clock, for example "HH:mm" gives 14:05 for 2:05 PM.
                mQuery = "Update glmast" & sYearTag & " set "
                mQuery = mQuery & "iscancel=1,"
                mQuery = mQuery & "cancuser='" & sUserId & "',"
                mQuery = mQuery & "cancdttm='" & Format(Now, "yyyy/MM/dd HH:mm") & "' "
                mQuery = mQuery & "where brancode=" & Val(brancode.Text)
                mQuery = mQuery & " and vochtype='" & Replace(vochtype.Text, "'", "''") & "' and vochno='" & Replace(vochno.Text, "'", "''") & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            End If


            ' Once the updates succeeded, removes the consumption rows recorded under this voucher.
            If Len(Trim(mErrMessage)) <= 0 Then
                mQuery = "delete from ictrancns" & sYearTag
                mQuery = mQuery & " where brancode=" & Val(brancode.Text)
                mQuery = mQuery & " and vochtype='" & Replace(vochtype.Text, "'", "''") & "' and vochno='" & Replace(vochno.Text, "'", "''") & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            End If


            ' A failure message is shown here and again below with the "Cancellation Failed"
            ' prefix.
            If Len(Trim(mErrMessage)) > 0 Then MsgBox(mErrMessage)

            ' When nothing failed, ledger links for the voucher are removed through RemoveGLLink
            ' using the raw text of branch, type and number.
            If Len(Trim(mErrMessage)) <= 0 Then Call RemoveGLLink(brancode.Text, vochtype.Text, vochno.Text)

            ' On failure the voucher stays loaded and misErrors rises, which blocks further cancel
            ' attempts from this button.
            If Len(Trim(mErrMessage)) > 0 Then
                misErrors = misErrors + 1
                txtMessage.Text = mErrMessage
                MsgBox("Cancellation Failed ...... " & Trim(mErrMessage))
                Exit Sub
            Else
                MsgBox("Document Cancelled Seccessfully!")
                ' After success the voucher number is cleared and the form goes back to view mode
                ' with no current record before InitReco runs.
                vochno.Text = ""
                AddMode = vbEmpty
                CurRec = vbEmpty
                InitReco()
            End If
        End If
    End Sub


End Class
