' The tests run one at a time: they share the screen's database and one display.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens the Purchase Returns screen the way Sub Main does (settings first, then the form), on a
''' freshly loaded sample database, and plays the user's part: clicks, typing into the grid, and
''' answering each dialog that the screen opens. A dialog with no answer queued is cancelled, so
''' no test ever waits for a person.
''' </summary>
Friend NotInheritable Class Screen
    Implements IDisposable

    Public ReadOnly Form As POUpdtPRT
    ''' <summary>The text of every message box shown, and the type name of every other dialog.</summary>
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly answers As New Queue(Of Action(Of Form))
    Private WithEvents DialogTimer As New Timer With {.Interval = 50}

    Public Sub New()
        Program.LoadSettings()
        ResetDatabase()
        Form = New POUpdtPRT()
        Form.Show()
        Application.DoEvents()
        DialogTimer.Start()
    End Sub

    Private Shared Sub ResetDatabase()
        For Each script As String In {"schema.sql", "sample.sql"}
            Dim sql As String = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "db", script))
            Assert.Equal("", exec_sql(dsnCompType, dsnCompStr, sql))
        Next
    End Sub

    Public Shared Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        Return getdata(dsnCompType, dsnCompStr, sql, values)
    End Function

    ''' <summary>The next dialog that the screen opens gets this answer.</summary>
    Public Sub Answer(ByVal reply As Action(Of Form))
        answers.Enqueue(reply)
    End Sub

    Public Shared Function Pick(ByVal code As String) As Action(Of Form)
        Return Sub(dialog)
                   Dim grid As DataGridView = dialog.Controls.OfType(Of DataGridView)().Single()
                   grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) Convert.ToString(r.Cells(0).Value) = code).Cells(0)
                   CType(dialog.AcceptButton, Button).PerformClick()
               End Sub
    End Function

    Public Shared Function Reply(ByVal result As DialogResult) As Action(Of Form)
        Return Sub(dialog) dialog.DialogResult = result
    End Function

    Public Sub Click(ByVal button As ToolStripItem)
        button.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Types text into a cell of the lines grid and leaves the cell, as a user does.</summary>
    Public Sub Type(ByVal row As Integer, ByVal column As String, ByVal text As String)
        Dim grid As DataGridView = Form.DataGridView1
        grid.CurrentCell = grid.Rows(row).Cells(column)
        grid.BeginEdit(True)
        grid.EditingControl.Text = text
        grid.EndEdit()
        Application.DoEvents()
    End Sub

    ''' <summary>Clicks a cell of a grid (the lines grid unless another is named): CellClick, then Click.</summary>
    Public Sub ClickCell(ByVal row As Integer, ByVal column As String, Optional ByVal grid As DataGridView = Nothing)
        grid = If(grid, Form.DataGridView1)
        Dim cell As DataGridViewCell = grid.Rows(row).Cells(column)
        If grid Is Form.DataGridView1 Then grid.CurrentCell = cell
        Raise(grid, "OnCellClick", New DataGridViewCellEventArgs(cell.ColumnIndex, row))
        Raise(grid, "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>Raises a control's event the way the control itself does, through its On... method.</summary>
    Public Sub Raise(ByVal control As Control, ByVal onMethod As String, ByVal args As EventArgs)
        control.GetType().GetMethod(onMethod, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, {args.GetType()}, Nothing).Invoke(control, {args})
        Application.DoEvents()
    End Sub

    ''' <summary>A new document with one line per (item, qty, rate), party 2001, lines in store 1.</summary>
    Public Sub NewDocument(ByVal ParamArray lines()() As String)
        Click(Form.cmdNew)
        Form.corrcode.Text = "2001"
        Raise(Form.corrcode, "OnLostFocus", EventArgs.Empty)
        For Each line As String() In lines
            Form.BAdd1.PerformClick()
            Dim row As Integer = Form.DataGridView1.Rows.Count - 1
            Type(row, "locacode", "1")
            Type(row, "itemcode", line(0))
            Type(row, "qty", line(1))
            Type(row, "rate", line(2))
        Next
    End Sub

    Private Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs) Handles DialogTimer.Tick
        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot Form AndAlso f.Modal AndAlso f.Visible).ToList()
            Dim text As Object = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)?.GetValue(dialog)
            Messages.Add(If(text, dialog.GetType().Name))
            If answers.Count > 0 Then answers.Dequeue()(dialog) Else dialog.DialogResult = DialogResult.Cancel
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form goes first: a box that it still shows on its way out is answered too.
        Form.Dispose()
        DialogTimer.Stop()
        DialogTimer.Dispose()
    End Sub
End Class
