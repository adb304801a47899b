' Builds the control tree of a record selector page: a themed form with a title, a table
' container, Search/Clear/Close buttons, a row-limit box with an integer check, message labels,
' two field-name labels and a paged grid with a select column. The constructor fills type-wide
' shared state once: the string resource and the file dependency list. FrameworkInitialize then
' uses that state to assemble the tree on every request. Each builder stores its control in the
' matching field inherited from Details, so the class's other code can reach these controls by
' name.
Imports System.Data.SqlClient
Imports System.Drawing
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class usercontrols_recordselector_aspx
    Inherits Details

    ''' <summary>
    ''' Set once by the first instance constructed, so later instances skip reading the resource and
    ''' wrapping dependencies again.
    ''' </summary>
    Private Shared __initialized As Boolean
    ''' <summary>
    ''' Holds the page's string resource; the resource-based literals in the head and form read
    ''' their text from it through the pointer set in FrameworkInitialize.
    ''' </summary>
    Private Shared __stringResource As Object
    ''' <summary>
    ''' Wrapped list of the markup and code files; FrameworkInitialize attaches it to each request's
    ''' response.
    ''' </summary>
    Private Shared __fileDependencies As Object

    <DebuggerNonUserCode()>
    Public Sub New()
        Me.AppRelativeVirtualPath = "~/UserControls/RecordSelector.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            Dim dependencies(1) As String
            dependencies(0) = "~/UserControls/RecordSelector.aspx"
            dependencies(1) = "~/UserControls/RecordSelector.aspx.vb"
            __fileDependencies = GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        ' Runs outside the one-time block, so the timeout is applied on every construction, not
        ' only the first.
        Server.ScriptTimeout = 30000000
    End Sub

    ''' <summary>
    ''' Returning False means handlers are not wired by method name, so page events run only if they
    ''' are attached explicitly.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control2() As HtmlTitle
        Dim titleControl As New HtmlTitle()
        Dim parser As IParserAccessor = titleControl
        ' The title's text comes from a single literal child.
        parser.AddParsedSubObject(New LiteralControl("Record Selector"))
        Return titleControl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control3() As HtmlMeta
        Dim metaControl As New HtmlMeta()
        DirectCast(metaControl, IAttributeAccessor).SetAttribute("http-equiv", "pragma")
        metaControl.Content = "no-cache"
        Return metaControl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlHead1() As HtmlHead
        Dim headControl As New HtmlHead("head")
        ' The field is assigned before the children are added, so Head1 refers to the same
        ' instance that joins the tree.
        Head1 = headControl
        headControl.ID = "Head1"
        Dim titleControl As HtmlTitle = __BuildControl__control2()
        Dim metaControl As HtmlMeta
        Dim parser As IParserAccessor = headControl
        parser.AddParsedSubObject(titleControl)
        metaControl = __BuildControl__control3()
        parser.AddParsedSubObject(metaControl)
        ' Appends a slice of the shared string resource, read by offset and length; the form's
        ' later resource literal starts at offset 602, where this slice ends.
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 602, True))
        Return headControl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControluxTitle() As Label
        Dim labelControl As New Label()
        uxTitle = labelControl
        ' The theme skin is applied first, so the explicit font and text settings below override
        ' whatever the skin sets.
        labelControl.ApplyStyleSheetSkin(Me)
        labelControl.ID = "uxTitle"
        ' "Label" is only a placeholder; the title shows it unless other code sets Text.
        labelControl.Font.Bold = True
        Dim fontNames(0) As String
        fontNames(0) = "Tahoma"
        labelControl.Font.Names = fontNames
        labelControl.Font.Size = FontUnit.Smaller
        labelControl.Text = "Label"
        Return labelControl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControluxContainer() As Table
        Dim tableControl As New Table()
        ' Created empty; any rows or cells it shows must be added to uxContainer by other code.
        uxContainer = tableControl
        tableControl.ApplyStyleSheetSkin(Me)
        tableControl.ID = "uxContainer"
        Return tableControl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControluxSearch() As Button
        Dim buttonControl As New Button()
        ' Search, Clear and Close share the same width and colors; Search and Clear post back
        ' normally.
        uxSearch = buttonControl
        buttonControl.ApplyStyleSheetSkin(Me)
        buttonControl.ID = "uxSearch"
        buttonControl.Text = "Search"
        buttonControl.Width = Unit.Pixel(70)
        buttonControl.BackColor = Color.FromArgb(30, 80, 196)
        buttonControl.Font.Bold = True
        buttonControl.ForeColor = Color.White
        Return buttonControl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControluxClear() As Button
        Dim buttonControl As New Button()
        uxClear = buttonControl
        buttonControl.ApplyStyleSheetSkin(Me)
        buttonControl.ID = "uxClear"
        buttonControl.Text = "Clear"
        buttonControl.Width = Unit.Pixel(70)
        buttonControl.BackColor = Color.FromArgb(30, 80, 196)
        buttonControl.Font.Bold = True
        buttonControl.ForeColor = Color.White
        Return buttonControl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControluxClose() As Button
        Dim buttonControl As New Button()
        uxClose = buttonControl
        buttonControl.ApplyStyleSheetSkin(Me)
        buttonControl.ID = "uxClose"
        buttonControl.Text = "Close"
        buttonControl.Width = Unit.Pixel(70)
        ' The script closes the browser window and returns false, which cancels the postback, so
        ' no server click runs.
        buttonControl.OnClientClick = "window.close();return false;"
        buttonControl.BackColor = Color.FromArgb(30, 80, 196)
        buttonControl.Font.Bold = True
        buttonControl.ForeColor = Color.White
        Return buttonControl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControluxMaxRowCount() As TextBox
        Dim textBoxControl As New TextBox()
        uxMaxRowCount = textBoxControl
        textBoxControl.ApplyStyleSheetSkin(Me)
        textBoxControl.ID = "uxMaxRowCount"
        ' MaxLength 2 with a pixel width of 24 keeps the entry to two characters; "5" is the
        ' starting limit.
        textBoxControl.MaxLength = 2
        textBoxControl.Width = Unit.Pixel(24)
        DirectCast(textBoxControl, IAttributeAccessor).SetAttribute("Style", "text-align: right;")
        textBoxControl.Text = "5"
        Return textBoxControl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlCompareValidator1() As CompareValidator
        Dim validator As New CompareValidator()
        CompareValidator1 = validator
        validator.ApplyStyleSheetSkin(Me)
        validator.ID = "CompareValidator1"
        ' DataTypeCheck only tests that the text parses as an integer, with no range: "12" and
        ' "-3" pass, "ab" and "1." fail. Combined with MaxLength 2, the accepted values run from
        ' -9 to 99.
        validator.[Operator] = ValidationCompareOperator.DataTypeCheck
        ' On failure, focus goes back to uxMaxRowCount. Static display reserves the message's
        ' space even while it is hidden.
        validator.SetFocusOnError = True
        validator.Type = ValidationDataType.Integer
        validator.Display = ValidatorDisplay.Static
        validator.ErrorMessage = "Must be in Number."
        validator.ControlToValidate = "uxMaxRowCount"
        Return validator
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControluxMessage() As Label
        Dim labelControl As New Label()
        uxMessage = labelControl
        labelControl.ApplyStyleSheetSkin(Me)
        labelControl.ID = "uxMessage"
        labelControl.Font.Bold = True
        labelControl.Font.Size = FontUnit.Smaller
        labelControl.Text = "No records found."
        ' Hidden at first; other code must set Visible when a search returns nothing.
        labelControl.Visible = False
        Return labelControl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControluxMoreRecords() As Label
        Dim labelControl As New Label()
        uxMoreRecords = labelControl
        labelControl.ApplyStyleSheetSkin(Me)
        labelControl.ID = "uxMoreRecords"
        ' No text is set here; uxMoreRecords stays empty until other code fills it.
        Return labelControl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControluxValidationPlaceHolder() As PlaceHolder
        Dim placeHolderControl As New PlaceHolder()
        uxValidationPlaceHolder = placeHolderControl
        ' Unlike the other builders, this one applies no skin, since a PlaceHolder renders only
        ' its children.
        placeHolderControl.ID = "uxValidationPlaceHolder"
        Return placeHolderControl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControluxdatatextfield() As Label
        Dim labelControl As New Label()
        ' uxdatatextfield and uxdatavaluefield have no text or style here; they only carry values
        ' that other code sets or reads.
        uxdatatextfield = labelControl
        labelControl.ApplyStyleSheetSkin(Me)
        labelControl.ID = "uxdatatextfield"
        Return labelControl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControluxdatavaluefield() As Label
        Dim labelControl As New Label()
        uxdatavaluefield = labelControl
        labelControl.ApplyStyleSheetSkin(Me)
        labelControl.ID = "uxdatavaluefield"
        Return labelControl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control4(ByVal __ctrl As TableItemStyle)
        ' Gives the header row the same blue background and white text as the buttons.
        __ctrl.BackColor = Color.FromArgb(30, 80, 196)
        __ctrl.ForeColor = Color.White
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control6() As CommandField
        Dim selectField As New CommandField()
        ' Renders selection as an image button; clicking it posts back and selects that row.
        selectField.ButtonType = ButtonType.Image
        selectField.ShowSelectButton = True
        selectField.SelectImageUrl = "~/App_Themes/bank_theme1/Images/grid_select.gif"
        Return selectField
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control5(ByVal __ctrl As DataControlFieldCollection)
        Dim selectField As CommandField = __BuildControl__control6()
        ' Adds the select column to the grid's declared columns.
        __ctrl.Add(selectField)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControluxGrid() As GridView
        Dim gridControl As New GridView()
        uxGrid = gridControl
        gridControl.ApplyStyleSheetSkin(Me)
        gridControl.ID = "uxGrid"
        gridControl.AllowPaging = True
        ' Columns are not generated from the data, so the select field is the only column declared
        ' here; any others have to be added elsewhere.
        gridControl.AutoGenerateColumns = False
        gridControl.Width = Unit.Pixel(576)
        Dim keyNames(1) As String
        keyNames(0) = "Id"
        keyNames(1) = "Name"
        ' With two key names, each row's DataKeys entry carries both Id and Name, so a selected
        ' row yields both values without another lookup. The bound data must contain both fields.
        gridControl.DataKeyNames = keyNames
        ' Styles the grid's existing HeaderStyle object in place instead of replacing it.
        __BuildControl__control4(gridControl.HeaderStyle)
        __BuildControl__control5(gridControl.Columns)
        Return gridControl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlform1() As HtmlForm
        Dim formControl As New HtmlForm()
        form1 = formControl
        formControl.ID = "form1"
        Dim titleLabel As Label
        Dim validationHolder As PlaceHolder
        Dim textFieldLabel, valueFieldLabel As Label
        Dim grid As GridView
        Dim container As Table
        Dim searchButton, clearButton, closeButton As Button
        Dim maxRowCountBox As TextBox
        Dim maxRowCountValidator As CompareValidator
        Dim messageLabel, moreRecordsLabel As Label
        Dim parser As IParserAccessor = formControl
        ' Children are added in rendering order. The literal markup between controls opens and
        ' closes the layout tables, so moving a control also means moving the literals around it.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <table border=""0"" cellpadding=""0"" cellspacing=""6"" style=""width: 592px"">" & vbCrLf & "        <tr>" & vbCrLf & "            <td colspan=""4"" style=""width: 572px"">" & vbCrLf & "                "))
        titleLabel = __BuildControluxTitle()
        parser.AddParsedSubObject(titleLabel)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            </td>" & vbCrLf & "        </tr>" & vbCrLf & "        <tr>" & vbCrLf & "            <td colspan=""4"" style=""width: 572px"">" & vbCrLf & "                "))
        container = __BuildControluxContainer()
        parser.AddParsedSubObject(container)
        ' The nested button and row-limit table comes right after uxContainer in the same cell.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <table border=""0"" cellpadding=""0"" cellspacing=""0"" style=""width: 100%"">" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td style=""width: 45%"">" & vbCrLf & "                            "))
        searchButton = __BuildControluxSearch()
        parser.AddParsedSubObject(searchButton)
        clearButton = __BuildControluxClear()
        parser.AddParsedSubObject(clearButton)
        closeButton = __BuildControluxClose()
        parser.AddParsedSubObject(closeButton)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                        <td style=""text-align: right;"" colspan=""2"">" & vbCrLf & "                            <span style=""font-size: 10pt"">Show first </span>" & vbCrLf & "                            "))
        maxRowCountBox = __BuildControluxMaxRowCount()
        parser.AddParsedSubObject(maxRowCountBox)
        parser.AddParsedSubObject(New LiteralControl("<span" & vbCrLf & "                                style=""font-size: 10pt""> records."))
        ' The validator follows the "records." text, so its message appears after that text in the
        ' same span.
        maxRowCountValidator = __BuildControlCompareValidator1()
        parser.AddParsedSubObject(maxRowCountValidator)
        parser.AddParsedSubObject(New LiteralControl("</span></td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td style=""width: 45%"">" & vbCrLf & "                            "))
        messageLabel = __BuildControluxMessage()
        parser.AddParsedSubObject(messageLabel)
        ' Inserts the second resource slice, offset 602 and length 437, between the message label
        ' and uxMoreRecords.
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(602, 437, True))
        moreRecordsLabel = __BuildControluxMoreRecords()
        parser.AddParsedSubObject(moreRecordsLabel)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            </td>" & vbCrLf & "        </tr>" & vbCrLf & "    </table>" & vbCrLf & "    "))
        ' The placeholder, the two field labels and the grid sit outside the layout table but
        ' inside the form, so their postbacks carry the form's state.
        validationHolder = __BuildControluxValidationPlaceHolder()
        parser.AddParsedSubObject(validationHolder)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    &nbsp;&nbsp;" & vbCrLf & "    "))
        textFieldLabel = __BuildControluxdatatextfield()
        parser.AddParsedSubObject(textFieldLabel)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        valueFieldLabel = __BuildControluxdatavaluefield()
        parser.AddParsedSubObject(valueFieldLabel)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
        grid = __BuildControluxGrid()
        parser.AddParsedSubObject(grid)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        Return formControl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As usercontrols_recordselector_aspx)
        ' The theme is set before any child control is built, so each builder's
        ' ApplyStyleSheetSkin call and the page's theme processing see "bank_theme1". Setting it
        ' later in the lifecycle would raise an error.
        __ctrl.Theme = "bank_theme1"
        ' Culture is set up before the tree is built, so controls are created under the request's
        ' culture.
        InitializeCulture()
        Dim headControl As HtmlHead
        Dim formControl As HtmlForm
        Dim parser As IParserAccessor = __ctrl
        ' The doctype and opening html tag are emitted as plain text ahead of the head control.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
        headControl = __BuildControlHead1()
        parser.AddParsedSubObject(headControl)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        formControl = __BuildControlform1()
        parser.AddParsedSubObject(formControl)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        ' Must come before the tree is built, because the head and form builders read their
        ' resource-based literals through this pointer.
        Me.SetStringResourcePointer(__stringResource, 0)
        __BuildControlTree(Me)
        ' Ties the page's cache entry to the two files captured in the constructor.
        AddWrappedFileDependencies(__fileDependencies)
        ' Turns on request validation, so form, query and cookie values are checked for markup
        ' when they are first read.
        Request.ValidateInput()
    End Sub

    <DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        ' A fixed value the page framework uses to identify this page type; it should stay the
        ' same between builds of the same page.
        Return -21850893
    End Function

    <DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
        ' Passes the request straight to the base page pipeline and adds no handling of its own.
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
