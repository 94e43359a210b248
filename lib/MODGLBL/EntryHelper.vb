Namespace EntryHelper

    ''' <summary>The value that the date picker opens on and gives back, and whether it gave one.</summary>
    Public Module EntryFunctions
        ''' <summary>yyyy-MM-dd when ADPickDate opens; dd-MM-yyyy after OK.</summary>
        Public sPickDate As String = ""
        Public IsPickDate As Boolean
    End Module

    ''' <summary>A small date dialog: on OK it writes the date to sPickDate and sets IsPickDate.</summary>
    Public Class ADPickDate
        Inherits Form

        Private ReadOnly picker As New DateTimePicker With {.Dock = DockStyle.Top, .Format = DateTimePickerFormat.Custom, .CustomFormat = "dd-MM-yyyy"}

        Public Sub New()
            Text = "Pick Date"
            Size = New Size(260, 110)
            Dim opening As Date
            If Date.TryParseExact(sPickDate, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, opening) Then picker.Value = opening
            Controls.Add(picker)
            AddDialogButtons(Me)
        End Sub

        Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
            If DialogResult = DialogResult.OK Then
                sPickDate = Format(picker.Value, "dd-MM-yyyy")
                IsPickDate = True
            End If
            MyBase.OnFormClosed(e)
        End Sub
    End Class

    ''' <summary>The report dialog: the page is given to WebBrowser1.</summary>
    Public Class ShowHTMLRpt
        Inherits Form

        Public ReadOnly WebBrowser1 As New PageBrowser With {.Dock = DockStyle.Fill}

        Public Sub New()
            Text = "Report"
            Size = New Size(1000, 700)
            Controls.Add(WebBrowser1)
        End Sub
    End Class

    ''' <summary>
    ''' A WebBrowser that keeps the page it is given, so that DocumentText reads it back even where
    ''' no browser engine shows it (Mono has none: there the page shows blank).
    ''' </summary>
    Public Class PageBrowser
        Inherits WebBrowser

        Private page As String = ""

        Public Shadows Property DocumentText As String
            Get
                Return page
            End Get
            Set(ByVal value As String)
                page = value
                MyBase.DocumentText = value
            End Set
        End Property
    End Class

    ''' <summary>A text box column whose editor takes digits and minus, and a decimal point when AllowDecimal.</summary>
    Public Class DataGridViewNumericTextBoxColumn
        Inherits DataGridViewTextBoxColumn

        Public Property AllowDecimal As Boolean

        Public Sub New()
            CellTemplate = New NumericTextBoxCell
        End Sub
    End Class

    Public Class NumericTextBoxCell
        Inherits DataGridViewTextBoxCell

        Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
            MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
            ' The text box editor is the text cells' own (Mono gives each cell its own, .NET shares
            ' one among the columns), so the key filter looks at the column of the cell in edit.
            RemoveHandler DataGridView.EditingControl.KeyPress, AddressOf TakeNumericKeys
            AddHandler DataGridView.EditingControl.KeyPress, AddressOf TakeNumericKeys
        End Sub

        Private Shared Sub TakeNumericKeys(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            Dim column = TryCast(CType(sender, IDataGridViewEditingControl).EditingControlDataGridView.CurrentCell.OwningColumn, DataGridViewNumericTextBoxColumn)
            If column Is Nothing Then Return
            If Not (Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) OrElse e.KeyChar = "-"c OrElse (e.KeyChar = "."c AndAlso column.AllowDecimal)) Then
                e.Handled = True
            End If
        End Sub
    End Class

End Namespace
