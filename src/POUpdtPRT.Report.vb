' Builds a printable HTML rendering of the purchase invoice or purchase return currently on the
' form, and copies batch details from a stock grid row onto the current invoice line.
' ConvertToHtmlFile_with_Images reads the header controls, every row of DataGridView1 and the
' totals text boxes, and returns the markup as one string without writing anything back.
' GridStock_CellDoubleClick goes the other way: it copies the batch number, MRP rate, expiry date
' and the two batch ids from the double-clicked GridStock row into the same-named cells of
' DataGridView1's current row. The form's Close button handler ends the form.
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports System.Text
Imports System.Windows.Forms.DataGridView
Imports System.Net.Mail
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Partial Public Class POUpdtPRT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the whole document in one StringBuilder and returns it, so the output depends only on
    ''' the control values at call time. It has five sections in a fixed order: the company title
    ''' and document kind; a header table of vendor, document and party fields; a 16-column line
    ''' table with its totals and adjustment rows; a signature table; and the closing tags. Only the
    ''' form's controls are read. Nothing is saved, mailed or converted to PDF here.
    ''' </summary>
    Private Function ConvertToHtmlFile_with_Images() As String
        Dim html As New StringBuilder()

        ' The inline p.ex1 class in the head gives 25px of bottom padding to any paragraph that
        ' uses that class.
        html.Append("<html xmlns='http://www.w3.org/1999/xhtml'>")
        html.Append("<head>")
        html.Append("<title>")
        html.Append("</title>")
        html.Append("<style>")
        html.Append("p.ex1 {")
        html.Append("padding-bottom: 25px;")
        html.Append("}")
        html.Append("</style>")
        html.Append("</head>")
        html.Append("<body>")
        html.Append("<br />")
        ' scompnameprint supplies the company name for the large centred heading. Its value is
        ' appended exactly as it is.
        html.Append("<center><h1>" & scompnameprint & "</center></h1>")

        ' Only the exact text "PUR" selects the Purchase Invoice caption. Any other value,
        ' including an empty box, prints Purchase Returns.
        If vochtype.Text = "PUR" Then
            html.Append("<center><h3>Purchase Invoice</center></h3>")
        Else
            html.Append("<center><h3>Purchase Returns</center></h3>")
        End If

        html.Append("</p>")
        html.Append("</p>")

        ' The header table has no border attribute. Each value cell carries its own blue 1px
        ' border, so the caption cells stay unboxed.
        html.Append("<table width='100%' align='center' cellpadding='5' cellspacing='0' style='font-size:x-small;'>")

        html.Append("<tr align='left' valign='center'>")
        html.Append("<td width='90px' align='left' valign='center'>Vendor :</td>")
        html.Append("<td width='400px' align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append(corrcode.Text)
        html.Append("</td>")
        html.Append("<td width='90px' align='left' valign='center'>Document :</td>")
        html.Append("<td width='120px' align='left' valign='center' style='border: solid 1px blue;'>")
        ' The document reference is the branch, voucher type and voucher number joined with " - ".
        ' For example, branch B1, type PUR and number 15 print as "B1 - PUR - 15".
        html.Append(brancode.Text & " - " & vochtype.Text & " - " & vochno.Text)
        html.Append("</td>")
        html.Append("<td width='90px' align='right' valign='center'>Date :</td>")
        html.Append("<td width='120px' align='left' valign='center' style='border: solid 1px blue;'>")
        ' The date pattern gives a two-digit day, the abbreviated month name and a four-digit
        ' year, separated by hyphens. The month abbreviation follows the current culture.
        html.Append(Format(vochdate.Value, "dd-MMM-yyyy"))
        html.Append("</td>")
        html.Append("</tr>")

        ' An empty row between the vendor line and the name line adds a small vertical gap.
        html.Append("<tr></tr>")

        html.Append("<tr align='left' valign='center'>")
        html.Append("<td width='90px' align='left' valign='center'>Name :</td>")
        html.Append("<td width='400px' align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append(prtyname.Text)
        html.Append("</td>")
        html.Append("</tr>")

        html.Append("<tr align='left' valign='center'>")
        html.Append("<td width='90px' align='left' valign='center'>Address :</td>")
        html.Append("<td width='400px' align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append(address.Text)
        html.Append("</td>")
        html.Append("</tr>")

        html.Append("<tr align='left' valign='center'>")
        html.Append("<td width='90px' align='left' valign='center'>Contact # :</td>")
        html.Append("<td width='400px' align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append(telno.Text)
        html.Append("</td>")
        html.Append("</tr>")

        html.Append("</table>")
        html.Append("</p>")
        html.Append("</p>")

        ' The line-item table sets a table-level border and a silver outer border, and every cell
        ' below adds its own blue 1px border.
        html.Append("<table width='100%' align='center' border='1px' cellpadding='5' cellspacing='0' ")
        html.Append("style='border: solid 1px Silver; font-size: x-small;'>")


        ' The header row fixes the 16-column order that each data row, the totals row and the
        ' three summary rows must match cell for cell. If a column is added or removed here
        ' without the same change in all of those rows, the later values shift under the wrong
        ' headings.
        html.Append("<tr align='center' valign='center'>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("S.No.")
        html.Append("</strong>")
        html.Append("</td>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("Store")
        html.Append("</strong>")
        html.Append("</td>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("Item_Code")
        html.Append("</strong>")
        html.Append("</td>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("Item_Description")
        html.Append("</strong>")
        html.Append("</td>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("Unit")
        html.Append("</strong>")
        html.Append("</td>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("Item Batch No.")
        html.Append("</strong>")
        html.Append("</td>")


        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("MRP Rate")
        html.Append("</strong>")
        html.Append("</td>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("Expiry Date")
        html.Append("</strong>")
        html.Append("</td>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("Qty")
        html.Append("</strong>")
        html.Append("</td>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("@Rate")
        html.Append("</strong>")
        html.Append("</td>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("Amount")
        html.Append("</strong>")
        html.Append("</td>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("Disc%")
        html.Append("</strong>")
        html.Append("</td>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("Discount")
        html.Append("</strong>")
        html.Append("</td>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("SalesTax%")
        html.Append("</strong>")
        html.Append("</td>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("SalesTax")
        html.Append("</strong>")
        html.Append("</td>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("<strong>")
        html.Append("Net Amount")
        html.Append("</strong>")
        html.Append("</td>")

        html.Append("</tr>")

        ' The loop runs once for each row in DataGridView1.Rows.Count, in grid order. An empty
        ' grid produces only the header row followed by the totals rows.
        Dim ctr As Integer = 0
        For ctr = 0 To DataGridView1.Rows.Count - 1

            html.Append("<tr align='left' valign='center'>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            ' The serial number is the zero-based row index plus one, so the first grid row prints
            ' as 1.
            html.Append((ctr + 1))
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            ' The text columns (store, item code, description, unit, batch, MRP and expiry) are
            ' appended as raw cell values through StringBuilder.Append(Object), so they print in
            ' their ToString form without number formatting.
            html.Append(DataGridView1.Rows(ctr).Cells("locacode").Value)
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append(DataGridView1.Rows(ctr).Cells("itemcode").Value)
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append(DataGridView1.Rows(ctr).Cells("itemdesc").Value)
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append(DataGridView1.Rows(ctr).Cells("pkngunit").Value)
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append(DataGridView1.Rows(ctr).Cells("itembatchno").Value)
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append(DataGridView1.Rows(ctr).Cells("mrprate").Value)
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append(DataGridView1.Rows(ctr).Cells("expdate").Value)
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            ' The numeric columns go through Val and then Format. Val reads digits up to the first
            ' character it cannot parse, so "12.5" gives 12.5, a blank cell gives 0, and "1,200"
            ' stops at the comma and gives 1. With "#,##0.0000", 1234.5 prints as "1,234.5000".
            html.Append(Format(Val(DataGridView1.Rows(ctr).Cells("qty").Value), "#,##0.0000"))
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append(Format(Val(DataGridView1.Rows(ctr).Cells("rate").Value), "#,##0.0000"))
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            ' Money columns use two decimals, while quantity, rate and percentage columns use
            ' four. For example, 1234.5 prints as "1,234.50".
            html.Append(Format(Val(DataGridView1.Rows(ctr).Cells("amount").Value), "#,##0.00"))
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append(Format(Val(DataGridView1.Rows(ctr).Cells("discpct").Value), "#,##0.0000"))
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append(Format(Val(DataGridView1.Rows(ctr).Cells("discamnt").Value), "#,##0.00"))
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append(Format(Val(DataGridView1.Rows(ctr).Cells("staxpct").Value), "#,##0.0000"))
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append(Format(Val(DataGridView1.Rows(ctr).Cells("staxamnt").Value), "#,##0.00"))
            html.Append("</td>")


            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append(Format(Val(DataGridView1.Rows(ctr).Cells("netamnt").Value), "#,##0.00"))
            html.Append("</td>")

            html.Append("</tr>")

        Next

        ' The totals row repeats the 16-cell layout. "Total :" sits under Item_Description, and
        ' the sums land under Qty (9th), Amount (11th), Discount (13th), SalesTax (15th) and Net
        ' Amount (16th). Every other cell is blank.
        html.Append("<tr align='left' valign='center'>")

        html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='center' valign='center' style='border: solid 1px blue;'>")
        html.Append("Total : ")
        html.Append("</td>")

        html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        ' This MRP Rate cell has no &nbsp;, unlike its neighbours. The cell count is still 16, so
        ' the columns stay aligned.
        html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append("</td>")


        html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
        ' The totals come from the tqty, tamount, tdiscamnt, tstaxamnt and tnetamnt text boxes,
        ' not from summing the grid rows. The printed totals therefore match the grid only when
        ' those boxes are current.
        html.Append(Format(Val(tqty.Text), "#,##0.0000"))
        html.Append("</td>")


        html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
        html.Append(Format(Val(tamount.Text), "#,##0.00"))
        html.Append("</td>")

        html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
        html.Append(Format(Val(tdiscamnt.Text), "#,##0.00"))
        html.Append("</td>")

        html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
        html.Append(Format(Val(tstaxamnt.Text), "#,##0.00"))
        html.Append("</td>")

        html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
        html.Append(Format(Val(tnetamnt.Text), "#,##0.00"))
        html.Append("</td>")

        html.Append("</tr>")

        ' The invoice-level discount row appears when either the percentage box or the amount box
        ' is non-zero. For example, invdiscp "0" with invdisca "50" still prints the row, showing
        ' "Discount% : 0" and 50.00.
        If Val(invdiscp.Text) <> 0 Or Val(invdisca.Text) <> 0 Then
            html.Append("<tr align='left' valign='center'>")
            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")


            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            ' Twelve single cells cover columns 1 to 12. The colspan of 3 then places the label
            ' across Discount, SalesTax% and SalesTax, and the amount lands in the Net Amount
            ' column, for 12 + 3 + 1 = 16 columns.
            html.Append("<td colspan='3' align='right' valign='center' style='border: solid 1px blue;'>")
            ' The percentage is printed as the trimmed text of invdiscp, so it keeps whatever form
            ' was typed, for example "5" or "5.00". The amount beside it is formatted through Val.
            html.Append("Less: Discount% : " & Trim(invdiscp.Text))
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append(Format(Val(invdisca.Text), "#,##0.00"))
            html.Append("</td>")

            html.Append("</tr>")
        End If

        ' The cartage row is printed only when cartamnt parses to a non-zero value. It uses the
        ' same 12 + 3 + 1 layout, so the cartage figure also sits in the Net Amount column.
        If Val(cartamnt.Text) <> 0 Then
            html.Append("<tr align='left' valign='center'>")
            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append("&nbsp;")
            html.Append("</td>")

            html.Append("<td colspan='3' align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append("Add: Cartage : ")
            html.Append("</td>")

            html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
            html.Append(Format(Val(cartamnt.Text), "#,##0.00"))
            html.Append("</td>")

            html.Append("</tr>")
        End If

        ' The Bill Amount row is always printed, whether or not the discount and cartage rows
        ' appear, and uses the same 16-column layout.
        html.Append("<tr align='left' valign='center'>")
        html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='left' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
        html.Append("&nbsp;")
        html.Append("</td>")

        html.Append("<td colspan='3' align='right' valign='center' style='border: solid 1px blue;'>")
        html.Append("Bill Amount : ")
        html.Append("</td>")

        html.Append("<td align='right' valign='center' style='border: solid 1px blue;'>")
        ' The bill amount is taken from nnetamnt, a different box from the tnetamnt total above.
        ' The figure in this row is whatever that box holds, and the discount and cartage values
        ' are not recomputed here.
        html.Append(Format(Val(nnetamnt.Text), "#,##0.00"))
        html.Append("</td>")

        html.Append("</tr>")
        html.Append("</table>")

        ' Four line breaks leave vertical space above the signature lines.
        html.Append("<br />")
        html.Append("<br />")
        html.Append("<br />")
        html.Append("<br />")

        ' The signature block is a two-column borderless table. A row of horizontal rules sits
        ' above the "Prepared By" and "Verified By" captions, which are aligned left and right.
        html.Append("<table width='100%' align='center' cellpadding='5' cellspacing='0' style='font-size: small;'>")

        html.Append("<tr align='center' valign='center'>")

        html.Append("<td width='200px' align='left' valign='center' ><hr style='border: 1px solid black;'/></td>")
        html.Append("<td width='200px' align='right' valign='center' ><hr style='border: 1px solid black;'/></td>")

        html.Append("</tr>")

        html.Append("<tr align='center' valign='center'>")

        html.Append("<td width='200px' align='left' valign='center' >Prepared By</td>")
        html.Append("<td width='200px' align='right' valign='center' >Verified By</td>")

        html.Append("</tr>")
        html.Append("</table>")

        html.Append("<br />")
        html.Append("<br />")
        html.Append("</body>")
        html.Append("</html>")
        ' The caller receives the complete HTML text. No file is written by this method.
        Return html.ToString()
    End Function

    ''' <summary>
    ''' Closes the form when the exit button is clicked.
    ''' </summary>
    Private Sub cmdext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExt.Click
        Me.Close()
    End Sub

    Private Sub MenuStrip_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MenuStrip.ItemClicked

    End Sub

    Private Sub GridStock_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridStock.CellContentClick

    End Sub

    ''' <summary>
    ''' Copies batch attributes from the stock row that was double-clicked in GridStock into the
    ''' current invoice line of DataGridView1. All five target cells are overwritten together,
    ''' including with empty values. The update happens only under the AddMode guard, and only when
    ''' both grids have a row to read and write.
    ''' </summary>
    Private Sub GridStock_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridStock.CellDoubleClick
        Dim itembatchno As String
        Dim ExpDate As String
        Dim MrpRate As Double
        Dim lsysbatchid As String
        Dim lbatchid As String

        ' Guards the whole copy, so a stock row cannot overwrite the invoice line while AddMode is
        ' below vbNull.
        If AddMode >= vbNull Then
            ' The locals are reset to empty strings and 0 on each double-click. A column that
            ' holds DBNull in the stock row then writes a blank (or 0 for MRP) into the invoice
            ' line instead of keeping its old value.
            itembatchno = ""
            ExpDate = ""
            lbatchid = ""
            lsysbatchid = ""
            MrpRate = 0

            ' Double-clicking a column header raises the event with a RowIndex of -1, and the
            ' second check skips that case. Together the two checks stop the handler from reading
            ' a row that does not exist.
            If GridStock.RowCount > 0 Then
                If e.RowIndex >= 0 Then

                    ' Each source cell is tested for DBNull first, because Trim and Val are
                    ' applied only to real values. When the test is true the empty Then branch
                    ' leaves the default in place.
                    If IsDBNull(GridStock.Rows(e.RowIndex).Cells("itembatchno").Value) = True Then
                    Else
                        ' The string fields are trimmed so that padded database values do not
                        ' carry trailing spaces into the invoice line.
                        itembatchno = Trim(GridStock.Rows(e.RowIndex).Cells("itembatchno").Value)
                    End If

                    If IsDBNull(GridStock.Rows(e.RowIndex).Cells("MrpRate").Value) = True Then
                    Else
                        ' The MRP rate is converted with Val, which keeps the leading numeric part
                        ' of the cell text. Text that does not start with a number gives 0.
                        MrpRate = Val(GridStock.Rows(e.RowIndex).Cells("MrpRate").Value)
                    End If

                    If IsDBNull(GridStock.Rows(e.RowIndex).Cells("ExpDate").Value) = True Then
                    Else
                        ExpDate = Trim(GridStock.Rows(e.RowIndex).Cells("ExpDate").Value)
                    End If

                    If IsDBNull(GridStock.Rows(e.RowIndex).Cells("batchid").Value) = True Then
                    Else
                        lbatchid = Trim(GridStock.Rows(e.RowIndex).Cells("batchid").Value)
                    End If

                    If IsDBNull(GridStock.Rows(e.RowIndex).Cells("sysbatchid").Value) = True Then
                    Else
                        lsysbatchid = Trim(GridStock.Rows(e.RowIndex).Cells("sysbatchid").Value)
                    End If

                    ' The target is whichever DataGridView1 row is current, not a row matched by
                    ' item code. The user must therefore select the invoice line before
                    ' double-clicking the stock row.
                    If DataGridView1.Rows.Count > 0 Then
                        If DataGridView1.CurrentRow.Index >= 0 Then
                            ' The same five columns are written back under the same names they
                            ' were read from, so both grids need columns named itembatchno,
                            ' MrpRate, ExpDate, batchid and sysbatchid.
                            DataGridView1.CurrentRow.Cells("itembatchno").Value = itembatchno
                            DataGridView1.CurrentRow.Cells("MrpRate").Value = MrpRate
                            DataGridView1.CurrentRow.Cells("ExpDate").Value = ExpDate
                            DataGridView1.CurrentRow.Cells("batchid").Value = lbatchid
                            DataGridView1.CurrentRow.Cells("sysbatchid").Value = lsysbatchid
                        End If
                    End If

                End If
            End If
        End If

    End Sub
End Class
