Namespace CodeHelper

    ''' <summary>
    ''' Session values, set at start from the settings, and the lookup list that the screens open
    ''' on their code fields.
    ''' </summary>
    Public Module CodeFunctions
        ''' <summary>Suffix of the table names; "" for the current year's tables.</summary>
        Public sYearTag As String = ""
        Public sUserId As String = ""
        ''' <summary>Date format of the screens' date values; CDate reads it back.</summary>
        Public sDTDefaultFMT As String = "yyyy-MM-dd"
        ''' <summary>Date format of dates written into SQL text.</summary>
        Public sDtQuery As String = "yyyy-MM-dd"
        ''' <summary>How many days back browsing reaches; 0 means no limit.</summary>
        Public sReportLimitDays As Integer = 0
        Public scompnameprint As String = ""

        ''' <summary>Scratch tables of the screens' grid checks.</summary>
        Public msdatatable As DataTable
        Public msdatatable2 As DataTable
        Public msdatatable3 As DataTable
        Public msdatatable4 As DataTable

        ''' <summary>
        ''' Opens a modal list of the codes of one field and returns the picked row's returnfield,
        ''' or "" when nothing is picked. For vochno, value is the voucher type.
        ''' </summary>
        Public Function HelpShow(ByVal field As String, ByVal formName As String, ByVal value As String, ByVal returnfield As String, ByVal brancode As Integer, ByVal extra As String) As String
            Dim live As String = "(iscancel is null or iscancel<=0) and (inactive is null or inactive<=0)"
            Dim sql As String
            Select Case LCase(field)
                Case "acctcode"
                    sql = "select acctcode, acctdesc from glaccts" & sYearTag & " where brancode=@p0 order by acctcode"
                Case "locacode"
                    sql = "select locacode, locadesc from icloca" & sYearTag & " where brancode=@p0 and " & live & " order by locacode"
                Case "itemcode"
                    sql = "select itemcode, itemdesc, pkngunit from icitems" & sYearTag & " where " & live & " order by itemcode"
                Case "brancode"
                    sql = "select brancode, brandesc from adbranch order by brancode"
                Case "vochno"
                    sql = "select vochno, vochdate, prtyname from glmast" & sYearTag & " where brancode=@p0 and vochtype=@p1 order by vochno"
                Case Else
                    Return ""
            End Select
            Using list As New HelpForm(getdata(dsnCompType, dsnCompStr, sql, brancode, value))
                If list.ShowDialog() = DialogResult.OK AndAlso list.Grid.CurrentRow IsNot Nothing Then
                    Return Convert.ToString(list.Grid.CurrentRow.Cells(returnfield).Value)
                End If
            End Using
            Return ""
        End Function

        ''' <summary>Adds the OK and Cancel buttons of a small modal dialog.</summary>
        Friend Sub AddDialogButtons(ByVal dialog As Form)
            Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            bar.Controls.Add(cancel)
            bar.Controls.Add(ok)
            dialog.Controls.Add(bar)
            dialog.AcceptButton = ok
            dialog.CancelButton = cancel
            dialog.StartPosition = FormStartPosition.CenterParent
        End Sub
    End Module

    ''' <summary>The lookup list of HelpShow: a double-click or OK picks the current row.</summary>
    Friend Class HelpForm
        Inherits Form

        Friend ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False}

        Public Sub New(ByVal rows As DataTable)
            Text = "Lookup"
            Size = New Size(600, 400)
            Controls.Add(Grid)
            AddDialogButtons(Me)
            Grid.DataSource = rows
            AddHandler Grid.CellDoubleClick, Sub(sender, e) If e.RowIndex >= 0 Then DialogResult = DialogResult.OK
        End Sub
    End Class

End Namespace
