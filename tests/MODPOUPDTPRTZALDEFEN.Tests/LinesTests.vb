''' <summary>Document lines, party and cartage accounts, the stock panel.</summary>
Public Class LinesTests
    Private Shared Function Cell(ByVal s As Screen, ByVal row As Integer, ByVal column As String) As Double
        ' Val reads the leading number of the cell's value, so formatted text such as "137.42"
        ' compares as a Double.
        Return Val(s.Form.DataGridView1.Rows(row).Cells(column).Value)
    End Function

    <Fact>
    Public Sub NewDocumentTakesLinesAndComputesTheAmountChain()
        Using s As New Screen
            ' New puts the screen into entry mode: the number is the placeholder "**NEW**", the
            ' date is today, and the party box and grid become editable.
            s.Click(s.Form.cmdNew)
            Assert.Equal("**NEW**", s.Form.vochno.Text)
            Assert.Equal(Today, s.Form.vochdate.Value.Date)
            Assert.False(s.Form.corrcode.ReadOnly)
            Assert.False(s.Form.DataGridView1.ReadOnly)

            s.Form.BAdd1.PerformClick()
            ' Type edits through the grid's editing control and ends the edit, so the screen's own
            ' cell handling fills the store description.
            s.Type(0, "locacode", "1")
            Assert.Equal("Main Store", s.Form.DataGridView1.Rows(0).Cells("locadesc").Value)
            s.Type(0, "itemcode", "101")
            With s.Form.DataGridView1.Rows(0)
                Assert.Equal("Paracetamol 500mg", .Cells("itemdesc").Value)
                Assert.Equal("BOX", .Cells("pkngunit").Value)
                Assert.Equal("Y", .Cells("itemexpiry").Value)
                Assert.Equal(17.0, Val(.Cells("staxpct").Value))
            End With
            s.Type(0, "qty", "10")
            s.Type(0, "rate", "12.345")
            s.Type(0, "discpct", "5")
            ' 10 x 12.345 = 123.45; 5% gives 6.1725, rounded to whole units: 6; 17% tax on 117.45 = 19.97.
            Assert.Equal(123.45, Cell(s, 0, "amount"))
            Assert.Equal(6.0, Cell(s, 0, "discamnt"))
            Assert.Equal(19.97, Cell(s, 0, "staxamnt"))
            ' Net is 123.45 - 6 + 19.97 = 137.42. With no invoice discount or cartage, the line's
            ' cost price equals its net, and the header net is this one line.
            Assert.Equal(137.42, Cell(s, 0, "netamnt"))
            Assert.Equal(137.42, Cell(s, 0, "itemconsprice"))
            Assert.Equal(137.42, Val(s.Form.nnetamnt.Text))

            ' One row is added and one removed, leaving the first line in place.
            s.Form.BAdd1.PerformClick()
            Assert.Equal(2, s.Form.DataGridView1.Rows.Count)
            s.Form.BDel1.PerformClick()
            Assert.Equal(1, s.Form.DataGridView1.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub UnknownCodesAreFlaggedAndQuestionMarkOrButtonOpensTheLookup()
        Using s As New Screen
            s.Click(s.Form.cmdNew)
            s.Form.BAdd1.PerformClick()
            ' Store 3 and item 999 are not in the sample data. The message goes to the status box,
            ' not a dialog, and the item description resets to a single space.
            s.Type(0, "locacode", "3")
            Assert.Equal("Invalid Code, please enter a valid one!", s.Form.txtMessage.Text)
            s.Type(0, "itemcode", "999")
            Assert.Equal("Invalid Code, please enter a valid one!", s.Form.txtMessage.Text)
            Assert.Equal(" ", s.Form.DataGridView1.Rows(0).Cells("itemdesc").Value)

            s.Answer(Screen.Pick("2"))
            ' Typing "?" opens the store lookup, and the queued Pick chooses code 2.
            s.Type(0, "locacode", "?")
            Assert.Equal("2", s.Form.DataGridView1.Rows(0).Cells("locacode").Value)
            Assert.Equal("Back Store", s.Form.DataGridView1.Rows(0).Cells("locadesc").Value)

            s.Answer(Screen.Pick("102"))
            s.Type(0, "itemcode", "?")
            Assert.Equal("Cough Syrup 120ml", s.Form.DataGridView1.Rows(0).Cells("itemdesc").Value)

            s.Answer(Screen.Pick("103"))
            ' The item's lookup button cell opens the same lookup. A valid pick clears the status
            ' message back to a space.
            s.ClickCell(0, "h_itemcode")
            Assert.Equal("Bandage Roll", s.Form.DataGridView1.Rows(0).Cells("itemdesc").Value)
            Assert.Equal(" ", s.Form.txtMessage.Text)
        End Using
    End Sub

    <Fact>
    Public Sub NegativeQuantityOrRateIsRefused()
        Using s As New Screen
            s.NewDocument({"103", "2", "10"})
            ' Negative entries are refused, so quantity 2 and rate 10 remain: the amount is 20 and
            ' the header amount is 20.
            s.Type(0, "qty", "-5")
            s.Type(0, "rate", "-1")
            Assert.Equal(20.0, Cell(s, 0, "amount"))
            Assert.Equal(20.0, Val(s.Form.tamount.Text))
        End Using
    End Sub

    <Fact>
    Public Sub InvoiceDiscountAndCartageSpreadOverTheLinesWithTheLastTakingTheRest()
        Using s As New Screen
            ' Three equal lines of 1 x 100, so invoice-level amounts split by thirds.
            s.NewDocument({"103", "1", "100"}, {"103", "1", "100"}, {"103", "1", "100"})
            s.Form.invdisca.Text = "10"
            s.Form.cartamnt.Text = "20"
            ' Discount 10 over three lines of 100: -3.33, -3.33, -3.34; cartage 20: 6.67, 6.67, 6.66.
            Assert.Equal(3.34, Cell(s, 0, "othramnt"), 2)
            Assert.Equal(3.34, Cell(s, 1, "othramnt"), 2)
            Assert.Equal(3.32, Cell(s, 2, "othramnt"), 2)
            Assert.Equal(103.34, Cell(s, 0, "itemconsprice"), 2)
            ' Net is 300 - 10 + 20 = 310.
            Assert.Equal(310.0, Val(s.Form.nnetamnt.Text), 2)

            ' Entering a discount percent recomputes the amount as 5% of 300, which is 15. Net
            ' becomes 300 - 15 + 20 = 305, and the line cost prices still add up to exactly the
            ' header net.
            s.Form.invdiscp.Text = "5"
            Assert.Equal(15.0, Val(s.Form.invdisca.Text))
            Assert.Equal(305.0, Val(s.Form.nnetamnt.Text), 2)
            Assert.Equal(305.0, Enumerable.Range(0, 3).Sum(Function(i) Cell(s, i, "itemconsprice")), 2)
        End Using
    End Sub

    <Fact>
    Public Sub PartyAndCartageAccountsComeFromTheLookupAndFillTheirBoxes()
        Using s As New Screen
            s.Click(s.Form.cmdNew)
            s.Answer(Screen.Pick("2002"))
            ' F2 in the party box opens the account lookup. Leaving the box then fills the name,
            ' address and phone from the picked account.
            s.Raise(s.Form.corrcode, "OnKeyDown", New KeyEventArgs(Keys.F2))
            s.Raise(s.Form.corrcode, "OnLostFocus", EventArgs.Empty)
            Assert.Equal("2002", s.Form.corrcode.Text)
            Assert.Equal("Beta Traders", s.Form.prtyname.Text)
            Assert.Equal("7 Harbour Street", s.Form.address.Text)
            Assert.Equal("555-0102", s.Form.telno.Text)

            s.Answer(Screen.Pick("5101"))
            ' The cartage lookup button works the same way for the cartage account and its
            ' description.
            s.Form.h_cartcode.PerformClick()
            s.Raise(s.Form.cartcode, "OnLostFocus", EventArgs.Empty)
            Assert.Equal("5101", s.Form.cartcode.Text)
            Assert.Equal("Cartage Outward", s.Form.cartdesc.Text)

            ' A cancelled party lookup keeps the current code.
            s.Answer(Screen.Reply(DialogResult.Cancel))
            s.Form.h_corrcode.PerformClick()
            Assert.Equal("2002", s.Form.corrcode.Text)

            s.Form.corrcode.Text = "9999"
            s.Raise(s.Form.corrcode, "OnLostFocus", EventArgs.Empty)
            ' Earlier lookups are also recorded in Messages, so only the last entry is the error
            ' box shown for unknown code 9999.
            Assert.Equal("Invalid Code, Please re-enter correct one!", s.Messages.Last())
        End Using
    End Sub

    <Fact>
    Public Sub StockPanelShowsTheItemsBatchesAndADoubleClickCopiesOne()
        Using s As New Screen
            ' A sale of 30 from batch B-101A is recorded as consumption, which the stock panel
            ' subtracts from that batch's inward quantity.
            exec_sql(dsnCompType, dsnCompStr, "insert into ictrancns(brancode,vochtype,vochno,itemcode,itembatchno,mrprate,expdate,batchid,sysbatchid,qty,iscancel) values(1,'SLS','1',101,'B-101A',120,'20271231','101_20271231','101_20260110090000',30,0)")
            s.NewDocument({"101", "1", "95"})
            Assert.True(s.Form.GridStock.Visible)
            Dim batches As DataTable = CType(s.Form.GridStock.DataSource, DataTable)
            Assert.Equal({"B-101B", "B-101A"}, batches.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("itembatchno"))).ToArray())
            Assert.Equal({40.0, 70.0}, batches.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("Stock"))).ToArray())
            ' The panel total is the sum of the batch balances: 40 + 70 = 110.
            Assert.Equal(110.0, Val(s.Form.stockqty.Text))

            s.Raise(s.Form.GridStock, "OnCellDoubleClick", New DataGridViewCellEventArgs(0, 1))
            With s.Form.DataGridView1.Rows(0)
                Assert.Equal("B-101A", .Cells("itembatchno").Value)
                Assert.Equal(120.0, Val(.Cells("mrprate").Value))
                Assert.Equal("20271231", .Cells("expdate").Value)
                Assert.Equal("101_20271231", .Cells("batchid").Value)
                Assert.Equal("101_20260110090000", .Cells("sysbatchid").Value)
            End With

            ' A purchase that brought the same batch in on two lines: each inward row counts once.
            exec_sql(dsnCompType, dsnCompStr, "insert into ictraninw(brancode,vochtype,vochno,itemcode,itembatchno,mrprate,expdate,batchid,sysbatchid,costqty,costrate,iscancel) values(1,'PUR','00000001',101,'B-101A',120,'20271231','101_20271231','101_20260110090000',20,95,0)")
            ' Clicking the quantity cell refreshes the panel from the database. B-101A goes from
            ' 70 to 70 + 20 = 90, while B-101B stays at 40.
            s.ClickCell(0, "qty")
            batches = CType(s.Form.GridStock.DataSource, DataTable)
            Assert.Equal({40.0, 90.0}, batches.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("Stock"))).ToArray())
        End Using
    End Sub
End Class
