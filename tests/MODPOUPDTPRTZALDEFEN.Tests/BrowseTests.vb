''' <summary>Browse, print, switch branch and close.</summary>
Public Class BrowseTests
    ''' <summary>Three saved returns of branch 1 (and others that browsing must pass over).</summary>
    Private Shared Sub AddVouchers()
        ' Five headers: three PRT returns of branch 1 numbered 00000001 to 00000003, one PUR in
        ' branch 1, and one PRT in branch 2. The last two share party 2001 or a nearby number, so
        ' only the branch and type filters keep them out of the browse order.
        exec_sql(dsnCompType, dsnCompStr, "insert into glmast(brancode,vochtype,vochno,vochdate,corrcode,iscancel) values" &
                 "(1,'PRT','00000001','2026-02-01','2001',0),(1,'PRT','00000002','2026-02-02','2002',0),(1,'PRT','00000003','2026-02-03','2001',0)," &
                 "(1,'PUR','00000004','2026-02-04','2001',0),(2,'PRT','00000005','2026-02-05','2001',0)")
    End Sub

    <Fact>
    Public Sub FindLoadsThePickAndCancelKeepsTheDocument()
        Using s As New Screen
            AddVouchers()
            ' Answers are queued before the click. The dialog timer hands the next modal form the
            ' front of the queue, and Pick selects the lookup row whose first cell is the code,
            ' then presses the form's accept button.
            s.Answer(Screen.Pick("00000002"))
            s.Click(s.Form.cmdFind)
            Assert.Equal("00000002", s.Form.vochno.Text)
            Assert.Equal("Beta Traders", s.Form.prtyname.Text)
            Assert.True(s.Form.cmdEdt.Enabled)

            ' A cancelled lookup must leave the loaded document on screen rather than clear it.
            s.Answer(Screen.Reply(DialogResult.Cancel))
            s.Click(s.Form.cmdFind)
            Assert.Equal("00000002", s.Form.vochno.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PreviousAndNextStepThroughTheBranchAndTypeAndStopAtTheEnds()
        Using s As New Screen
            AddVouchers()
            s.Answer(Screen.Pick("00000002"))
            s.Click(s.Form.cmdFind)
            Dim seen As New List(Of String)
            ' From 00000002: Next goes to 00000003. Next again stays there, because 00000004 is
            ' PUR and 00000005 is in branch 2. Prev goes to 00000002 and then 00000001, and a last
            ' Prev stays at 00000001, the first document.
            For Each button As ToolStripItem In {s.Form.cmdNext, s.Form.cmdNext, s.Form.cmdPrev, s.Form.cmdPrev, s.Form.cmdPrev}
                s.Click(button)
                seen.Add(s.Form.vochno.Text)
            Next
            Assert.Equal({"00000003", "00000003", "00000002", "00000001", "00000001"}, seen)
        End Using
    End Sub

    ''' <summary>Saves a return of one line and opens its printout; returns the page.</summary>
    Private Shared Function PrintedPage(ByVal s As Screen, ByVal setup As Action) As String
        ' One line of item 103 with quantity 4 at rate 25 gives an amount of 100. The page is
        ' expected to show this as 4.0000 and 100.00.
        s.NewDocument({"103", "4", "25"})
        ' Setup runs after the lines are typed and before the save, so header fields it changes
        ' are saved and printed.
        setup()
        s.Click(s.Form.cmdSav)
        Dim page As String = Nothing
        ' This answer is queued only after the save. It reads the report browser's HTML into the
        ' captured variable before closing the window.
        s.Answer(Sub(dialog)
                     page = CType(dialog, ShowHTMLRpt).WebBrowser1.DocumentText
                     dialog.Close()
                 End Sub)
        s.Click(s.Form.cmdPrint)
        Return page
    End Function

    <Fact>
    Public Sub PrintShowsTheDocumentsPage()
        Using s As New Screen
            Dim page As String = PrintedPage(s, Sub() s.Form.cartcode.Text = "")
            ' The only dialog recorded is the report window, shown by its type name, so the save
            ' itself raised no message box.
            Assert.Equal({"ShowHTMLRpt"}, s.Messages)
            For Each part As String In {"Demo Trading Company", "Purchase Returns", "2001", "Alpha Suppliers", "12 Mill Road", "555-0101",
                                        "1 - PRT - 00000001", "Bandage Roll", "4.0000", "100.00", "Bill Amount : "}
                Assert.Contains(part, page)
            Next
            Assert.DoesNotContain("Less: Discount%", page)
            Assert.DoesNotContain("Add: Cartage", page)
        End Using
    End Sub

    <Fact>
    Public Sub PrintAddsTheDiscountAndCartageRowsWhenTheyAreNotZero()
        Using s As New Screen
            ' Discount is 10% of 100, which is 10, and cartage is 7.50. The total is 100 - 10 +
            ' 7.50 = 97.50.
            Dim page As String = PrintedPage(s, Sub()
                                                    s.Form.invdiscp.Text = "10"
                                                    s.Form.cartcode.Text = "5101"
                                                    s.Form.cartamnt.Text = "7.5"
                                                End Sub)
            Assert.Contains("Less: Discount% : 10", page)
            Assert.Contains("Add: Cartage : ", page)
            Assert.Contains("7.50", page)
            Assert.Contains("97.50", page)
        End Using
    End Sub

    <Fact>
    Public Sub SwitchBranchSetsTheBranchAndCancelChangesNothing()
        Using s As New Screen
            ' Cancelling the branch dialog keeps branch 1 and its label.
            s.Answer(Screen.Reply(DialogResult.Cancel))
            s.Click(s.Form.cmdSwBranch)
            Assert.Equal("1 - Head Office", s.Form.cmdSwBranch.Text)

            AddVouchers()
            s.Answer(Screen.Pick("2"))
            s.Click(s.Form.cmdSwBranch)
            Assert.Equal("2 - City Branch", s.Form.cmdSwBranch.Text)
            Assert.Equal("2", s.Form.brancode.Text)
            ' After the switch the screen is still in view mode, so the party box stays read-only.
            Assert.True(s.Form.corrcode.ReadOnly)
            s.Answer(Screen.Pick("00000005"))
            s.Click(s.Form.cmdFind)
            ' Document 00000005 has party 2001, but in branch 2 that code shows the city party's
            ' name.
            Assert.Equal("Alpha Suppliers (City)", s.Form.prtyname.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CloseAndBothExitItemsCloseTheScreen()
        ' Each exit item gets a fresh Screen, because a click that closes the form disposes it.
        For Each pick As Func(Of POUpdtPRT, ToolStripItem) In New Func(Of POUpdtPRT, ToolStripItem)() {Function(f As POUpdtPRT) f.cmdExt, Function(f As POUpdtPRT) f.ExitToolStripMenuItem, Function(f As POUpdtPRT) f.ExitToolStripMenuItem2}
            Using s As New Screen
                s.Click(pick(s.Form))
                Assert.True(s.Form.IsDisposed)
            End Using
        Next
    End Sub
End Class
