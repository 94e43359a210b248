''' <summary>Save, edit and undo, cancel, copy.</summary>
Public Class SaveTests
    Private Shared Function Count(ByVal table As String, Optional ByVal condition As String = "1=1") As Integer
        ' The condition is pasted into the SQL as is; the default 1=1 counts every row of the
        ' table.
        Return CInt(Screen.Query("select count(*) from " & table & " where " & condition).Rows(0)(0))
    End Function

    ''' <summary>Saves a new return of two lines (items 101 from batch B-101A, and 103) with cartage.</summary>
    Private Shared Sub SaveReturn(ByVal s As Screen)
        s.NewDocument({"101", "2", "95"}, {"103", "5", "10"})
        s.ClickCell(0, "qty")
        s.Raise(s.Form.GridStock, "OnCellDoubleClick", New DataGridViewCellEventArgs(0, 1))
        s.Form.refno.Text = "CN-77"
        s.Form.cartcode.Text = "5101"
        s.Form.cartamnt.Text = "12"
        s.Click(s.Form.cmdSav)
    End Sub

    Private Shared Sub AssertBalancedLedger(ByVal vochno As String, ByVal stock As Double)
        ' The document number is passed as parameter @p0. Rows are ordered by tranno so the
        ' account order can be compared.
        Dim ledger As DataTable = Screen.Query("select acctcode, drcrtype, dramount, cramount from gltran where vochtype='PRT' and vochno=@p0 order by tranno", vochno)
        ' Three postings are expected: account 1301 credited with the stock value, party 2001
        ' debited, and cartage 5101 debited. Total credits must equal total debits.
        Assert.Equal({"1301", "2001", "5101"}, ledger.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("acctcode"))).ToArray())
        Assert.Equal({"C", "D", "D"}, ledger.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("drcrtype"))).ToArray())
        Assert.Equal(stock, CDbl(ledger.Rows(0)("cramount")))
        Assert.Equal(ledger.Rows.Cast(Of DataRow).Sum(Function(r) CDbl(r("cramount"))), ledger.Rows.Cast(Of DataRow).Sum(Function(r) CDbl(r("dramount"))))
    End Sub

    <Fact>
    Public Sub SaveWritesTheDocumentAndShowsItSaved()
        Using s As New Screen
            SaveReturn(s)
            ' A successful save shows no message box at all.
            Assert.Empty(s.Messages)
            ' The first PRT document of the branch takes 00000001, and the screen returns to view
            ' mode.
            Assert.Equal("00000001", s.Form.vochno.Text)
            Assert.True(s.Form.corrcode.ReadOnly)
            Assert.True(s.Form.cmdEdt.Enabled)

            Dim header As DataRow = Screen.Query("select * from glmast where brancode=1 and vochtype='PRT' and vochno='00000001'").Rows(0)
            Assert.Equal("CN-77", header("refno"))
            Assert.Equal("Alpha Suppliers", header("prtyname"))
            ' 2 x 95 = 190 less 17% tax on it (item 101): 222.30; 5 x 10 = 50; cartage 12.
            Assert.Equal(284.3, CDbl(header("salesamnt")))
            ' Each of the two lines gives one active stock row and one credit consumption row.
            Assert.Equal(2, Count("ictran", "vochno='00000001' and iscancel=0"))
            Assert.Equal(2, Count("ictrancns", "vochno='00000001' and drcrtype='C'"))
            ' The stock credit equals the header amount of 284.30.
            AssertBalancedLedger("00000001", 284.3)

            ' The saved document reads back: lines, totals, and the batch's balance less this return.
            Assert.Equal(2, s.Form.DataGridView1.Rows.Count)
            Assert.Equal("CN-77", s.Form.refno.Text)
            Assert.Equal(284.3, Val(s.Form.nnetamnt.Text), 2)
            s.Click(s.Form.cmdEdt)
            s.ClickCell(0, "qty")
            Dim batches As DataTable = CType(s.Form.GridStock.DataSource, DataTable)
            Assert.Equal(98.0, CDbl(batches.Select("itembatchno='B-101A'")(0)("Stock")))
        End Using
    End Sub

    <Fact>
    Public Sub SaveWithAYearTagKeepsToTheYearTables()
        Using s As New Screen
            For Each table As String In {"glaccts", "glmast", "gltran", "icloca", "icitems", "ictran", "ictrancns", "ictraninw"}
                ' Each table is moved to its 2026 name and an empty copy is left under the plain
                ' name, so only year-tagged reads and writes can find the data. exec_sql returns
                ' an empty string when the statements succeed.
                Assert.Equal("", exec_sql(dsnCompType, dsnCompStr, "drop table if exists " & table & "2026; rename table " & table & " to " & table & "2026; create table " & table & " like " & table & "2026"))
            Next
            ' sYearTag is shared state. The Finally resets it so later tests use the plain tables.
            sYearTag = "2026"
            Try
                SaveReturn(s)
                Assert.Empty(s.Messages)
                Assert.Equal("Alpha Suppliers", Screen.Query("select prtyname from glmast2026 where vochno='00000001'").Rows(0)(0))
                Assert.Equal(2, Count("ictrancns2026", "vochno='00000001'"))
                ' The plain tables stay empty, so the save wrote nothing outside the year tables.
                Assert.Equal(0, Count("glmast") + Count("ictrancns"))
                Assert.Equal(2, s.Form.DataGridView1.Rows.Count)
                s.Click(s.Form.cmdEdt)
                s.ClickCell(0, "qty")
                Dim batch As DataRow = CType(s.Form.GridStock.DataSource, DataTable).Select("itembatchno='B-101A'")(0)
                Assert.Equal(98.0, CDbl(batch("Stock")))
                ' The batch's cost rate of 95 is read back from the year inward table.
                Assert.Equal(95.0, CDbl(batch("costrate")))
            Finally
                sYearTag = ""
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub EachSaveCheckStopsTheSaveWithItsMessage()
        ' Each case pairs the expected message with a setup. The message must be the only dialog
        ' shown, and the save must write nothing.
        Dim cases As New List(Of Tuple(Of String, Action(Of Screen))) From {
            Tuple.Create(Of String, Action(Of Screen))("Document with Zero or Negative Quantity not acceptable, Document cannot be Saved!", Sub(s) s.NewDocument()),
            Tuple.Create(Of String, Action(Of Screen))("Document with Zero or Negative Quantity not acceptable, Document cannot be Saved!", Sub(s) s.NewDocument({"103", "0", "10"})),
            Tuple.Create(Of String, Action(Of Screen))("Invalid Party Code, Document cannot be Saved!", Sub(s)
                                                                                                               s.NewDocument({"103", "1", "10"})
                                                                                                               s.Form.corrcode.Text = ""
                                                                                                           End Sub),
            Tuple.Create(Of String, Action(Of Screen))("Invalid Cartage Code, Document cannot be Saved!", Sub(s)
                                                                                                                 s.NewDocument({"103", "1", "10"})
                                                                                                                 ' A cartage amount with no cartage code is refused.
                                                                                                                 s.Form.cartamnt.Text = "5"
                                                                                                             End Sub),
            Tuple.Create(Of String, Action(Of Screen))("Invalid Date", Sub(s)
                                                                           s.NewDocument({"103", "1", "10"})
                                                                           ' A date in 2020 is refused with "Invalid Date".
                                                                           s.Form.vochdate.Value = #6/1/2020#
                                                                       End Sub)}
        For Each check In cases
            ' Each case gets a fresh Screen, which reloads the sample database.
            Using s As New Screen
                check.Item2.Invoke(s)
                s.Click(s.Form.cmdSav)
                Assert.Equal({check.Item1}, s.Messages)
                Assert.Equal("**NEW**", s.Form.vochno.Text)
                Assert.Equal(0, Count("glmast"))
                Assert.Equal(0, Count("ictran"))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub NewNumbersFollowTheLastOfTheBranchAndTypeInNumberOrder()
        Using s As New Screen
            ' Branch 1's last PRT number is 00000009, even though it is cancelled. The PUR and
            ' branch 2 numbers are ignored, so the next number is 00000010.
            exec_sql(dsnCompType, dsnCompStr, "insert into glmast(brancode,vochtype,vochno,iscancel) values(1,'PRT','00000009',1),(1,'PUR','00000050',0),(2,'PRT','00000070',0)")
            s.NewDocument({"103", "1", "10"})
            s.Click(s.Form.cmdSav)
            Assert.Equal("00000010", s.Form.vochno.Text)
        End Using
    End Sub

    <Fact>
    Public Sub EditReplacesTheLinesUnderTheSameNumberAndUndoReloads()
        Using s As New Screen
            SaveReturn(s)
            s.Click(s.Form.cmdEdt)
            Assert.False(s.Form.corrcode.ReadOnly)
            s.Type(1, "qty", "7")
            s.Click(s.Form.cmdSav)
            Assert.Empty(s.Messages)
            Assert.Equal("00000001", s.Form.vochno.Text)
            ' The edit replaces the lines under the same header rather than adding a second
            ' document.
            Assert.Equal(1, Count("glmast"))
            Assert.Equal(2, Count("ictran"))
            Assert.Equal(9.0, CDbl(Screen.Query("select sum(qty) from ictran").Rows(0)(0)))
            Assert.Equal(2, Count("ictrancns"))
            AssertBalancedLedger("00000001", 304.3)

            s.Click(s.Form.cmdEdt)
            s.Type(1, "qty", "1")
            ' Undo discards the typed 1, reloads the saved quantity 7 and returns to view mode.
            s.Click(s.Form.cmdRev)
            Assert.True(s.Form.corrcode.ReadOnly)
            Assert.Equal(7.0, Val(s.Form.DataGridView1.Rows(1).Cells("qty").Value))
        End Using
    End Sub

    <Fact>
    Public Sub EditIsRefusedWhileTheDocumentsBatchIsInUse()
        Using s As New Screen
            SaveReturn(s)
            ' Stock from batch 103_X, entered by this return, is consumed by a later sale. The
            ' edit is refused with a message and the screen stays read-only.
            exec_sql(dsnCompType, dsnCompStr, "insert into ictraninw(brancode,vochtype,vochno,itemcode,sysbatchid,costqty,iscancel) values(1,'PRT','00000001',103,'103_X',5,0)")
            exec_sql(dsnCompType, dsnCompStr, "insert into ictrancns(brancode,vochtype,vochno,itemcode,sysbatchid,qty,iscancel) values(1,'SLS','00000004',103,'103_X',1,0)")
            s.Click(s.Form.cmdEdt)
            Assert.Equal({"Item - System Batch is in used, cannot edit/delete this Record"}, s.Messages)
            Assert.True(s.Form.corrcode.ReadOnly)
        End Using
    End Sub

    <Fact>
    Public Sub CancelFlagsTheDocumentAfterYesAndNoLeavesIt()
        Using s As New Screen
            SaveReturn(s)
            ' Answering No to the confirmation leaves the header and all three ledger rows
            ' untouched.
            s.Answer(Screen.Reply(DialogResult.No))
            s.Click(s.Form.cmdDel)
            Assert.Equal(0, Count("glmast", "iscancel=1"))
            Assert.Equal(3, Count("gltran"))

            s.Answer(Screen.Reply(DialogResult.Yes))
            ' Answering Yes flags the header (with the cancelling user) and both lines as
            ' cancelled, and deletes the consumption and ledger rows. The message text is kept as
            ' the screen shows it.
            s.Click(s.Form.cmdDel)
            Assert.Equal("Document Cancelled Seccessfully!", s.Messages.Last())
            Assert.Equal(1, Count("glmast", "iscancel=1 and cancuser='ADMIN'"))
            Assert.Equal(2, Count("ictran", "iscancel=1"))
            Assert.Equal(0, Count("ictrancns"))
            Assert.Equal(0, Count("gltran"))

            ' A reloaded cancelled document shows its marker and disables edit, cancel and print.
            s.Answer(Screen.Pick("00000001"))
            s.Click(s.Form.cmdFind)
            Assert.True(s.Form.isCancel.Visible)
            Assert.False(s.Form.cmdEdt.Enabled)
            Assert.False(s.Form.cmdDel.Enabled)
            Assert.False(s.Form.cmdPrint.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub CancelThatFailsKeepsTheStockAndLedgerRowsAndSaysSo()
        Using s As New Screen
            SaveReturn(s)
            ' The trigger makes any update of glmast fail with its own text. The screen reports
            ' that text, and the stock and ledger rows are still present afterwards.
            exec_sql(dsnCompType, dsnCompStr, "create trigger glmast_locked before update on glmast for each row signal sqlstate '45000' set message_text='glmast is locked'")
            s.Answer(Screen.Reply(DialogResult.Yes))
            s.Click(s.Form.cmdDel)
            Assert.Equal("Cancellation Failed ...... glmast is locked", s.Messages.Last())
            Assert.Equal(0, Count("glmast", "iscancel=1"))
            Assert.Equal(2, Count("ictrancns"))
            Assert.Equal(3, Count("gltran"))
        End Using
    End Sub

    <Fact>
    Public Sub CopyMakesANewDocumentWithTheSameLines()
        Using s As New Screen
            SaveReturn(s)
            ' Copy starts a new document with the loaded lines. Saving it gives number 00000002
            ' and the same ledger total of 284.30.
            s.Click(s.Form.cmdCopy)
            Assert.Equal("**NEW**", s.Form.vochno.Text)
            Assert.Equal(2, s.Form.DataGridView1.Rows.Count)
            s.Click(s.Form.cmdSav)
            Assert.Equal("00000002", s.Form.vochno.Text)
            Assert.Equal(2, Count("ictran", "vochno='00000002'"))
            AssertBalancedLedger("00000002", 284.3)
        End Using
    End Sub
End Class
