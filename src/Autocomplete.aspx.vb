Imports System
Imports System.Data
Imports System.Web
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

''' <summary>
''' Serves a popup record picker. Each request reads a SQL select statement and display options from
''' the query string, builds one labelled search textbox per result column in uxContainer, and lists
''' matching rows in uxGrid. Page_Init rebuilds the search fields through BuildInitialDesign on
''' every request, and can run the first search. uxSearch_Click turns the filled textboxes into a
''' filter, counts the matches, caps the row count and calls LoadGrid, which rebuilds and binds the
''' grid columns; paging reruns that search. Choosing a row returns its values through session state
''' and a CloseFormOK script, or through a nopostback script call.
''' </summary>
Public Class Details
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents uxTitle As System.Web.UI.WebControls.Label

    Protected WithEvents uxContainer As System.Web.UI.WebControls.Table
    Protected WithEvents uxSearch As System.Web.UI.WebControls.Button
    Protected WithEvents uxClear As System.Web.UI.WebControls.Button
    Protected WithEvents uxClose As System.Web.UI.WebControls.Button
    Protected WithEvents uxMaxRowCount As System.Web.UI.WebControls.TextBox
    Protected WithEvents CompareValidator1 As System.Web.UI.WebControls.CompareValidator
    Protected WithEvents uxMessage As System.Web.UI.WebControls.Label
    Protected WithEvents uxMoreRecords As System.Web.UI.WebControls.Label
    Protected WithEvents uxValidationPlaceHolder As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents uxdatatextfield As System.Web.UI.WebControls.Label
    Protected WithEvents uxdatavaluefield As System.Web.UI.WebControls.Label
    Protected WithEvents uxGrid As System.Web.UI.WebControls.GridView
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' The statement as received from the request. BuildInitialDesign uses it to lay out the search
    ''' fields, and each search uses it as the base for the filtered query.
    ''' </summary>
    Private _selectQuery As String
    Private Property SelectQuery() As String
        Get
            Return _selectQuery
        End Get
        Set(ByVal Value As String)
            _selectQuery = Value
        End Set
    End Property

    ''' <summary>
    ''' Built by each search from SelectQuery, the filter and the row cap. While it is empty,
    ''' LoadGrid falls back to the unfiltered SelectQuery.
    ''' </summary>
    Private _outputQuery As String
    Private Property OutputQuery() As String
        Get
            Return _outputQuery
        End Get
        Set(ByVal Value As String)
            _outputQuery = Value
        End Set
    End Property

    ''' <summary>
    ''' Comma-style list of column captions that get search fields; empty means every column gets
    ''' one.
    ''' </summary>
    Private _visibleColumns As String
    Private Property VisibleColumns() As String
        Get
            Return _visibleColumns
        End Get
        Set(ByVal Value As String)
            _visibleColumns = Value
        End Set
    End Property

    Private _multiSelection As String
    Private _globalControlfunctions As Pelravia.UserControls.GlobalControlFunctions
    ''' <summary>
    ''' Session key names used when a row is chosen with autoPostBack; Page_Init replaces these
    ''' defaults with request values.
    ''' </summary>
    Private _rowReturned As String = "RowReturned"
    Private _dataFieldsReturned As String = "DataFieldsReturned"
    ''' <summary>
    ''' Stays Nothing unless the request names a configured connection string, in which case the
    ''' default connection name is used elsewhere.
    ''' </summary>
    Private _connectionString As String = Nothing
    ''' <summary>
    ''' Runs before view state and posted values are restored, so the search textboxes rebuilt here
    ''' get their typed values back on postback; building them later would lose the input.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        _rowReturned = Request("RowReturned").Trim()
        _dataFieldsReturned = Request("SessionDatafields").Trim()
        ' The caller sends single quotes as "~" and plus signs as "`"; both are restored here
        ' before the query is checked or run.
        _selectQuery = Request("Query").Replace("~", "'").Trim()
        _selectQuery = Replace(SelectQuery, "`", "+")
        _multiSelection = Request("MultiSelection").Trim()
        _visibleColumns = Request("visibleColumns").Trim()
        ' "N" is treated like an empty value, so every column gets a search field.
        If _visibleColumns = "N" Then _visibleColumns = ""

        If Not Request("connectionString") Is Nothing Then
            ' The request value is a name looked up in the configured connection strings, not a
            ' connection string itself.
            _connectionString = ConfigurationManager.ConnectionStrings(Request("connectionString")).ConnectionString
        End If
        _globalControlfunctions = New Pelravia.UserControls.GlobalControlFunctions()

        ' An empty result from CheckQuery rejects the query, and the search and clear buttons are
        ' hidden.
        If _globalControlfunctions.CheckQuery(SelectQuery, "") <> String.Empty Then
            BuildInitialDesign()
            ' Fills the grid on the first request only when the caller asks for it; postbacks rely
            ' on the button and paging handlers.
            If Not IsPostBack And Request("fillRecordsInitially") = "True" Then
                uxSearch_Click(Me, EventArgs.Empty)
            End If
        Else
            Response.Write("Sql query provided is not valid")
            uxSearch.Visible = False
            uxClear.Visible = False
        End If
        _globalControlfunctions = Nothing
        ' Expects the grid markup to hold at least one column, a CommandField, at index 0 when
        ' Init runs.
        CType(uxGrid.Columns(0), CommandField).SelectImageUrl = String.Format("~/app_themes/{0}/Images/grid_select.gif", Page.Theme)
    End Sub

    ''' <summary>
    ''' Runs the select statement to learn its columns and adds a caption label and a textbox for
    ''' each kept column, two fields per table row, plus digit or date validators for some types.
    ''' </summary>
    Private Sub BuildInitialDesign()
        Dim count As Integer
        Dim db As Database
        Dim needToTakeNewrow As Boolean
        Dim dtColumns As New DataTable()
        Dim validQuery As String = ""
        Try

            If Not _connectionString Is Nothing Then
                db = New Database(_connectionString)
            Else
                db = New Database(ConfigManager.ConnectionStringName)
            End If

            If _selectQuery <> String.Empty Then
                uxTitle.Text = "Enter the search criteria."
                uxTitle.Width = 300
            Else
                uxTitle.Text = "Please check the query provided in PELRAVIA RecordSelector's 'SelectQuery' property."
            End If
            With uxContainer
                _globalControlfunctions = New Pelravia.UserControls.GlobalControlFunctions()
                ' Tries ReturnValidQuery with "where" and then with "and"; the fields are built
                ' only if one of them gives a non-empty result.
                validQuery = _globalControlfunctions.ReturnValidQuery(_selectQuery, "where", "", "")
                If validQuery.Trim() = String.Empty Then
                    validQuery = _globalControlfunctions.ReturnValidQuery(_selectQuery, "and", "", "")
                End If
                If validQuery.Trim() <> String.Empty Then
                    ' The full unfiltered query is run here only for its column list, and fields
                    ' appear only when it returns at least one row.
                    dtColumns = db.ExecuteDataSet(CommandType.Text, _selectQuery).Tables(0)
                    If dtColumns.Rows.Count > 0 Then
                        Dim Column As DataColumn
                        For Each Column In dtColumns.Columns

                            ' An empty column list keeps every column; otherwise columns
                            ' IsColumnconsidered rejects are skipped before count moves on.
                            If _visibleColumns = vbNullString OrElse _visibleColumns.Trim() = String.Empty Then
                            Else
                                If Not _globalControlfunctions.IsColumnconsidered(Column.Caption, VisibleColumns) Then
                                    Continue For
                                End If
                            End If
                            ' Even counts start a new row and odd counts up to 33 join the
                            ' previous one, so each row holds label, box, label, box. For example,
                            ' count 0 adds a row with cells 0 and 1, and count 1 fills cells 2 and
                            ' 3 of that row.
                            Select Case count
                                Case "1", "3", "5", "7", "9", "11", "13", "15", "17", "19", "21", "23", "25", "27", "29", "31", "33"
                                    needToTakeNewrow = True
                                Case Else
                                    needToTakeNewrow = False
                            End Select


                            If Not needToTakeNewrow Then .Rows.Add(New TableRow())
                            .Rows(.Rows.Count - 1).Cells.Add(New TableCell())
                            .Rows(.Rows.Count - 1).Cells(.Rows(.Rows.Count - 1).Cells.Count - 1).Controls.Add(New Label())
                            .Rows(.Rows.Count - 1).Cells(.Rows(.Rows.Count - 1).Cells.Count - 1).Width = 80
                            With CType(.Rows(.Rows.Count - 1).Cells(.Rows(.Rows.Count - 1).Cells.Count - 1).Controls(0), Label)
                                .Text = Column.Caption & ":"
                                .Font.Size = 9
                            End With
                            Dim textbox As New TextBox()

                            With textbox
                                ' The ID suffix follows count, and attributes "0" and "1" carry
                                ' the column name and .NET type name that uxSearch_Click reads
                                ' back to build the filter.
                                .ID = "uxFieldValue" + CType(count, String)
                                .Attributes.Add("0", Column.ColumnName)
                                .Attributes.Add("1", Column.DataType.Name)
                                .Width = 150
                            End With


                            .Rows(.Rows.Count - 1).Cells.Add(New TableCell())
                            .Rows(.Rows.Count - 1).Cells(.Rows(.Rows.Count - 1).Cells.Count - 1).Controls.Add(textbox)
                            .Rows(.Rows.Count - 1).Cells(.Rows(.Rows.Count - 1).Cells.Count - 1).Width = 170

                            Select Case (Column.DataType.Name.ToLower())
                                Case "numeric", "decimal", "int32"
                                    ' FindControl stops a second validator with the same ID from
                                    ' being added to the placeholder.
                                    Dim validator As Control = uxValidationPlaceHolder.FindControl(count & "RegExp")
                                    If validator Is Nothing Then
                                        Dim regularValidator As New RegularExpressionValidator()

                                        With regularValidator
                                            .ID = count & "RegExp"
                                            .ControlToValidate = textbox.ID
                                            .ErrorMessage = "Only Numbers are allowed in '" + Column.Caption.Replace(":", "") + "'"
                                            ' Whole digits only, so "-5" or "1.5" fail validation;
                                            ' ValidatorDisplay.None leaves the message to any
                                            ' summary on the page.
                                            .ValidationExpression = "^\d+$"
                                            .Display = ValidatorDisplay.None
                                        End With
                                        uxValidationPlaceHolder.Controls.Add(regularValidator)
                                    End If
                                Case "datetime1"

                                    Dim rv As New RegularExpressionValidator()
                                    With rv
                                        .ID = count & "RegExp"
                                        .ControlToValidate = textbox.ID
                                        .ErrorMessage = "Enter proper date in '" + Column.Caption.Replace(":", "") + "'"
                                        ' Accepts one or two digits, a slash, one or two digits, a
                                        ' slash and four digits, and the box is limited to 10
                                        ' characters to match.
                                        .ValidationExpression = "^\d{1,2}\/\d{1,2}\/\d{4}$"
                                        .Text = ""
                                        .Display = ValidatorDisplay.None
                                    End With
                                    uxValidationPlaceHolder.Controls.Add(rv)
                                    textbox.MaxLength = 10
                            End Select
                            ' Rises only for kept columns, so textbox IDs and the row layout stay
                            ' contiguous after skipped columns.
                            count = count + 1
                        Next

                    End If
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            needToTakeNewrow = False
            dtColumns = Nothing
            db = Nothing
            count = Nothing
            validQuery = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds a filter from the non-empty search boxes, gets the filtered query from
    ''' ReturnValidQuery, counts its rows, adds a TOP cap from uxMaxRowCount, and binds the grid
    ''' through LoadGrid.
    ''' </summary>
    Protected Sub uxSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxSearch.Click
        Dim cnt As Integer
        Dim filterstring As New StringBuilder()
        Try

            With Me.uxContainer
                Dim i As Integer
                Dim j As Integer
                For j = 0 To uxContainer.Rows.Count - 1
                    ' A full row of four cells has textboxes in cells 1 and 3, and a row with one
                    ' field has its textbox only in cell 1, so i steps by two over the textbox
                    ' cells.
                    If .Rows(j).Cells.Count = 4 Then
                        cnt = 3
                    Else
                        cnt = 1
                    End If

                    For i = 1 To cnt Step 2
                        If .Rows(j).Cells(i).Controls.Count > 0 Then
                            If CType(.Rows(j).Cells(i).Controls(0), TextBox).Text.Trim() <> String.Empty Then
                                If filterstring.Length > 0 Then
                                    filterstring.Append(" and ")
                                End If
                                filterstring.Append("a.")
                                ' Each condition names the column in brackets with an "a." prefix,
                                ' and conditions are joined with " and ".
                                filterstring.Append("[" + CType(.Rows(j).Cells(i).Controls(0), TextBox).Attributes("0") + "]")

                                Select Case CType(.Rows(j).Cells(i).Controls(0), TextBox).Attributes("1").ToLower()

                                    Case "string"
                                        ' Text columns match as a prefix: typing O'Br gives like
                                        ' 'O''Br%', with the quote doubled.
                                        filterstring.Append(" like '" & Replace(CType(.Rows(j).Cells(i).Controls(0), TextBox).Text, "'", "''") & "%'")

                                    Case "decimal", "int32"
                                        ' Val reads the leading number and Str formats it, so
                                        ' "12abc" becomes " = " followed by " 12", Str's leading
                                        ' space included.
                                        filterstring.Append(" = " & Str(Val(CType(.Rows(j).Cells(i).Controls(0), TextBox).Text)))
                                    Case Else ' datetime and the other types: the text as typed
                                        ' Every other type is compared for equality with the
                                        ' quoted text, quotes doubled.
                                        filterstring.Append(" = '" & Replace(CType(.Rows(j).Cells(i).Controls(0), TextBox).Text, "'", "''") & "'")


                                End Select

                            End If
                        End If
                    Next
                Next
            End With
            _globalControlfunctions = New Pelravia.UserControls.GlobalControlFunctions()
            If filterstring.ToString() <> String.Empty Then
                _outputQuery = _globalControlfunctions.ReturnValidQuery(SelectQuery, "", filterstring.ToString(), "")
            Else
                _outputQuery = SelectQuery
            End If

            Dim countQuery As String = _outputQuery
            If countQuery.ToLower().Contains("order by") Then
                ' Everything from "order by" on is cut off because the statement is wrapped as a
                ' derived table for counting.
                countQuery = countQuery.Remove(countQuery.ToLower().IndexOf("order by"))
            End If
            ' For example, "select id from t order by id" is counted as SELECT COUNT(*) FROM (
            ' select id from t ) A.
            countQuery = String.Format("SELECT COUNT(*)  FROM ( {0} ) A", countQuery)

            Dim db As Database
            If Not _connectionString Is Nothing Then
                db = New Database(_connectionString)
            Else
                db = New Database(ConfigManager.ConnectionStringName)
            End If
            Dim total As Integer = CType(db.ExecuteScalar(CommandType.Text, countQuery), Integer)
            If IsNumeric(uxMaxRowCount.Text) Then
                ' With 120 matches and a maximum of 50, the label reads "70 more records are
                ' there."; a non-numeric maximum leaves the label as it was.
                If total > Val(uxMaxRowCount.Text) Then
                    uxMoreRecords.Visible = True
                    uxMoreRecords.Text = String.Format("{0} more records are there.", total - Integer.Parse(uxMaxRowCount.Text))
                Else
                    uxMoreRecords.Visible = False
                End If
            End If
            ' A positive maximum is written into the statement: "select name from t" with 50
            ' becomes "select top 50 name from t". The 15 or 7 characters removed are "select
            ' distinct" or "select ".
            If IsNumeric(uxMaxRowCount.Text) AndAlso Integer.Parse(uxMaxRowCount.Text) > 0 Then
                If Me._outputQuery.ToLower().Trim().StartsWith("select distinct") Then
                    Me._outputQuery = Me._outputQuery.Remove(0, 15).Insert(0, String.Format("select distinct top {0} ", uxMaxRowCount.Text))
                Else
                    Me._outputQuery = Me._outputQuery.Remove(0, 7).Insert(0, String.Format("select top {0} ", uxMaxRowCount.Text))
                End If

            End If
            LoadGrid()
            ' An empty grid shows "No records found."
            If uxGrid.Rows.Count > 0 Then
                uxGrid.PageIndex = 0
                uxMessage.Visible = False
            Else
                uxMessage.Visible = True
                uxMessage.Text = "No records found."
            End If
        Catch ex As Exception
            Throw New ApplicationException("An error occurred while rendering search fields." + vbCrLf + ex.Message)
        Finally
            filterstring = Nothing
            cnt = Nothing
            _globalControlfunctions = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Runs the current query, rebuilds the grid's columns as a select button followed by one bound
    ''' field per result column, hides the columns named in the hideColumnsGrid request value, and
    ''' binds the rows.
    ''' </summary>
    Public Sub LoadGrid()
        Dim db As Database
        Dim hideColumnsGrid As String() = Nothing
        Dim dt As New DataTable()
        Try

            If Not _connectionString Is Nothing Then
                db = New Database(_connectionString)
            Else
                db = New Database(ConfigManager.ConnectionStringName)
            End If
            ' if user want particular columns... 
            If Not (Request("hideColumnsGrid").Trim() = String.Empty) And Not (Request("hideColumnsGrid").Trim() = "N") Then hideColumnsGrid = Split(Request("hideColumnsGrid").Trim().ToLower(), ",")

            Dim query As String
            query = _outputQuery
            If String.IsNullOrEmpty(query) Then
                query = _selectQuery

            End If
            ' This first run supplies the column list; the query runs again below to supply the
            ' bound data.
            dt = db.ExecuteDataSet(CommandType.Text, query).Tables(0)
            If dt.Rows.Count > 0 Then
                With Me.uxGrid
                    ' Columns are cleared and rebuilt on each load, so the markup's columns are
                    ' replaced and the select button stays at index 0.
                    uxGrid.Columns.Clear()
                    uxGrid.DataSource = Nothing


                    Dim cmdField As New CommandField()

                    With cmdField
                        .SelectImageUrl = "~/Images/Grid_Select.gif"
                        .ShowEditButton = False
                        .ShowDeleteButton = False
                        .ShowCancelButton = False
                        .ShowInsertButton = False
                        .ShowSelectButton = True
                        .ButtonType = ButtonType.Image
                        .HeaderStyle.Width = Unit.Pixel(30)


                    End With

                    .Columns.Add(cmdField)

                    Dim column As DataColumn
                    For Each column In dt.Columns
                        Dim boundField As New BoundField()

                        With boundField
                            .DataField = column.ColumnName
                            .HeaderText = column.ColumnName
                            .HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                            .HtmlEncode = True
                            ' Date columns show as day, abbreviated month and year, with HTML
                            ' encoding turned off for them so the format string is applied.
                            If column.DataType.Name.ToLower() = "datetime" Then
                                .HtmlEncode = False
                                .DataFormatString = "{0:dd-MMM-yyyy}"
                            End If
                        End With
                        .Columns.Add(boundField)

                        If Not hideColumnsGrid Is Nothing Then
                            Dim colName As String
                            For Each colName In hideColumnsGrid
                                If boundField.HeaderText.Trim().ToLower() = colName.Trim().ToLower() Then
                                    boundField.Visible = False
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                    ' The lowercased hidden column names become the data keys, so hidden values
                    ' stay readable through DataKeys when a row is selected.
                    .DataKeyNames = hideColumnsGrid
                    .DataSource = db.ExecuteDataSet(CommandType.Text, query)
                    .DataBind()
                End With
            Else
                ' With no rows, binding Nothing empties the grid.
                uxGrid.DataSource = Nothing
                uxGrid.DataBind()
            End If

        Catch ex As Exception
            Throw ex
        Finally
            db = Nothing
            hideColumnsGrid = Nothing
            dt = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Reads the chosen row into "Header~value" pairs joined by "|", and picks the two fields named
    ''' in the datafields request value: the first name gives secondValue and the second gives
    ''' firstValue.
    ''' </summary>
    Protected Sub uxGrid_SelectedIndexChanging(ByVal sender As Object, ByVal e As GridViewSelectEventArgs) Handles uxGrid.SelectedIndexChanging
        Dim sb As New StringBuilder()
        Dim results() As String = Split(Request("datafields"), "|")
        Dim firstValue As String = ""
        Dim secondValue As String = ""
        ' Starts at 1 to skip the select button column.
        For j As Integer = 1 To Me.uxGrid.Columns.Count - 1

            Dim rowText As String = Me.uxGrid.Columns(j).HeaderText + "~"
            If Not Me.uxGrid.Columns(j).Visible Then
                ' A hidden column has no cell text, so its value is taken from DataKeys at the
                ' index of its lowercased header in DataKeyNames.
                rowText = rowText + uxGrid.DataKeys(e.NewSelectedIndex)(Array.IndexOf(uxGrid.DataKeyNames, Me.uxGrid.Columns(j).HeaderText.ToLower())).ToString()
            Else
                ' GridView shows empty cells as "&nbsp;", which is removed; the remaining cell
                ' text is HTML-decoded.
                rowText = rowText + HttpUtility.HtmlDecode(uxGrid.Rows(e.NewSelectedIndex).Cells(j).Text.Replace("&nbsp;", ""))
            End If
            rowText = rowText.Replace("&nbsp;", "")
            sb.Append(rowText)
            If j <> Me.uxGrid.Columns.Count - 1 Then
                sb.Append("|")
            End If
            ' For datafields "ID|Name" and a row with ID 7 and Name Bob, the result is
            ' "ID~7|Name~Bob", with secondValue "7" and firstValue "Bob". Only the text before a
            ' second "~" in a value is kept, and naming the same field twice fills both values.
            If results(0).Trim().ToLower() = Me.uxGrid.Columns(j).HeaderText.Trim().ToLower() And secondValue = String.Empty Then
                secondValue = Split(rowText, "~")(1)
                If results(0).Trim().ToLower() = results(1).Trim().ToLower() Then
                    firstValue = secondValue
                End If
            ElseIf results(1).Trim().ToLower() = Me.uxGrid.Columns(j).HeaderText.Trim().ToLower() And firstValue = String.Empty Then
                firstValue = Split(rowText, "~")(1)
            End If
        Next

        ' With autoPostBack, the row string and "secondValue|firstValue" go into session under the
        ' names taken from the request, and the page calls CloseFormOK.
        If Request("autoPostBack").Trim() = "True" Then
            Session.Add(_rowReturned, sb.ToString())
            Session.Add(_dataFieldsReturned, secondValue + "|" + firstValue)
            Dim autopostback As String = "<script language='javascript' type='text/javascript'>CloseFormOK();</script>"
            ClientScript.RegisterStartupScript(Page.GetType(), "PopupScript", autopostback)
        Else
            ' Otherwise the values are shown HTML-encoded in the labels and passed to nopostback,
            ' with JavaScript-encoding for the script literal.
            uxdatatextfield.Text = HttpUtility.HtmlEncode(firstValue)
            uxdatavaluefield.Text = HttpUtility.HtmlEncode(secondValue)
            Dim noautopostback As String = "<script language='javascript' type='text/javascript'>nopostback('" & HttpUtility.JavaScriptStringEncode(firstValue) & "','" & HttpUtility.JavaScriptStringEncode(secondValue) & "');</script>"
            ClientScript.RegisterStartupScript(Page.GetType(), "PopupScript", noautopostback)
        End If


    End Sub

    ''' <summary>
    ''' Sets the grid width from the dialog size and, when the search box is hidden, loads the first
    ''' 15-row page on every request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim height As Integer
        Dim width As Integer
        height = Integer.Parse(Request("DialogHeight"))
        width = Integer.Parse(Request("DialogWidth"))

        ' A 600-pixel dialog gives a 580-pixel grid.
        Me.uxGrid.Width = Unit.Pixel(width - 20)
        If Request("ShowSearchBox") = "False" Then
            uxContainer.Visible = False
            uxTitle.Visible = False
            uxSearch.Visible = False
            uxClear.Visible = False
            uxClose.Visible = False
            uxGrid.PageSize = 15
            ' Goes through the paging handler with page 0, which sets the page index and runs the
            ' search with no filter.
            Dim gridPage As New GridViewPageEventArgs(0)
            uxGrid_PageIndexChanging(sender, gridPage)
        End If
    End Sub

    Protected Sub uxClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxClose.Click

    End Sub

    ''' <summary>
    ''' Sets the new page index and reruns the whole search, because the grid data is rebuilt from
    ''' the database on each request.
    ''' </summary>
    Protected Sub uxGrid_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles uxGrid.PageIndexChanging
        uxGrid.PageIndex = e.NewPageIndex

        uxSearch_Click(sender, e)


    End Sub

    ''' <summary>
    ''' Empties every textbox in the search table, hides the no-records message and binds an empty
    ''' grid.
    ''' </summary>
    Protected Sub uxClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxClear.Click
        With Me.uxContainer
            If (uxContainer.Rows.Count > 0) Then
                Dim i As Integer
                Dim j As Integer
                Dim ctrl As Control
                For j = 0 To .Rows.Count - 1
                    For i = 0 To .Rows(j).Cells.Count - 1

                        For Each ctrl In .Rows(j).Cells(i).Controls
                            If TypeOf (ctrl) Is TextBox Then
                                CType(ctrl, TextBox).Text = ""
                            End If
                        Next
                    Next
                Next
            End If
        End With
        uxMessage.Visible = False
        uxGrid.DataSource = Nothing
        uxGrid.DataBind()
    End Sub

End Class
