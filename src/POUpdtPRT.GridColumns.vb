' Defines the column layout of the form's item grid, DataGridView1. SetupGridView1 builds
' twenty-six columns one at a time, setting each one's header, binding name, width, value type and
' editability in a With block. It then clears the grid and adds the columns in a fixed
' left-to-right order. Each column matches a field of whatever data source is later assigned
' through DataPropertyName, so these names must agree with the field names that source supplies.
' Read-only text and numeric columns are tinted Lavender so users can tell them apart from the
' editable ones.
Imports MySql.Data.MySqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions
Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports System.Math

Partial Public Class POUpdtPRT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the grid's columns from scratch. It sets no data source itself, so cells stay empty
    ''' until a source with matching field names is assigned.
    ''' </summary>
    Private Sub SetupGridView1()

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' Edit Line        
        Dim _Tranno As New DataGridViewTextBoxColumn
        With _Tranno
            .HeaderText = "#."
            .Name = "tranno"
            .DataPropertyName = "tranno"
            .Width = 35
            .ValueType = GetType(Double)
            ' The serial number is read-only and, like the other text columns, not sortable. Rows
            ' therefore stay in the order the data source supplies them rather than an order the
            ' user picks by clicking a header.
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Lavender marks cells the user cannot type into. Every read-only text or numeric
            ' column below repeats this colour, while editable ones keep the default background.
            .DefaultCellStyle.BackColor = Color.Lavender
        End With

        Dim _LocacodeCol As New DataGridViewTextBoxColumn
        With _LocacodeCol
            .HeaderText = "Store Id"
            ' Name is how other code finds the column, as in Columns("locacode"). DataPropertyName
            ' is the source field it binds to, and here both are the same string.
            .Name = "locacode"
            .DataPropertyName = "locacode"
            .ValueType = GetType(String)
            .Width = 40
            ' Store Id is editable, like ItemCode and Item Batch No., and each of the three has a
            ' ">" button column placed directly to its right.
            .ReadOnly = False
            .Frozen = False
            .Resizable = True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Visible = True
        End With

        ' A button column with a ">" caption. A click raises the grid's CellContentClick event,
        ' where this column can be recognised by its Name "h_locacode".
        Dim _h_Locacode As New DataGridViewButtonColumn
        With _h_Locacode
            .HeaderText = ">"
            .Name = "h_locacode"
            ' Bound to "_locacode", not "locacode". If the data source has no field of that name,
            ' the button cells get no bound value.
            .DataPropertyName = "_locacode"
            .Text = ">"
            .Width = 20
            ' ReadOnly on a button column only blocks in-cell editing, so the button can still be
            ' clicked.
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .ValueType = GetType(String)
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Visible = True
        End With

        Dim _Locadesc As New DataGridViewTextBoxColumn
        With _Locadesc
            ' Read-only with a Lavender background: the store name can't be typed here, so its
            ' value comes only from the data source or from code.
            .HeaderText = "StoreName"
            .ValueType = GetType(String)
            .Name = "locadesc"
            .DataPropertyName = "locadesc"
            .Width = 75
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .DefaultCellStyle.BackColor = Color.Lavender
        End With

        Dim _Itemcode As New DataGridViewTextBoxColumn
        With _Itemcode
            .HeaderText = "ItemCode"
            .Name = "itemcode"
            .DataPropertyName = "itemcode"
            .ValueType = GetType(String)
            .Width = 75
            ' Item code is editable with the default background, unlike the read-only description
            ' and unit columns that follow it.
            .ReadOnly = False
            .Frozen = False
            .Resizable = True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        Dim _h_Itemcode As New DataGridViewButtonColumn
        With _h_Itemcode
            .HeaderText = ">"
            .Text = ">"
            .Name = "h_itemcode"
            ' Same pattern as h_locacode, but bound to a field with the column's own name,
            ' "h_itemcode".
            .DataPropertyName = "h_itemcode"
            .Width = 20
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .ValueType = GetType(String)
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        Dim _Itemdesc As New DataGridViewTextBoxColumn
        With _Itemdesc
            .HeaderText = "Description"
            .ValueType = GetType(String)
            .Name = "itemdesc"
            .DataPropertyName = "itemdesc"
            ' At 250 pixels this is the widest column. With h_expdate hidden, the visible widths
            ' add up to 1715 pixels before the row header, so the grid scrolls horizontally on
            ' narrower forms.
            .Width = 250
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .DefaultCellStyle.BackColor = Color.Lavender
        End With

        Dim _Unit As New DataGridViewTextBoxColumn
        With _Unit
            .HeaderText = "Unit"
            .ValueType = GetType(String)
            ' The header says Unit, but the Name and binding are "pkngunit", and code must use
            ' that name to find the column.
            .Name = "pkngunit"
            .DataPropertyName = "pkngunit"
            .Width = 35
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .DefaultCellStyle.BackColor = Color.Lavender
        End With

        Dim _itemexpiry As New DataGridViewTextBoxColumn
        With _itemexpiry
            .HeaderText = "EXPIRY_TYPE"
            .ValueType = GetType(String)
            .Name = "itemexpiry"
            .DataPropertyName = "itemexpiry"
            .Width = 35
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .DefaultCellStyle.BackColor = Color.Lavender
        End With

        Dim _Itembatchno As New DataGridViewTextBoxColumn
        With _Itembatchno
            .HeaderText = "Item Batch No."
            .ValueType = GetType(String)
            .Name = "itembatchno"
            .DataPropertyName = "itembatchno"
            .Width = 70
            ' Batch number is editable text, while the BatchId and SysBatchId columns further
            ' right are read-only.
            .ReadOnly = False
            .Frozen = False
            .Resizable = True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        Dim _h_Itembatchno As New DataGridViewButtonColumn
        With _h_Itembatchno
            .HeaderText = ">"
            .Text = ">"
            .Name = "h_itembatchno"
            .DataPropertyName = "h_itembatchno"
            .Width = 20
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .ValueType = GetType(String)
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        ' DataGridViewNumericTextBoxColumn is a separate column type. This column and every
        ' numeric one below set AllowDecimal, a MaxInputLength of 15 and a Decimal value type, so
        ' amounts avoid binary floating-point rounding.
        Dim _Mrprate As New DataGridViewNumericTextBoxColumn
        With _Mrprate
            .HeaderText = "@MRP Rate"
            .Name = "mrprate"
            .DataPropertyName = "mrprate"
            .AllowDecimal = True
            .Width = 75
            ' The MRP rate is shown but read-only, so only the data source or code sets it.
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .ValueType = GetType(Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            ' The format applies only to display: 1234.5 shows as "1,234.5000", while the Decimal
            ' in the cell keeps its full value. Rates, quantity and percentages use four decimals,
            ' and money totals use two.
            .DefaultCellStyle.Format = "#,##0.0000"
            .DefaultCellStyle.BackColor = Color.Lavender
        End With

        Dim _Expdate As New DataGridViewTextBoxColumn
        With _Expdate
            .HeaderText = "ExpiryDate"
            .Name = "expdate"
            .DataPropertyName = "expdate"
            ' Expiry date is held as a String, so no date formatting is applied and values show
            ' exactly as supplied.
            .ValueType = GetType(String)
            .Width = 75
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .DefaultCellStyle.BackColor = Color.Lavender
        End With

        Dim _h_Expdate As New DataGridViewButtonColumn
        With _h_Expdate
            .HeaderText = ">"
            .Text = ">"
            .Name = "h_expdate"
            .DataPropertyName = "h_expdate"
            .Width = 20
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .ValueType = GetType(String)
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            ' This button is hidden but still exists in Columns, so setting Visible to True brings
            ' it back without rebuilding the grid.
            .Visible = False
        End With

        Dim _BatchId As New DataGridViewTextBoxColumn
        With _BatchId
            .HeaderText = "BatchId"
            .ValueType = GetType(String)
            .Name = "batchid"
            .DataPropertyName = "batchid"
            .Width = 70
            ' BatchId and SysBatchId are both read-only and only displayed.
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .DefaultCellStyle.BackColor = Color.Lavender
        End With

        Dim _Sysbatchid As New DataGridViewTextBoxColumn
        With _Sysbatchid
            .HeaderText = "SysBatchId"
            .ValueType = GetType(String)
            .Name = "sysbatchid"
            .DataPropertyName = "sysbatchid"
            .Width = 70
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .DefaultCellStyle.BackColor = Color.Lavender
        End With

        Dim _Qty As New DataGridViewNumericTextBoxColumn
        With _Qty
            .HeaderText = "Qty"
            .Name = "qty"
            ' Quantity is editable and shows four decimals, so a fractional quantity such as 2.5
            ' displays as "2.5000".
            .DataPropertyName = "qty"
            .AllowDecimal = True
            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = True
            .ValueType = GetType(Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.0000"
        End With

        Dim _Rate As New DataGridViewNumericTextBoxColumn
        With _Rate
            .HeaderText = "@Rate"
            .Name = "rate"
            .DataPropertyName = "rate"
            .AllowDecimal = True
            .Width = 75
            ' Rate is editable. Nothing in this column setup links it to Qty or Amount; any such
            ' calculation has to happen elsewhere.
            .ReadOnly = False
            .Frozen = False
            .Resizable = True
            .ValueType = GetType(Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.0000"
        End With

        Dim _Amount As New DataGridViewNumericTextBoxColumn
        With _Amount
            .HeaderText = "Amount"
            .Name = "amount"
            .DataPropertyName = "amount"
            .AllowDecimal = True
            .Width = 75
            ' Amount is editable as well as the inputs around it, so the grid itself does not keep
            ' Amount equal to Qty times Rate.
            .ReadOnly = False
            .Frozen = False
            .Resizable = True
            .ValueType = GetType(Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            ' The two-decimal format rounds only what is shown: 1234.567 displays as "1,234.57".
            .DefaultCellStyle.Format = "#,##0.00"
        End With

        Dim _Discpct As New DataGridViewNumericTextBoxColumn
        With _Discpct
            .HeaderText = "Disc%"
            .Name = "discpct"
            .DataPropertyName = "discpct"
            .AllowDecimal = True
            .Width = 75
            ' The discount percentage and the discount amount are both editable, and this setup
            ' does not tie one to the other.
            .ReadOnly = False
            .Frozen = False
            .Resizable = True
            .ValueType = GetType(Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.0000"
        End With

        Dim _Discamnt As New DataGridViewNumericTextBoxColumn
        With _Discamnt
            .HeaderText = "Discount"
            .Name = "discamnt"
            .DataPropertyName = "discamnt"
            .AllowDecimal = True
            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = True
            .ValueType = GetType(Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.00"
        End With

        Dim _Staxpct As New DataGridViewNumericTextBoxColumn
        With _Staxpct
            .HeaderText = "STax%"
            .Name = "staxpct"
            .DataPropertyName = "staxpct"
            .AllowDecimal = True
            .Width = 75
            ' The tax percentage and SalesTax amount follow the same split: four decimals for the
            ' rate, two for the money value, and both editable.
            .ReadOnly = False
            .Frozen = False
            .Resizable = True
            .ValueType = GetType(Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.0000"
        End With

        Dim _Staxamnt As New DataGridViewNumericTextBoxColumn
        With _Staxamnt
            .HeaderText = "SalesTax"
            .Name = "staxamnt"
            .DataPropertyName = "staxamnt"
            .AllowDecimal = True
            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = True
            .ValueType = GetType(Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.00"
        End With

        Dim _Netamnt As New DataGridViewNumericTextBoxColumn
        With _Netamnt
            .HeaderText = "NetAmount"
            .Name = "netamnt"
            .DataPropertyName = "netamnt"
            .AllowDecimal = True
            .Width = 75
            ' Net amount is read-only and Lavender, so unlike the editable amount, discount and
            ' tax columns before it, its value must come from the data source or from code.
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .ValueType = GetType(Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.00"
            .DefaultCellStyle.BackColor = Color.Lavender
        End With

        Dim _Othramnt As New DataGridViewNumericTextBoxColumn
        With _Othramnt
            .HeaderText = "OthrAmnt"
            .Name = "othramnt"
            .DataPropertyName = "othramnt"
            .AllowDecimal = True
            .Width = 75
            ' OthrAmnt is display-only with two decimals, so 75.5 shows as "75.50".
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .ValueType = GetType(Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.00"
            .DefaultCellStyle.BackColor = Color.Lavender
        End With

        Dim _Itemconsprice As New DataGridViewNumericTextBoxColumn
        With _Itemconsprice
            ' The header reads ItemCostPrice, but the Name and binding are "itemconsprice", so
            ' look the column up by that name.
            .HeaderText = "ItemCostPrice"
            .Name = "itemconsprice"
            .DataPropertyName = "itemconsprice"
            .AllowDecimal = True
            .Width = 75
            .ReadOnly = True
            .Frozen = False
            .Resizable = True
            .ValueType = GetType(Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.00"
            .DefaultCellStyle.BackColor = Color.Lavender
        End With

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        With DataGridView1
            ' The grid shows no blank new-row line at the bottom, so rows exist only when the data
            ' source supplies them or code adds them.
            .AllowUserToAddRows = False
            ' The Delete key does not remove rows, so any removal has to be done in code.
            .AllowUserToDeleteRows = False
            ' Users may still drag column edges, which is why each column sets Resizable as well.
            .AllowUserToResizeColumns = True
            ' Clearing first means a second call replaces the columns instead of appending another
            ' 26, and it also drops any columns created in the designer.
            .Columns.Clear()
            ' The add order sets each column's index: tranno becomes index 0 and itemconsprice
            ' index 25, so any lookup by position depends on this sequence.
            .Columns.Add(_Tranno)
            .Columns.Add(_LocacodeCol)
            .Columns.Add(_h_Locacode)
            .Columns.Add(_Locadesc)
            .Columns.Add(_Itemcode)
            .Columns.Add(_h_Itemcode)
            .Columns.Add(_Itemdesc)
            .Columns.Add(_Unit)
            .Columns.Add(_itemexpiry)
            .Columns.Add(_Itembatchno)
            .Columns.Add(_h_Itembatchno)
            .Columns.Add(_Mrprate)
            .Columns.Add(_Expdate)
            .Columns.Add(_h_Expdate)
            .Columns.Add(_BatchId)
            .Columns.Add(_Sysbatchid)
            .Columns.Add(_Qty)
            .Columns.Add(_Rate)
            .Columns.Add(_Amount)
            .Columns.Add(_Discpct)
            .Columns.Add(_Discamnt)
            .Columns.Add(_Staxpct)
            .Columns.Add(_Staxamnt)
            .Columns.Add(_Netamnt)
            .Columns.Add(_Othramnt)
            .Columns.Add(_Itemconsprice)

            ' Repaints the grid so the new column layout appears immediately.
            .Refresh()

        End With

    End Sub

End Class
