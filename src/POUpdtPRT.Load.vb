Partial Public Class POUpdtPRT
    Inherits System.Windows.Forms.Form

    Private Sub POUpdtPRT_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The screen opens on the branch of the settings, on Purchase Returns, in view mode. No
        ' rights store exists, so every right is granted.
        vochtype.Text = "PRT"
        brancode.Text = AppSettings("BranchCode").Value
        Dim branches As DataTable = GetADBranches(brancode.Text)
        cmdSwBranch.Text = CStr(Val(brancode.Text)) & " - " & If(branches.Rows.Count > 0, Trim(Convert.ToString(branches.Rows(0)("brandesc"))), "")
        mCurrDate = Today
        AlowAdd = True : AlowEdt = True : AlowDel = True : AlowPrnt = True
        AddMode = vbEmpty : CurRec = vbEmpty
        InitReco()
    End Sub

    Private Sub InitReco()
        ' In view mode the voucher in vochno is current (vbNull) when it exists for the branch and
        ' type, else there is none (vbEmpty).
        If AddMode = vbEmpty Then
            mQuery = "select vochno from glmast" & sYearTag & " where brancode=@p0 and vochtype=@p1 and vochno=@p2"
            CurRec = If(getdata(dsnCompType, dsnCompStr, mQuery, Val(brancode.Text), vochtype.Text, vochno.Text).Rows.Count > 0, vbNull, vbEmpty)
        End If
        RefrForm()
        ActiForm()
    End Sub

End Class
