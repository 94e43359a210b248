''' <summary>
''' Accounting functions of the vouchers: open periods, voucher numbers and the ledger rows
''' (gltran) that a saved voucher posts.
''' </summary>
Public Module iAccFuncs
    ''' <summary>The stock account that the lines of a voucher post to, set at start from the settings.</summary>
    Public sStockAcct As String = ""

    Private Const VoucherKey As String = " where brancode=@p0 and vochtype=@p1 and vochno=@p2"

    ''' <summary>True when the date lies in an accounting period of glperiod that is not closed.</summary>
    Public Function ChckPerd(ByVal vochdate As Date) As Boolean
        Return getdata(dsnCompType, dsnCompStr, "select 1 from glperiod where @p0 between perdfrom and perdto and (isclosed is null or isclosed<=0)", vochdate.Date).Rows.Count > 0
    End Function

    ''' <summary>
    ''' The next voucher number of the branch and type: eight digits, zero padded, so that text
    ''' order is number order. Cancelled vouchers keep their numbers.
    ''' </summary>
    Public Function ChckGLVno(ByVal vochdate As Date, ByVal vochtype As String, ByVal brancode As String) As String
        Dim last As DataTable = getdata(dsnCompType, dsnCompStr, "select max(vochno) from glmast" & sYearTag & " where brancode=@p0 and vochtype=@p1", Val(brancode), vochtype)
        Return Format(Amount(last.Rows(0)(0)) + 1, "00000000")
    End Function

    ''' <summary>
    ''' Rewrites the voucher's gltran rows from its saved header and lines as a balanced entry: the
    ''' stock account takes the sum of the lines' landed cost (itemconsprice), the party the bill
    ''' less cartage, and the cartage account the cartage. PUR debits stock; any other type
    ''' credits it, as its lines' drcrtype does, and the other two take the opposite side.
    ''' </summary>
    Public Sub GenrGLLink(ByVal brancode As String, ByVal vochtype As String, ByVal vochno As String)
        RemoveGLLink(brancode, vochtype, vochno)
        Dim header As DataTable = getdata(dsnCompType, dsnCompStr, "select vochdate, corrcode, cartcode, cartamnt, salesamnt from glmast" & sYearTag & VoucherKey, Val(brancode), vochtype, vochno)
        If header.Rows.Count = 0 Then Exit Sub
        Dim lines As DataTable = getdata(dsnCompType, dsnCompStr, "select sum(itemconsprice) from ictran" & sYearTag & VoucherKey & " and (iscancel is null or iscancel<=0)", Val(brancode), vochtype, vochno)
        Dim stockSide As String = IIf(vochtype = "PUR", "D", "C")
        Dim otherSide As String = IIf(stockSide = "D", "C", "D")
        Dim cartage As Double = Amount(header.Rows(0)("cartamnt"))
        Dim tranno As Integer = 0
        With header.Rows(0)
            For Each post As Object() In {New Object() {sStockAcct, stockSide, Amount(lines.Rows(0)(0))},
                                          New Object() {.Item("corrcode"), otherSide, Amount(.Item("salesamnt")) - cartage},
                                          New Object() {.Item("cartcode"), otherSide, cartage}}
                Dim amnt As Double = Math.Round(CDbl(post(2)), 2)
                If amnt = 0 OrElse Len(Trim(Convert.ToString(post(0)))) = 0 Then Continue For
                tranno = tranno + 1
                exec_sql(dsnCompType, dsnCompStr, "insert into gltran" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,acctcode,drcrtype,dramount,cramount,iscancel) values(@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,0)",
                         Val(brancode), vochtype, vochno, .Item("vochdate"), tranno, post(0), post(1), IIf(post(1) = "D", amnt, 0), IIf(post(1) = "C", amnt, 0))
            Next
        End With
    End Sub

    ''' <summary>Removes the voucher's gltran rows.</summary>
    Public Sub RemoveGLLink(ByVal brancode As String, ByVal vochtype As String, ByVal vochno As String)
        exec_sql(dsnCompType, dsnCompStr, "delete from gltran" & sYearTag & VoucherKey, Val(brancode), vochtype, vochno)
    End Sub

    Private Function Amount(ByVal value As Object) As Double
        Return If(IsDBNull(value), 0.0, CDbl(value))
    End Function
End Module
