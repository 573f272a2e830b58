Imports MySql.Data.MySqlClient
Imports Xunit

Public Class InventoryModuleTests
    Implements IDisposable

    ''' <summary>
    ''' Reads the connection string from the SHOP_DB environment variable and falls back to a local
    ''' test database when it is unset.
    ''' </summary>
    Private ReadOnly Cnn As New MySqlConnection(If(Environment.GetEnvironmentVariable("SHOP_DB"),
        "Server=localhost;Database=shop_test;User ID=shop;Password=shop"))

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from freshly wiped and
    ''' reseeded tables on its own open connection.
    ''' </summary>
    Public Sub New()
        Cnn.Open()
        For Each t In {"documenttype", "document", "docdetail", "materials", "UnitSmall", "Vendors", "Staffs"}
            Exec("DELETE FROM " & t)
        Next
        ' Document type 1 gets two rows, one for language value 1 and one for 2, which is why a
        ' LangID of 0 later returns each type-1 line twice.
        Exec("INSERT INTO documenttype VALUES (1,1,1,@p0,0,1),(1,1,2,@p1,0,1),(3,1,1,@p2,0,0),(17,1,1,@p3,0,0)", "Receive", "Nhap", "Transfer", "Count")
        Exec("INSERT INTO materials VALUES (10,@p0),(11,@p1)", "Sugar", "Milk")
        Exec("INSERT INTO UnitSmall VALUES (1,@p0)", "kg")
        Exec("INSERT INTO Vendors VALUES (1,1,1,@p0)", "Acme")
        Exec("INSERT INTO Staffs VALUES (1,@p0,@p1),(2,@p2,@p3)", "Lan", "Tran", "Minh", "Le")
        ' id, type, inventory, to inventory, status, date, materials
        AddDoc(1, 1, 5, 0, 2, "2026-01-05", 10)
        ' Document 2 carries two detail lines, so it appears twice when the material filter is 0.
        AddDoc(2, 1, 5, 0, 2, "2026-01-20", 10, 11)
        AddDoc(3, 1, 5, 0, 2, "2026-03-01", 10)
        ' Status 3 keeps this type-1 document out of every result, while document 7 of type 17
        ' with the same status is still returned.
        AddDoc(4, 1, 5, 0, 3, "2026-01-10", 10)
        AddDoc(5, 3, 1, 5, 2, "2026-01-10", 10)
        AddDoc(6, 3, 5, 5, 2, "2026-01-10", 10)
        AddDoc(7, 17, 5, 0, 3, "2026-01-10", 10)
        ' Document 8 sits at inventory 6 and shows up only when ProductLevelID is 0.
        AddDoc(8, 1, 6, 0, 2, "2026-01-25", 10)
    End Sub

    Private Sub Exec(Sql As String, ParamArray Values() As Object)
        Using cmd As New MySqlCommand(Sql, Cnn)
            ' Values map to @p0, @p1 and so on by position, so placeholders in the SQL must follow
            ' that numbering.
            For i = 0 To Values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, Values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub AddDoc(Id As Integer, Type As Integer, Level As Integer, ToInv As Integer, Status As Integer, DocDate As String, ParamArray Materials() As Integer)
        ' The date goes in once as @p5 and is reused to derive the month and year, and the id
        ' fills two columns.
        Exec("INSERT INTO document VALUES (@p0,1,@p1,@p2,@p3,@p4,@p5,MONTH(@p5),YEAR(@p5),@p0,1,1,1,1,2)", Id, Type, Level, ToInv, Status, DocDate)
        For Each m In Materials
            Exec("INSERT INTO docdetail VALUES (@p0,1,@p1,1)", Id, m)
        Next
    End Sub

    Private Function Lines(ProductLevelID As Integer, DocTypeIDList As String, MaterialID As Integer, LangID As Integer) As DataRow()
        ' The date range is passed as quoted SQL literals, so document 3, dated in March, falls
        ' outside it.
        Return New InventoryModule().MaterialDocumentType(ProductLevelID, DocTypeIDList, MaterialID,
            "'2026-01-01'", "'2026-02-01'", LangID, Cnn).Rows.Cast(Of DataRow).ToArray()
    End Function

    <Fact>
    Public Sub ReturnsApprovedLinesOfTheMaterialInRangeWithNames()
        Dim rows = Lines(5, "1", 10, 1)
        Assert.Equal({1, 2}, rows.Select(Function(r) CInt(r("DocumentID"))))
        For Each r In rows
            Assert.Equal("Sugar|kg|Acme|Lan Tran|Minh Le", String.Join("|", r("MaterialName"), r("UnitSmallName"), r("VendorName"), r("ApproveStaff"), r("InputStaff")))
        Next
    End Sub

    <Theory>
    <InlineData(5, "3", 10, 1, "5")>
    <InlineData(5, "17", 10, 1, "7")>
    <InlineData(0, "1", 10, 1, "1,2,8")>
    <InlineData(5, "1", 0, 1, "1,2,2")>
    <InlineData(5, "1", 10, 0, "1,1,2,2")>
    <InlineData(5, "", 10, 1, "1,6,2")>
    Public Sub AppliesInventoryStatusAndOptionalFilters(ProductLevelID As Integer, DocTypeIDList As String, MaterialID As Integer, LangID As Integer, Expected As String)
        Assert.Equal(Expected, String.Join(",", Lines(ProductLevelID, DocTypeIDList, MaterialID, LangID).Select(Function(r) r("DocumentID"))))
    End Sub

    ''' <summary>
    ''' Closes the connection that the constructor opened, once each test has finished.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Cnn.Dispose()
    End Sub
End Class
