' Base for paged list-and-detail WinForms screens: derived forms supply data access through the
' MustOverride members, while this class keeps the paging counters and the View/Create/Edit mode
' in protected fields and offers grid, number and pager helpers. Paging flows from GetTotalItems
' into RecalculateTotalPages, which sets _totalItems and _totalPages, and then into
' UpdatePaginationUI, which reads them together with _pageIndex. Every helper catches its own
' exceptions and logs them through _logger, so failures never reach the caller, and _logger can be
' Nothing.
Imports Callavia.Infrastructure.Services

<System.ComponentModel.DesignerCategory("Form")>
Public MustInherit Class FrmBaseListado
    Inherits DpiFormBaseOptimized

    Protected Enum UiMode
        View = 0
        Create = 1
        Edit = 2
    End Enum

    ''' <summary>
    ''' Changed only by the Enter*Mode methods, so overrides of those should call the base to keep
    ''' it in step.
    ''' </summary>
    Protected _mode As UiMode = UiMode.View
    ''' <summary>
    ''' One-based: the pager treats 1 as the first page and disables First/Prev there.
    ''' </summary>
    Protected _pageIndex As Integer = 1
    Protected _pageSize As Integer = 25
    Protected _totalItems As Integer = 0
    ''' <summary>
    ''' Kept at 1 or more by RecalculateTotalPages, so "1/1" shows even when there are no items.
    ''' </summary>
    Protected _totalPages As Integer = 1

    Protected ReadOnly _logger As Callavia.Infrastructure.Services.ILogger
    Protected Const MENSAJE_AYUDA_PRODUCCION As String = "Muy pronto Lisandro estará aquí para ayudarte."

    Public Sub New()

        MyBase.New()
        ' A logger that fails to build is ignored, which leaves _logger Nothing; every use below
        ' checks for that first.
        Try
            _logger = New Callavia.Infrastructure.Services.FileLogger(Me.GetType().Name)
        Catch
        End Try
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            MyBase.Dispose(disposing)
        Catch ex As Exception
            ' Errors from base disposal are logged and not rethrown, so closing the form does not
            ' fail.
            If _logger IsNot Nothing Then _logger.LogError("Dispose", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Runs work and drops any exception, including one raised while logging, so the caller never
    ''' learns of a failure.
    ''' </summary>
    Protected Sub SafeRun(actionName As String, work As Action)
        Try
            work.Invoke()
        Catch ex As Exception
            Try
                If _logger IsNot Nothing Then _logger.LogError(actionName, ex, $"Error en {actionName}")
            Catch
            End Try
        End Try
    End Sub


    ''' <summary>
    ''' Scans the rows in order and selects the first one whose idColumnName cell parses to itemId;
    ''' for example, a cell holding "42" matches itemId 42. Ids of zero or less are ignored, and a
    ''' column name the grid lacks raises an exception that the outer handler logs.
    ''' </summary>
    Protected Sub RestoreSelection(itemId As Integer, dataGridView As DataGridView, Optional idColumnName As String = "ID")
        Try
            If dataGridView Is Nothing OrElse dataGridView.IsDisposed Then Return
            If itemId <= 0 Then Return

            Dim targetRow As DataGridViewRow = Nothing

            For Each row As DataGridViewRow In dataGridView.Rows

                If row.Cells(idColumnName) IsNot Nothing AndAlso
                   row.Cells(idColumnName).Value IsNot Nothing Then

                    Dim currentId As Integer
                    If Integer.TryParse(row.Cells(idColumnName).Value.ToString(), currentId) AndAlso
                       currentId = itemId Then

                        targetRow = row
                        Exit For
                    End If
                End If
            Next

            If targetRow IsNot Nothing Then

                targetRow.Selected = True

                ' Moving CurrentCell to the first cell places the grid's current row on the match,
                ' and DoEvents lets pending window messages run before returning.
                If targetRow.Cells.Count > 0 AndAlso targetRow.Cells(0) IsNot Nothing Then
                    Try
                        dataGridView.CurrentCell = targetRow.Cells(0)
                        Application.DoEvents()
                    Catch
                    End Try
                End If
            End If

        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError("RestoreSelection", ex, $"itemId={itemId}, idColumnName={idColumnName}")
            End If
        End Try
    End Sub


    Protected Sub SetDataGridViewEnabled(enabled As Boolean, dataGridView As DataGridView)
        Try
            If dataGridView IsNot Nothing AndAlso Not dataGridView.IsDisposed Then
                dataGridView.Enabled = enabled
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError("SetDataGridViewEnabled", ex, $"enabled={enabled}")
            End If
        End Try
    End Sub


    Protected Function FormatNumberForDisplay(value As Long) As String
        Try
            ' The "," in the pattern inserts the culture's group separator, and any comma is then
            ' swapped for a dot, so 1234567 shows as "1.234.567" whatever the culture.
            Return value.ToString("#,##0").Replace(",", ".")
        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError("FormatNumberForDisplay", ex, $"value={value}")
            End If
            Return value.ToString()
        End Try
    End Function


    Protected Function ParseNumberFromText(text As String) As Long?
        Try
            If String.IsNullOrWhiteSpace(text) Then
                Return Nothing
            End If

            Dim result As Long
            ' Both dots and commas are removed before parsing, so "1.234.567" gives 1234567 and
            ' "12,5" gives 125; text that still does not parse returns Nothing.
            If Long.TryParse(text.Trim().Replace(".", "").Replace(",", ""), result) Then
                Return result
            End If

            Return Nothing
        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError("ParseNumberFromText", ex, $"text={text}")
            End If
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs action while the grid's layout is suspended; with no live grid the action runs
    ''' unsuspended.
    ''' </summary>
    Protected Sub LoadDataWithSuspendLayout(action As Action, dataGridView As DataGridView)
        Try
            If dataGridView Is Nothing OrElse dataGridView.IsDisposed Then
                action.Invoke()
                Return
            End If
            dataGridView.SuspendLayout()
            Try
                action.Invoke()
            Finally
                dataGridView.ResumeLayout(False)
            End Try
        Catch ex As Exception
            ' The inner Finally has already resumed layout; this second resume covers an exception
            ' thrown outside that block.
            If dataGridView IsNot Nothing AndAlso Not dataGridView.IsDisposed Then
                Try
                    dataGridView.ResumeLayout(False)
                Catch
                End Try
            End If
            If _logger IsNot Nothing Then
                _logger.LogError("LoadDataWithSuspendLayout", ex, Nothing)
            End If
        End Try
    End Sub


    Protected Function ValidateCurrentRow(dataGridView As DataGridView) As Boolean
        Try
            If dataGridView Is Nothing OrElse dataGridView.IsDisposed Then Return False
            ' Needs a row in SelectedRows, so a grid that selects single cells and has no whole
            ' row selected returns False even with a current cell.
            If dataGridView.SelectedRows.Count = 0 Then Return False
            If dataGridView.CurrentRow Is Nothing Then Return False

            Dim currentRowIndex = dataGridView.CurrentRow.Index
            If currentRowIndex < 0 OrElse currentRowIndex >= dataGridView.Rows.Count Then Return False

            Return True
        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError("ValidateCurrentRow", ex, Nothing)
            End If
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Each control is optional and skipped when missing or disposed; with _pageIndex 3,
    ''' _totalPages 7 and _totalItems 160 the labels read "3/7" and "Total: 160".
    ''' </summary>
    Protected Sub UpdatePaginationUI(Optional lblPage As Label = Nothing, Optional lblTotal As Label = Nothing, Optional btnFirst As Button = Nothing, Optional btnPrev As Button = Nothing, Optional btnNext As Button = Nothing, Optional btnLast As Button = Nothing)
        Try
            If lblPage IsNot Nothing AndAlso Not lblPage.IsDisposed Then
                lblPage.Text = _pageIndex.ToString() & "/" & _totalPages.ToString()
            End If
            If lblTotal IsNot Nothing AndAlso Not lblTotal.IsDisposed Then
                lblTotal.Text = "Total: " & _totalItems.ToString()
            End If

            If btnPrev IsNot Nothing AndAlso Not btnPrev.IsDisposed Then
                btnPrev.Enabled = (_pageIndex > 1)
            End If

            If btnNext IsNot Nothing AndAlso Not btnNext.IsDisposed Then
                btnNext.Enabled = (_pageIndex < _totalPages)
            End If

            If btnFirst IsNot Nothing AndAlso Not btnFirst.IsDisposed Then
                btnFirst.Enabled = (_pageIndex > 1)
            End If

            If btnLast IsNot Nothing AndAlso Not btnLast.IsDisposed Then
                btnLast.Enabled = (_pageIndex < _totalPages)
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError("UpdatePaginationUI", ex, Nothing)
            End If
        End Try
    End Sub

    Protected Sub RecalculateTotalPages()
        Try
            _totalItems = GetTotalItems()
            ' Rounds up: 160 items at 25 per page gives 6.4, so 7 pages; 0 items gives 0, raised
            ' to 1 below. A _pageSize of 0 makes CInt overflow, which is logged after _totalItems
            ' has changed but with _totalPages left as before.
            _totalPages = CInt(Math.Ceiling(CDbl(_totalItems) / CDbl(_pageSize)))
            If _totalPages < 1 Then _totalPages = 1
        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError("RecalculateTotalPages", ex, Nothing)
            End If
        End Try
    End Sub

    Protected MustOverride Sub LoadPage(page As Integer)

    Protected MustOverride Sub LoadItemDetails(itemId As Integer)

    Protected MustOverride Function SaveItem() As Integer

    Protected MustOverride Sub DeleteItem(itemId As Integer)

    ''' <summary>
    ''' Feeds RecalculateTotalPages.
    ''' </summary>
    Protected MustOverride Function GetTotalItems() As Integer

    Protected Overridable Sub EnterViewMode()
        _mode = UiMode.View
    End Sub

    Protected Overridable Sub EnterCreateMode()
        _mode = UiMode.Create
    End Sub

    Protected Overridable Sub EnterEditMode()
        _mode = UiMode.Edit
    End Sub


    Protected Sub ReapplyDataGridViewSelectionStyle(dataGridView As DataGridView, Optional tema As TypeDefinitions.CallaviaTema? = Nothing)
        Try
            If dataGridView Is Nothing OrElse dataGridView.IsDisposed Then
                If _logger IsNot Nothing Then
                    _logger.Warn("ReapplyDataGridViewSelectionStyle", "DataGridView es Nothing o está disposed")
                End If
                Return
            End If

            ' A fresh applicator is created on each call, and a tema of Nothing is passed on
            ' unchanged.
            Dim applicator As New CallaviaFormStyleApplicator()
            applicator.ReapplyDataGridViewSelectionStyle(dataGridView, tema)


            If _logger IsNot Nothing Then
                _logger.Info("ReapplyDataGridViewSelectionStyle", $"Estilo de selección reaplicado a {dataGridView.Name}")
            End If

        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError("ReapplyDataGridViewSelectionStyle", ex, Nothing)
            End If
        End Try
    End Sub

End Class
