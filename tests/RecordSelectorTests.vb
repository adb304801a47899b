''' <summary>One test a job of the record selector, through the page as the site serves it.</summary>
Public Class RecordSelectorTests

    ''' <summary>
    ''' Four columns give two rows of two fields; the fields follow the query's column order, so
    ''' uxFieldValue0 to uxFieldValue3 stand for Id, Name, Amount and Joined in the tests below.
    ''' </summary>
    <Fact>
    Public Sub Opening_BuildsALabelledFieldPerColumnTwoToARow()
        Dim browser As New Browser()
        browser.Open()
        Assert.Equal({"Id:,Name:", "Amount:,Joined:"}, browser.FieldRows())
        Assert.Contains("uxSearch", browser.Html)
        ' Split on the comma, the list gives "name" and " AMOUNT". IsColumnconsidered trims both
        ' sides and ignores case, so just Name and Amount are kept, and they fill one row.
        browser.Open("visibleColumns=name, AMOUNT")
        Assert.Equal({"Name:,Amount:"}, browser.FieldRows())
        ' An UPDATE fails CheckQuery's "select … from" pattern and comes back as String.Empty, so
        ' no search form is built.
        browser.Open("Query=update Customers set Name = 'x'")
        Assert.Contains("Sql query provided is not valid", browser.Html)
        Assert.DoesNotContain("uxSearch", browser.Html)
        ' A connection is taken from the address by its name in web.config alone.
        browser.Open("connectionString=Records")
        Assert.Contains("uxFieldValue0", browser.Html)
        ' Open reads the page with GetStringAsync, which throws when the response is not a success
        ' status, so a page that refuses a raw connection string shows up as an exception.
        Assert.ThrowsAny(Of Exception)(Sub() browser.Open("connectionString=Data Source=|DataDirectory|Records.db"))
    End Sub

    <Fact>
    Public Sub Search_ListsJustTheMatchingRows()
        Dim browser As New Browser()
        browser.Open()
        ' Name is the second field. The three names that begin with "Al" are listed, and no
        ' uxMoreRecords label is rendered because nothing is left out.
        browser.Post("uxFieldValue1=Al", "uxSearch=Search")
        Assert.Equal({"Alice", "Alan", "Albert"}, browser.Column("Name"))
        Assert.Null(browser.Label("uxMoreRecords"))
        browser.Open()
        browser.Post("uxFieldValue0=3", "uxSearch=Search")
        Assert.Equal({"Albert"}, browser.Column("Name"))
        browser.Open()
        browser.Post("uxFieldValue3=2024-01-15", "uxSearch=Search")
        Assert.Equal({"Alice", "Albert"}, browser.Column("Name"))
        ' A column of another type (Int64 here) is compared with the text as typed.
        browser.Open("Query=select cast(Id as bigint) as Id, Name from Customers")
        browser.Post("uxFieldValue0=3", "uxSearch=Search")
        Assert.Equal({"Albert"}, browser.Column("Name"))
        ' The query's own WHERE and ORDER BY stand beside the criteria.
        browser.Open("Query=select Id, Name from Customers where Amount > 100 order by Name")
        browser.Post("uxFieldValue1=Al", "uxSearch=Search")
        Assert.Equal({"Albert", "Alice"}, browser.Column("Name"))
    End Sub

    <Fact>
    Public Sub Search_SaysWhatItDoesNotList()
        Dim browser As New Browser()
        browser.Open()
        ' With three matches and a limit of two, the label counts the rest: 3 − 2 = 1.
        browser.Post("uxFieldValue1=Al", "uxMaxRowCount=2", "uxSearch=Search")
        Assert.Equal({"Alice", "Alan"}, browser.Column("Name"))
        Assert.Equal("1 more records are there.", browser.Label("uxMoreRecords"))
        browser.Open("Query=select distinct Joined from Customers")
        browser.Post("uxMaxRowCount=2", "uxSearch=Search")
        ' Twelve distinct dates exist, two are shown and 10 are counted as more; dates are
        ' rendered as dd-MMM-yyyy.
        Assert.Equal({"15-Jan-2024", "03-Feb-2024"}, browser.Column("Joined"))
        Assert.Equal("10 more records are there.", browser.Label("uxMoreRecords"))
        browser.Open()
        browser.Post("uxFieldValue1=Zed", "uxSearch=Search")
        Assert.Empty(browser.Column("Name"))
        Assert.Equal("No records found.", browser.Label("uxMessage"))
    End Sub

    <Fact>
    Public Sub RowCount_MustBeANumber()
        Dim browser As New Browser()
        browser.Open()
        Assert.DoesNotContain("Must be in Number.", browser.Html)
        browser.Post("uxMaxRowCount=ab", "uxSearch=Search")
        Assert.Contains("Must be in Number.", browser.Html)
    End Sub

    <Fact>
    Public Sub PickingARow_HandsItBack()
        Dim browser As New Browser()
        browser.Open()
        browser.Post("uxFieldValue1=Al", "uxSearch=Search")
        ' Each grid row posts through an image button, and ASP.NET knows it was clicked from the
        ' .x and .y fields. ctl02 is the first data row, so ctl03 is the second, Alan. The text
        ' fields are posted again, so the search stands.
        browser.Post("uxGrid$ctl03$ctl00.x=1", "uxGrid$ctl03$ctl00.y=1")
        Assert.Equal("Alan", browser.Label("uxdatatextfield"))
        Assert.Equal("2", browser.Label("uxdatavaluefield"))
        Assert.Contains("nopostback('Alan','2');", browser.Html)
        Assert.Contains("window.returnValue = value + ""|"" + text;", browser.Html)
        ' A value is encoded for the grid, the label and the script.
        browser.Open()
        browser.Post("uxFieldValue0=14", "uxSearch=Search")
        Assert.Equal({"O&#39;Brien &amp; Sons"}, browser.Column("Name"))
        browser.Post("uxGrid$ctl02$ctl00.x=1", "uxGrid$ctl02$ctl00.y=1")
        Assert.Equal("O&#39;Brien &amp; Sons", browser.Label("uxdatatextfield"))
        Assert.Contains("nopostback('O\u0027Brien & Sons','14');", browser.Html)
        ' With autoPostBack the pick closes the dialog through CloseFormOK() instead.
        browser.Open("autoPostBack=True")
        browser.Post("uxFieldValue1=Al", "uxSearch=Search")
        browser.Post("uxGrid$ctl03$ctl00.x=1", "uxGrid$ctl03$ctl00.y=1")
        Assert.Contains("CloseFormOK();", browser.Html)
    End Sub

    <Fact>
    Public Sub HiddenGridColumn_StillComesBackOnAPick()
        Dim browser As New Browser()
        ' ctl04 is the third data row, Albert. His Id, 3, is still handed back although its grid
        ' column is hidden.
        browser.Open("hideColumnsGrid=Id")
        browser.Post("uxFieldValue1=Al", "uxSearch=Search")
        Assert.DoesNotContain(">Id</th>", browser.Html)
        Assert.Equal({"Alice", "Alan", "Albert"}, browser.Column("Name"))
        browser.Post("uxGrid$ctl04$ctl00.x=1", "uxGrid$ctl04$ctl00.y=1")
        Assert.Contains("nopostback('Albert','3');", browser.Html)
    End Sub

    <Fact>
    Public Sub SecondGridPage_ListsTheRowsAfterTheFirstTen()
        Dim browser As New Browser()
        browser.Open()
        ' An empty row count lists all fourteen rows, ten to a grid page. Page$2 is the paging
        ' post-back for the second page, which holds the last four.
        browser.Post("uxMaxRowCount=", "uxSearch=Search")
        Assert.Equal(10, browser.Column("Name").Length)
        browser.Post("__EVENTTARGET=uxGrid", "__EVENTARGUMENT=Page$2")
        Assert.Equal({"Ivan", "Judy", "Karl", "O&#39;Brien &amp; Sons"}, browser.Column("Name"))
    End Sub

    <Fact>
    Public Sub WithoutSearchBox_ListsTheRowsAtOnce()
        Dim browser As New Browser()
        browser.Open("ShowSearchBox=False")
        ' Five of the fourteen rows are shown, the same limit that leaves "9 more" in the next
        ' test.
        Assert.Equal({"Alice", "Alan", "Albert", "Bob", "Carla"}, browser.Column("Name"))
        Assert.DoesNotContain("uxFieldValue", browser.Html)
        Assert.DoesNotContain("uxSearch", browser.Html)
    End Sub

    <Fact>
    Public Sub FillRecordsInitially_ListsTheRowsOnOpening()
        Dim browser As New Browser()
        browser.Open("fillRecordsInitially=True")
        Assert.Equal({"Alice", "Alan", "Albert", "Bob", "Carla"}, browser.Column("Name"))
        Assert.Equal("9 more records are there.", browser.Label("uxMoreRecords"))
    End Sub

    <Fact>
    Public Sub Clear_EmptiesTheFieldsAndTheGrid()
        Dim browser As New Browser()
        browser.Open()
        browser.Post("uxFieldValue1=Al", "uxSearch=Search")
        browser.Post("uxClear=Clear")
        Assert.Empty(browser.Column("Name"))
        ' Post re-sends whatever the text boxes render, so a field still holding "Al" would appear
        ' as value="Al".
        Assert.DoesNotContain("value=""Al""", browser.Html)
    End Sub

End Class
