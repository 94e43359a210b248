' Loads the lines of one voucher into DataGridView1 and keeps the grid tied to the entry fields.
' Rows come from the year-tagged transaction table, joined to location and item tables and
' filtered by the branch and voucher typed on the form. Grid events copy the picked row into the
' entry fields, pass row edits and F2 to Datagridupdate1, and refresh totals after a delete. All
' picking and editing is ignored while AddMode is below vbNull.
Imports VB = Microsoft.VisualBasic
Imports System.Data.Odbc
Imports MySql.Data.MySqlClient
Imports System.Math
Imports fnSales
Imports System.DateTime
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D

Partial Public Class POUpdtPRT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Clears the rows and rebuilds the columns before querying, so each call shows only the
    ''' voucher named in the entry fields.
    ''' </summary>
    Private Sub PopulateDataGridView()
        DataGridView1.Rows.Clear()
        SetupGridView1()


        mQuery = "select a.*,b.locadesc,c.itemdesc,c.pkngunit,c.itemexpiry "
        mQuery = mQuery & "from ((ictran" & sYearTag & " a "
        mQuery = mQuery & "left join icloca" & sYearTag & " b on b.brancode=a.brancode and b.locacode=a.locacode) "
        mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=a.itemcode) "
        ' Val turns non-numeric branch text into 0, which matches no branch and leaves the grid
        ' empty.
        mQuery = mQuery & "where a.brancode=" & Val(brancode.Text) & " "
        ' Backslashes are doubled and quotes are doubled so typed voucher text stays inside the
        ' quoted literals.
        mQuery = mQuery & "and a.vochtype='" & Replace(Replace(Trim(vochtype.Text), "\", "\\"), "'", "''") & "' and a.vochno='" & Replace(Replace(Trim(vochno.Text), "\", "\\"), "'", "''") & "' "
        ' Ordering by tranno keeps grid rows in the voucher's line order.
        mQuery = mQuery & "order by a.brancode,a.vochtype,a.vochno,a.tranno "
        Dim dt As DataTable
        dt = DBFunctions.getdata(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, mQuery)
        Dim row As String()

        ' Rows with a null itemcode are skipped, but the serial uses the table index, so numbering
        ' can gap: keeping rows 0 and 2 gives serials 1 and 3.
        For i As Integer = 0 To dt.Rows.Count() - 1
            If Not IsDBNull(dt.Rows(i)("itemcode")) Then
                ' Values are placed by position, so this array's order must match the columns
                ' built by SetupGridView1. The empty strings fill columns the query does not
                ' supply. Null numbers become 0 and null text becomes a blank or empty string.
                row = New String() {i + 1, IIf(IsDBNull(dt.Rows(i)("locacode")), 0, dt.Rows(i)("locacode")), "",
                                    IIf(IsDBNull(dt.Rows(i)("locadesc")), " ", dt.Rows(i)("locadesc")), IIf(IsDBNull(dt.Rows(i)("itemcode")), "", dt.Rows(i)("itemcode")), "",
                                    IIf(IsDBNull(dt.Rows(i)("itemdesc")), " ", dt.Rows(i)("itemdesc")), IIf(IsDBNull(dt.Rows(i)("pkngunit")), " ", dt.Rows(i)("pkngunit")), IIf(IsDBNull(dt.Rows(i)("itemexpiry")), " ", dt.Rows(i)("itemexpiry")), IIf(IsDBNull(dt.Rows(i)("itembatchno")), "", dt.Rows(i)("itembatchno")),
                                    "", IIf(IsDBNull(dt.Rows(i)("mrprate")), 0, dt.Rows(i)("mrprate")), IIf(IsDBNull(dt.Rows(i)("expdate")), "", dt.Rows(i)("expdate")), "",
                                    IIf(IsDBNull(dt.Rows(i)("batchid")), "", dt.Rows(i)("batchid")), IIf(IsDBNull(dt.Rows(i)("sysbatchid")), "", dt.Rows(i)("sysbatchid")), IIf(IsDBNull(dt.Rows(i)("qty")), 0, dt.Rows(i)("qty")), IIf(IsDBNull(dt.Rows(i)("rate")), 0, dt.Rows(i)("rate")),
                                    IIf(IsDBNull(dt.Rows(i)("amount")), 0, dt.Rows(i)("amount")), IIf(IsDBNull(dt.Rows(i)("discpct")), 0, dt.Rows(i)("discpct")), IIf(IsDBNull(dt.Rows(i)("discamnt")), 0, dt.Rows(i)("discamnt")),
                                    IIf(IsDBNull(dt.Rows(i)("staxpct")), 0, dt.Rows(i)("staxpct")),
                                    IIf(IsDBNull(dt.Rows(i)("staxamnt")), 0, dt.Rows(i)("staxamnt")), IIf(IsDBNull(dt.Rows(i)("netamnt")), 0, dt.Rows(i)("netamnt")),
                                    IIf(IsDBNull(dt.Rows(i)("othramnt")), 0, dt.Rows(i)("othramnt")), IIf(IsDBNull(dt.Rows(i)("itemconsprice")), 0, dt.Rows(i)("itemconsprice"))}

                DataGridView1.Rows.Add(row)
            End If
        Next i
    End Sub

    Private Sub DataGridView1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataGridView1.Click
        ' Any failure below is skipped, so a click with no current row still reaches ShowStock.
        On Error Resume Next
        ' AddMode below vbNull means view only; picking, editing and F2 are ignored.
        If AddMode < vbNull Then Exit Sub
        locacode.Text = DataGridView1.CurrentRow.Cells("locacode").Value
        itemcode.Text = DataGridView1.CurrentRow.Cells("itemcode").Value
        itemdesc.Text = DataGridView1.CurrentRow.Cells("itemdesc").Value
        ShowStock()
        On Error GoTo 0
    End Sub

    Private Sub DataGridView1_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError
        ' Cancelling stops the grid's default error dialog for values a cell cannot take.
        e.Cancel = True
    End Sub
    Private Sub DataGridView1_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        If AddMode < vbNull Then Exit Sub
        ' A header click gives RowIndex -1, which is passed on unchanged. The last flag is False
        ' here, unlike the end-of-edit handler.
        Datagridupdate1(e.RowIndex, False, False)
    End Sub
    Private Sub DataGridView1_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
        If AddMode < vbNull Then Exit Sub
        Datagridupdate1(e.RowIndex, False, True)
    End Sub

    Private Sub DataGridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown
        If AddMode < vbNull Then Exit Sub
        Select Case e.KeyCode
            Case Keys.F2
                ' F2 always passes row 0 with both flags True, whatever row is current.
                Datagridupdate1(0, True, True)
        End Select
    End Sub

    Private Sub DataGridView1_UserDeletedRow(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.UserDeletedRow
        ' Only the totals are recomputed, and the remaining serial numbers are not renumbered.
        RefrTotal()
    End Sub

End Class
