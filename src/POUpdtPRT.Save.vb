' Saves the voucher shown on the form to the database, keyed by branch, voucher type and voucher
' number under the year-suffixed tables. The handler fills the party details from the chart of
' accounts and runs its checks, stopping at the first failure. It then makes sure a glmast header
' row exists and updates it, flags the document's old ictran lines as cancelled, and inserts one
' line per grid row. Only after all inserts succeed are the flagged lines deleted and ictrancns
' rebuilt, then GenrGLLink runs. Every step shares mQuery, mErrMessage, misErrors and the
' dsnCompType/dsnCompStr connection, and most exit early on the first database error.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports MySql.Data.MySqlClient
Imports Microsoft.Win32

Imports CODEHELPER
Imports CODEHELPER.ReportCode
Imports CODEHELPER.ProductCode
Imports System.Drawing.Printing
Imports MySql.Data
Imports MODGNRL
Imports MODGNRL.CommFuncs
Imports MODIACC.iAccFuncs
Imports MODGLBL.DBHelper
Imports MODGLBL.CodeHelper
Imports MODGLBL.EntryHelper

Partial Public Class POUpdtPRT
    Inherits System.Windows.Forms.Form
    
    Private Sub cmdsav_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSav.Click
        Dim dr1 As DataTable
        Dim mInsStr As String
        Dim LR As Integer
        Dim msysbatchid As String
        Dim mbatchid As String

        ' Reads the party account for this branch from the year's glaccts table. When a row is
        ' found, its name, address and phone number replace what is on the form, so the header
        ' update below writes the account's current details; when none is found the typed values
        ' stay.
        mQuery = "Select * from glaccts" & sYearTag & " where brancode=" & Val(brancode.Text) & " and acctcode='" & SqlText(corrcode.Text) & "' "

        dr1 = getdata(dsnCompType, dsnCompStr, mQuery)
        If dr1.Rows.Count >= 1 Then
            prtyname.Text = IIf(IsDBNull(dr1.Rows(0)("acctdesc")) = True, "", dr1.Rows(0)("acctdesc"))
            address.Text = IIf(IsDBNull(dr1.Rows(0)("address")) = True, "", dr1.Rows(0)("address"))
            telno.Text = IIf(IsDBNull(dr1.Rows(0)("telno")) = True, "", dr1.Rows(0)("telno"))
        Else
        End If
        ' Called before the checks below, which read tqty.
        RefrTotal()

        ' Each check runs only while misErrors is still zero, so at most one warning appears per
        ' click and later checks are skipped once one fails.
        misErrors = 0
        If misErrors <= 0 And IsDBNull(vochdate.Value) = True Then
            MsgBox("Date not properly entered!", MsgBoxStyle.OkOnly, "WARNING")
            misErrors = misErrors + 1
        End If

        If misErrors <= 0 And Val(tqty.Text) <= 0 Then
            MsgBox("Document with Zero or Negative Quantity not acceptable, Document cannot be Saved!", MsgBoxStyle.OkOnly, "WARNING")
            misErrors = misErrors + 1
        End If

        If misErrors <= 0 And DataGridView1.Rows.Count <= 0 Then
            MsgBox("No Child Transactions exist, save will not process further", MsgBoxStyle.OkOnly, "WARNING")
            misErrors = misErrors + 1
        End If

        If misErrors <= 0 Then
            If Len(Trim(corrcode.Text)) <= 0 Then
                MsgBox("Invalid Party Code, Document cannot be Saved!", MsgBoxStyle.OkOnly, "WARNING")
                misErrors = misErrors + 1
            End If
        End If

        If misErrors <= 0 Then
            ' The cartage code is required only when a nonzero cartage amount is entered; a blank
            ' code with an amount of 0 passes.
            If Len(Trim(cartcode.Text)) <= 0 And (Val(cartamnt.Text) <> 0) Then
                MsgBox("Invalid Cartage Code, Document cannot be Saved!", MsgBoxStyle.OkOnly, "WARNING")
                misErrors = misErrors + 1
            End If
        End If

        If misErrors > 0 Then
            vochdate.Focus()
            Exit Sub
        End If

        txtMessage.Text = ""
        misErrors = 0
        mErrMessage = ""

        Dim chval As Boolean
        ' A False result from ChckPerd blocks the save before anything is written.
        chval = ChckPerd(vochdate.Value)
        If chval = False Then
            MsgBox("Invalid Date", MsgBoxStyle.OkOnly, "WARNING")
            misErrors = misErrors + 1
        End If

        If misErrors > 0 Then
            Exit Sub
        End If

        txtMessage.Text = ""
        misErrors = 0
        mErrMessage = ""

        ' A blank number or the "**NEW**" placeholder is replaced by a number from ChckGLVno
        ' before any row is written, so every statement below keys on the final number.
        If Len(Trim(vochno.Text)) <= 0 Or vochno.Text = "**NEW**" Then
            vochno.Text = ChckGLVno(vochdate.Value, vochtype.Text, brancode.Text)
        End If

        ' Branch, type and number together identify the document in glmast, ictran and ictrancns.
        mQuery = "brancode=" & Val(brancode.Text) & " and  vochtype='" & SqlText(Trim(vochtype.Text)) & "' "
        mQuery = mQuery & "and vochno='" & SqlText(Trim(vochno.Text)) & "' "

        ' A new header is inserted with only its key, cancel fields and entry audit fields. Every
        ' other column is set by the update that follows, so new and existing documents share the
        ' same update path.
        If check_tranexist(dsnCompType, dsnCompStr, "glmast" & sYearTag, mQuery) = True Then
        Else
            mQuery = "Insert Into glmast" & sYearTag & "(brancode,vochtype,vochno,"
            mQuery = mQuery & "iscancel,cancuser,cancdttm,entruser,entrdttm) "

            mQuery = mQuery & "Values(" & Val(brancode.Text) & ",'" & SqlText(vochtype.Text) & "',"
            mQuery = mQuery & "'" & SqlText(Trim(vochno.Text)) & "',"
            ' The entry stamp is written as yyyyMMdd HH:mm, while the update stamp below uses
            ' yyyy/MM/dd HH:mm.
            mQuery = mQuery & "0,'','','" & sUserId & "','" & Format(Now, "yyyyMMdd HH:mm") & "'"
            mQuery = mQuery & ")"
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) <= 0 Then
                CurRec = VariantType.Null
            Else
                MsgBox(mQuery & " - " & mErrMessage)
                Exit Sub
            End If
        End If
        If Len(Trim(mErrMessage)) <= 0 Then
            mQuery = "Update glmast" & sYearTag & " Set "
            mQuery = mQuery & "vochdate='" & Format$(vochdate.Value, "yyyy/MM/dd") & "',"

            mQuery = mQuery & "squoteno='',"

            mQuery = mQuery & "corrcode='" & SqlText(corrcode.Text) & "',"
            ' corrdesc and prtyname both take the party name. Apostrophes are removed from the
            ' text before SqlText escapes it.
            mQuery = mQuery & "corrdesc='" & SqlText(Trim(Replace(prtyname.Text, "'", ""))) & "',"
            mQuery = mQuery & "prtyname='" & SqlText(Trim(Replace(prtyname.Text, "'", ""))) & "',"
            mQuery = mQuery & "address='" & SqlText(Trim(Replace(address.Text, "'", ""))) & "',"
            mQuery = mQuery & "telno='" & SqlText(Trim(Replace(telno.Text, "'", ""))) & "',"


            mQuery = mQuery & "cartcode='" & SqlText(cartcode.Text) & "',"
            mQuery = mQuery & "cartamnt=" & Val(cartamnt.Text) & ","

            mQuery = mQuery & "invdisca=" & Val(invdisca.Text) & ","
            mQuery = mQuery & "invdiscp=" & Val(invdiscp.Text) & ","
            mQuery = mQuery & "remarks='" & SqlText(Trim(Replace(remarks.Text, "'", ""))) & "',"
            mQuery = mQuery & "refno='" & SqlText(Trim(refno.Text)) & "',"


            mQuery = mQuery & "vochseqno=21,"

            ' The header's salesamnt comes from the form's net total, not from a sum of the lines
            ' written below.
            mQuery = mQuery & "salesamnt=" & Val(nnetamnt.Text) & ","

            mQuery = mQuery & "iscancel=0,cancuser='',cancdttm='',"
            mQuery = mQuery & "updtuser='" & sUserId & "',"
            mQuery = mQuery & "updtdttm='" & Format$(Now, "yyyy/MM/dd HH:mm") & "' "
            mQuery = mQuery & "where brancode=" & Val(brancode.Text) & " and vochtype='" & SqlText(vochtype.Text) & "' "
            mQuery = mQuery & "and vochno='" & SqlText(vochno.Text) & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) > 0 Then
                MsgBox(mErrMessage)
                Exit Sub
            End If
        End If

        If Len(Trim(mErrMessage)) <= 0 Then
            ' The document's existing lines are flagged as cancelled rather than deleted. They are
            ' removed only after every new line has been inserted. If an insert fails, the handler
            ' exits and the flagged lines stay in the table next to any lines already inserted.
            mQuery = "update ictran" & sYearTag & " set iscancel=1 where brancode=" & Val(brancode.Text) & " and vochtype='" & SqlText(vochtype.Text) & "' "
            mQuery = mQuery & "and vochno='" & SqlText(vochno.Text) & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) > 0 Then
                MsgBox(mErrMessage)
                Exit Sub
            End If
        End If

        mInsStr = ""
        mbatchid = ""

        If Len(Trim(mErrMessage)) <= 0 Then
            mtranno = 0
            ' Rows with a null itemcode or qty jump to LoopLR. Rows whose quantity is zero or
            ' negative are also skipped, with no message.
            For LR = 0 To DataGridView1.Rows.Count - 1

                If IsDBNull(DataGridView1.Rows(LR).Cells("itemcode").Value) = True Then
                    GoTo LoopLR
                End If

                If IsDBNull(DataGridView1.Rows(LR).Cells("qty").Value) = True Then
                    GoTo LoopLR
                End If


                If Val(DataGridView1.Rows(LR).Cells("qty").Value) > 0 Then
                    mtranno = mtranno + 1
                    ' batchid joins the trimmed item code and expiry with an underscore; item "A1"
                    ' with expiry "X" gives "A1_X", and a null expiry gives "A1_".
                    mbatchid = Trim(DataGridView1.Rows(LR).Cells("itemcode").Value) & "_" & Trim(IIf(IsDBNull(DataGridView1.Rows(LR).Cells("expdate").Value), "", DataGridView1.Rows(LR).Cells("expdate").Value))

                    msysbatchid = ""
                    ' An existing system batch id is kept. Otherwise one is built from the item
                    ' code, the current time to the second and the line number.
                    If IsDBNull(DataGridView1.Rows(LR).Cells("sysbatchid").Value) = True Then
                        msysbatchid = Trim(DataGridView1.Rows(LR).Cells("itemcode").Value) & "_" & Format(Now, "yyyyMMddHHmmss") & "_" & mtranno
                    ElseIf Len(Trim(DataGridView1.Rows(LR).Cells("sysbatchid").Value)) <= 0 Then
                        msysbatchid = Trim(DataGridView1.Rows(LR).Cells("itemcode").Value) & "_" & Format(Now, "yyyyMMddHHmmss") & "_" & mtranno
                    Else
                        msysbatchid = Trim(DataGridView1.Rows(LR).Cells("sysbatchid").Value)
                    End If

                    ' mtranno is raised a second time here, so it goes up by 2 per saved line. The
                    ' first line's system batch id ends in _1 and is stored with tranno 2; the
                    ' second ends in _3 with tranno 4.
                    mtranno = mtranno + 1

                    mErrMessage = ""
                    mInsStr = ""

                    mInsStr = mInsStr & "Insert Into ictran" & sYearTag & "(brancode,vochtype,vochno,tranno,"
                    mInsStr = mInsStr & "vochdate,locacode,itemcode,itemdesc,pkngunit,itemexpiry,itembatchno,mrprate,expdate,batchid,sysbatchid,"
                    mInsStr = mInsStr & "qty,rate,amount,discpct,discamnt,staxpct,staxamnt,netamnt,othramnt,itemconsprice,"
                    mInsStr = mInsStr & "calccost,costqty,costrate,costamnt,"
                    mInsStr = mInsStr & "stcktran,drcrtype,drcrsign,drqty,dramount,crqty,cramount,"
                    mInsStr = mInsStr & "iscancel) "

                    mInsStr = mInsStr & "Values(" & Val(brancode.Text) & ",'" & SqlText(vochtype.Text) & "','" & SqlText(vochno.Text) & "',"
                    mInsStr = mInsStr & mtranno & ","

                    mInsStr = mInsStr & "'" & Format$(vochdate.Value, "yyyy/MM/dd") & "',"

                    ' A null location is stored as location 1.
                    If IsDBNull(DataGridView1.Rows(LR).Cells("locacode").Value) = True Then
                        mInsStr = mInsStr & "1,"
                    Else
                        mInsStr = mInsStr & "" & Val(DataGridView1.Rows(LR).Cells("locacode").Value) & ","
                    End If

                    If IsDBNull(DataGridView1.Rows(LR).Cells("itemcode").Value) = True Then
                        mInsStr = mInsStr & "0,"
                    Else
                        ' The item code goes through Val and is written as a number, so "12AB" is
                        ' stored as 12. The text code is still used in batchid and sysbatchid
                        ' above.
                        mInsStr = mInsStr & "" & Val(DataGridView1.Rows(LR).Cells("itemcode").Value) & ","
                    End If
                    If IsDBNull(DataGridView1.Rows(LR).Cells("itemdesc").Value) = True Then
                        mInsStr = mInsStr & "'',"
                    Else
                        mInsStr = mInsStr & "'" & SqlText(Trim(DataGridView1.Rows(LR).Cells("itemdesc").Value)) & "',"
                    End If
                    If IsDBNull(DataGridView1.Rows(LR).Cells("pkngunit").Value) = True Then
                        mInsStr = mInsStr & "'',"
                    Else
                        mInsStr = mInsStr & "'" & SqlText(Trim(DataGridView1.Rows(LR).Cells("pkngunit").Value)) & "',"
                    End If

                    If IsDBNull(DataGridView1.Rows(LR).Cells("itemexpiry").Value) = True Then
                        mInsStr = mInsStr & "'',"
                    Else
                        mInsStr = mInsStr & "'" & SqlText(Trim(DataGridView1.Rows(LR).Cells("itemexpiry").Value)) & "',"
                    End If

                    If IsDBNull(DataGridView1.Rows(LR).Cells("itembatchno").Value) = True Then
                        mInsStr = mInsStr & "'',"
                    Else
                        mInsStr = mInsStr & "'" & SqlText(Trim(DataGridView1.Rows(LR).Cells("itembatchno").Value)) & "',"
                    End If

                    If IsDBNull(DataGridView1.Rows(LR).Cells("mrprate").Value) = True Then
                        mInsStr = mInsStr & "0,"
                    Else
                        ' The MRP rate and the quantity are stored as absolute values. Rate,
                        ' amount, discount, tax and net amount keep their sign.
                        mInsStr = mInsStr & "" & Math.Abs(Val(DataGridView1.Rows(LR).Cells("mrprate").Value)) & ","
                    End If

                    If IsDBNull(DataGridView1.Rows(LR).Cells("expdate").Value) = True Then
                        mInsStr = mInsStr & "'',"
                    Else
                        mInsStr = mInsStr & "'" & SqlText(Trim(DataGridView1.Rows(LR).Cells("expdate").Value)) & "',"
                    End If

                    mInsStr = mInsStr & "'" & SqlText(Trim(mbatchid)) & "',"
                    mInsStr = mInsStr & "'" & SqlText(Trim(msysbatchid)) & "',"

                    If IsDBNull(DataGridView1.Rows(LR).Cells("qty").Value) = True Then
                        mInsStr = mInsStr & "0,"
                    Else
                        mInsStr = mInsStr & "" & Math.Abs(Val(DataGridView1.Rows(LR).Cells("qty").Value)) & ","
                    End If

                    If IsDBNull(DataGridView1.Rows(LR).Cells("rate").Value) = True Then
                        mInsStr = mInsStr & "0,"
                    Else
                        mInsStr = mInsStr & "" & Val(DataGridView1.Rows(LR).Cells("rate").Value) & ","
                    End If
                    If IsDBNull(DataGridView1.Rows(LR).Cells("amount").Value) = True Then
                        mInsStr = mInsStr & "0,"
                    Else
                        mInsStr = mInsStr & "" & Val(DataGridView1.Rows(LR).Cells("amount").Value) & ","
                    End If

                    If IsDBNull(DataGridView1.Rows(LR).Cells("discpct").Value) = True Then
                        mInsStr = mInsStr & "0,"
                    Else
                        mInsStr = mInsStr & "" & Val(DataGridView1.Rows(LR).Cells("discpct").Value) & ","
                    End If
                    If IsDBNull(DataGridView1.Rows(LR).Cells("discamnt").Value) = True Then
                        mInsStr = mInsStr & "0,"
                    Else
                        mInsStr = mInsStr & "" & Val(DataGridView1.Rows(LR).Cells("discamnt").Value) & ","
                    End If

                    If IsDBNull(DataGridView1.Rows(LR).Cells("staxpct").Value) = True Then
                        mInsStr = mInsStr & "0,"
                    Else
                        mInsStr = mInsStr & "" & Val(DataGridView1.Rows(LR).Cells("staxpct").Value) & ","
                    End If

                    If IsDBNull(DataGridView1.Rows(LR).Cells("staxamnt").Value) = True Then
                        mInsStr = mInsStr & "0,"
                    Else
                        mInsStr = mInsStr & "" & Val(DataGridView1.Rows(LR).Cells("staxamnt").Value) & ","
                    End If

                    If IsDBNull(DataGridView1.Rows(LR).Cells("netamnt").Value) = True Then
                        mInsStr = mInsStr & "0,"
                    Else
                        mInsStr = mInsStr & "" & Val(DataGridView1.Rows(LR).Cells("netamnt").Value) & ","
                    End If

                    If IsDBNull(DataGridView1.Rows(LR).Cells("othramnt").Value) = True Then
                        mInsStr = mInsStr & "0,"
                    Else
                        mInsStr = mInsStr & "" & Val(DataGridView1.Rows(LR).Cells("othramnt").Value) & ","
                    End If

                    If IsDBNull(DataGridView1.Rows(LR).Cells("itemconsprice").Value) = True Then
                        mInsStr = mInsStr & "0,"
                    Else
                        mInsStr = mInsStr & "" & Val(DataGridView1.Rows(LR).Cells("itemconsprice").Value) & ","
                    End If

                    ' calccost is 1. costqty is the absolute quantity, costamnt is the line's net
                    ' amount, and costrate is net amount over quantity rounded to 4 places; net
                    ' 100 and qty 3 give 33.3333. The quantity is above zero here because other
                    ' rows were skipped.
                    mInsStr = mInsStr & "1,"
                    mInsStr = mInsStr & "" & Math.Abs(Val(DataGridView1.Rows(LR).Cells("qty").Value)) & ","
                    mInsStr = mInsStr & "" & Math.Round(calcDiv(Val(DataGridView1.Rows(LR).Cells("netamnt").Value), Math.Abs(Val(DataGridView1.Rows(LR).Cells("qty").Value))), 4) & ","
                    mInsStr = mInsStr & "" & Val(DataGridView1.Rows(LR).Cells("netamnt").Value) & ","

                    ' stcktran is always 1 for these lines.
                    mInsStr = mInsStr & "1,"

                    ' Voucher type "PUR" writes a debit line: type D, sign 1, with the quantity
                    ' and net amount in drqty and dramount and zero credits. Every other type
                    ' writes a credit line: type C, sign -1, with the figures in crqty and
                    ' cramount.
                    If vochtype.Text = "PUR" Then
                        mInsStr = mInsStr & "'D',1,"
                        mInsStr = mInsStr & "" & Math.Abs(Val(DataGridView1.Rows(LR).Cells("qty").Value)) & ","
                        mInsStr = mInsStr & "" & Val(DataGridView1.Rows(LR).Cells("netamnt").Value) & ","
                        mInsStr = mInsStr & "0,"
                        mInsStr = mInsStr & "0,"
                    Else
                        mInsStr = mInsStr & "'C',-1,"
                        mInsStr = mInsStr & "0,"
                        mInsStr = mInsStr & "0,"
                        mInsStr = mInsStr & "" & Math.Abs(Val(DataGridView1.Rows(LR).Cells("qty").Value)) & ","
                        mInsStr = mInsStr & "" & Val(DataGridView1.Rows(LR).Cells("netamnt").Value) & ","
                    End If
                    ' New lines carry iscancel 0, so the delete of flagged lines below leaves them
                    ' in place.
                    mInsStr = mInsStr & "0);"

                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mInsStr)
                    If Len(Trim(mErrMessage)) > 0 Then
                        MsgBox(mErrMessage)
                        Exit Sub
                    End If
                End If
LoopLR:

            Next LR
        End If

        If Len(Trim(mErrMessage)) <= 0 Then
            ' Removes only the old lines flagged at the start of the save; if no grid row was
            ' saved, the document is left with no ictran lines.
            mQuery = "Delete From ictran" & sYearTag & " Where iscancel=1 and brancode=" & Val(brancode.Text) & " and vochtype='" & SqlText(vochtype.Text) & "' "
            mQuery = mQuery & "and vochno='" & SqlText(vochno.Text) & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) > 0 Then
                MsgBox(mErrMessage)
                Exit Sub
            End If
        End If
        If Len(Trim(mErrMessage)) > 0 Then
            MsgBox(mErrMessage)
        Else

            ' The stock rows for this document are deleted and rebuilt from its non-cancelled
            ' lines, with costqty copied from qty. An error in these two steps shows a message; the
            ' rebuild runs only once the delete succeeded, and the save carries on.
            mQuery = "delete from ictrancns" & sYearTag & " where brancode=" & Val(brancode.Text) & " and vochtype='" & SqlText(vochtype.Text) & "' and "
            mQuery = mQuery & "vochno='" & SqlText(vochno.Text) & "' "

            ' Unlike the earlier steps, a failure here only shows a message and the handler
            ' carries on.
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) > 0 Then MsgBox(mErrMessage)

            If Len(Trim(mErrMessage)) <= 0 Then
                mQuery = "insert into ictrancns" & sYearTag & "(brancode,vochtype,vochno,vochdate,itemcode,itembatchno,mrprate,expdate,batchid,sysbatchid,qty,costqty,"
                mQuery = mQuery & "stcktran,drcrsign,drcrtype,iscancel) "
                ' The selected ictran lines supply both qty and costqty.
                mQuery = mQuery & "select a.brancode,a.vochtype,a.vochno,a.vochdate,a.itemcode,a.itembatchno,a.mrprate,a.expdate,a.batchid,a.sysbatchid,a.qty,a.qty,"
                mQuery = mQuery & "a.stcktran,a.drcrsign,a.drcrtype,a.iscancel from "
                mQuery = mQuery & "ictran" & sYearTag & " a where (a.iscancel is null or a.iscancel<=0) and a.brancode=" & Val(brancode.Text) & " and "
                mQuery = mQuery & "a.vochtype='" & SqlText(vochtype.Text) & "' and a.vochno='" & SqlText(vochno.Text) & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) > 0 Then MsgBox(mErrMessage)
            End If

            ' GenrGLLink runs even when an ictrancns step failed. The check after it reads
            ' mErrMessage as it stands after the call, so a message left by those steps reports
            ' saving failed and leaves the form unchanged.
            GenrGLLink(brancode.Text, vochtype.Text, vochno.Text)
            If Len(Trim(mErrMessage)) > 0 Then
                misErrors = misErrors + 1
                txtMessage.Text = mErrMessage
                MsgBox("Saving Failed ...... " & Trim(mErrMessage))
            Else
                ' On success the voucher date is kept in mCurrDate, add mode is cleared, and the
                ' form is refreshed and reactivated.
                mCurrDate = vochdate.Value
                AddMode = VariantType.Empty
                CurRec = VariantType.Null
                RefrForm()
                ActiForm()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Turns Nothing or DBNull into an empty string. Any other value is converted with
    ''' Convert.ToString and escaped by MySqlHelper.EscapeString, so quotes and backslashes can sit
    ''' inside the single-quoted literals built above. Numeric columns go through Val instead and
    ''' are written unquoted.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return MySqlHelper.EscapeString(Convert.ToString(value))
    End Function

End Class
