''' <summary>
''' Tests LORRETORBudgetChallanDetailsNew and CALRERABudgetChallanDetails against the shared test
''' database. The constructor seeds three budget heads and three challan budget lines once per run,
''' and the list tests below count on exactly those rows. In the filters, "ALL" (in any case) and -1
''' mean no filter, results are in ID order unless a sort is given, and a sort expression that fails
''' the check falls back to the id column. Putting the class in the "Database" collection keeps
''' xUnit from running it in parallel with other classes that use the same data.
''' </summary>
<Collection("Database")>
Public Class BudgetTests
    ''' <summary>
    ''' The flag is shared because xUnit builds a new instance for every test, so the constructor
    ''' runs once per test, but the seed rows must go in only once.
    ''' </summary>
    Private Shared mbSeeded As Boolean

    ' Budget heads 6001-6003 and the budget lines of challans 6002 and 6003, once a run.
    Public Sub New()
        If mbSeeded Then Return
        mbSeeded = True
        ' The fields are ID, head, code, type, description and parent. Two heads share "Fee's",
        ' whose apostrophe puts a quote inside the head filter's value. Two heads share code 6102,
        ' and two share parent 6001.
        For Each o As Object() In {New Object() {6001, "Fee's", 6101, "Inc", "Scrutiny", 6000}, New Object() {6002, "Fee's", 6102, "Exp", "Deposit", 6001}, New Object() {6003, "Tax", 6102, "Inc", "Deposit", 6001}}
            ' GetData is used for the INSERT because it is the data-access call that takes
            ' parameters; AddData does not.
            RALNETEC.DataAccess.GetData("INSERT INTO CALRERA_BudgetMaster (ID, BudgetHead, BudgetCode, Type, Description, ParentID) VALUES (@i, @h, @c, @t, @d, @p)", "",
                New Dictionary(Of String, Object) From {{"@i", o(0)}, {"@h", o(1)}, {"@c", o(2)}, {"@t", o(3)}, {"@d", o(4)}, {"@p", o(5)}})
        Next
        ' The fields are challan, budget and amount: challan 6002 gets budget 6011 at 20 and 6012
        ' at 10, and challan 6003 gets 6011 at 30.
        For Each a As Double() In {New Double() {6002, 6011, 20}, New Double() {6002, 6012, 10}, New Double() {6003, 6011, 30}}
            Call New LORRETORBudgetChallanDetailsNew With {.ChallanID = a(0), .BudgetID = a(1), .Amount = a(2)}.CreateBudgetDetails()
        Next
    End Sub

    Private Shared Function Values(ByVal poTable As DataTable, ByVal psColumn As String) As String
        ' Joins the column in row order, so each expected string checks the sort order as well as
        ' the set of rows.
        Return String.Join(",", poTable.Rows.Cast(Of DataRow)().Select(Function(r) r(psColumn).ToString()))
    End Function

    <Fact>
    Public Sub BudgetLineIsSavedReadBackAndChanged()
        Dim oLine As New LORRETORBudgetChallanDetailsNew With {.ChallanID = 6001, .BudgetID = 6010, .Amount = 150.35}
        ' CreateBudgetDetails is expected to return the ChallanID, 6001, not a new row id.
        Assert.Equal(6001L, oLine.CreateBudgetDetails())
        Dim oRead As New LORRETORBudgetChallanDetailsNew
        Dim iCount As Integer
        ' GetBudgetDetails both returns the rows and fills the object and the count, so one call
        ' serves all three asserts.
        Assert.Equal(150.35, CDbl(oRead.GetBudgetDetails(1, iCount, 6010, 6001).Rows(0)("Amount")))
        Assert.Equal(1, iCount)
        Assert.Equal(150.35, oRead.Amount)

        oRead.Amount = 175
        ' The object changed here still holds the keys loaded above, so the update reaches the
        ' same line; a new object then reads it back.
        oRead.UpdateBudgetDetails()
        Dim oAgain As New LORRETORBudgetChallanDetailsNew
        oAgain.GetBudgetDetails(1, 0, 6010, 6001)
        Assert.Equal(175.0, oAgain.Amount)
    End Sub

    <Fact>
    Public Sub BudgetHeadsAreListedFilteredAndSorted()
        Dim lCount As Long
        ' The Inc heads are 6001 (Scrutiny) and 6003 (Deposit), and Deposit sorts before Scrutiny,
        ' giving "6003,6001".
        Dim oHeads As DataTable = New LORRETORBudgetChallanDetailsNew().GetBudgetMaster(0, 0, lCount, psType:="Inc", SortOrder:="Description")
        Assert.Equal("6003,6001", Values(oHeads, "ID"))
        Assert.Equal(2L, lCount)
    End Sub

    <Theory>
    <InlineData(6002L, "ALL", -1L, "ALL", "ALL", -1L, "6002")>
    <InlineData(-1L, "Fee's", -1L, "all", "All", -1L, "6001,6002")>
    <InlineData(-1L, "ALL", 6102L, "ALL", "ALL", -1L, "6002,6003")>
    <InlineData(-1L, "ALL", -1L, "Inc", "ALL", -1L, "6001,6003")>
    <InlineData(-1L, "ALL", -1L, "ALL", "Deposit", -1L, "6002,6003")>
    <InlineData(-1L, "ALL", -1L, "ALL", "ALL", 6000L, "6001")>
    <InlineData(-1L, "ALL", -1L, "ALL", "ALL", -1L, "6001,6002,6003")>
    Public Sub BudgetMasterFiltersOnEachColumnGivenAndNotOnAllOrMinusOne(lID As Long, sHead As String, lCode As Long, sType As String, sDescription As String, lParent As Long, sExpected As String)
        ' For example, head "Fee's" matches 6001 and 6002, code 6102 matches 6002 and 6003, and
        ' parent 6000 matches only 6001. "all" and "All" still mean no filter.
        Assert.Equal(sExpected, Values(New LORRETORBudgetChallanDetailsNew().GetBudgetMaster(0, 0, 0, lID, sHead, lCode, sType, sDescription, lParent), "ID"))
    End Sub

    <Fact>
    Public Sub ChallanBudgetLinesAreListedFilteredAndSorted()
        Dim lCount As Long
        ' Challan 6002's amounts are 20 for 6011 and 10 for 6012, so the descending sort gives
        ' "6011,6012".
        Dim oLines As DataTable = New LORRETORBudgetChallanDetailsNew().GetChallanBudget(0, 0, lCount, 6002, SortOrder:="Amount", Orderby:=LORRETORBudgetChallanDetailsNew.SortOrd.DESCENDING)
        Assert.Equal("6011,6012", Values(oLines, "BudgetID"))
        Assert.Equal(2L, lCount)
    End Sub

    <Theory>
    <InlineData(6002L, -1L, "6002/6011,6002/6012")>
    <InlineData(-1L, 6011L, "6002/6011,6003/6011")>
    <InlineData(-1L, -1L, "6002/6011,6003/6011,6002/6012")>
    Public Sub ChallanBudgetFiltersOnChallanAndBudgetButNotOnMinusOne(lChallan As Long, lBudget As Long, sExpected As String)
        Dim oLines As DataTable = New LORRETORBudgetChallanDetailsNew().GetChallanBudget(0, 0, 0, lChallan, lBudget, "BudgetID, ChallanID")
        ' Only challans 6002 and 6003 are kept, because the first test adds a line for challan
        ' 6001 and tests run in no fixed order.
        Assert.Equal(sExpected, String.Join(",", From r In oLines.Rows.Cast(Of DataRow)() Where r("ChallanID") >= 6002 AndAlso r("ChallanID") <= 6003 Select r("ChallanID") & "/" & r("BudgetID")))
    End Sub

    <Fact>
    Public Sub SortOrderFailingTheCheckFallsBackToTheIdColumn()
        Dim oDetails As New LORRETORBudgetChallanDetailsNew
        ' "(Description)" fails the check, so the rows are sorted by ID descending, giving
        ' "6003,6002,6001" and not the Description order.
        Assert.Equal("6003,6002,6001", Values(oDetails.GetBudgetMaster(0, 0, 0, SortOrder:="(Description)", Orderby:=LORRETORBudgetChallanDetailsNew.SortOrd.DESCENDING), "ID"))
        ' Sorting by Amount would put 6012 (10) before 6011 (20); the result "6011,6012" shows the
        ' fallback column was used instead.
        Assert.Equal("6011,6012", Values(oDetails.GetChallanBudget(0, 0, 0, 6002, SortOrder:="(Amount)"), "BudgetID"))
    End Sub

    <Fact>
    Public Sub CalreraBudgetLineIsSavedLoadedListedAndDeleted()
        Dim oLine As New CALRERABudgetChallanDetails With {.ChallanId = 6101, .BudgetID = 6001, .Amount = 500.35, .Area = 12.35}
        oLine.Save()
        ' Save leaves ChallanId as it was given.
        Assert.Equal(6101L, oLine.ChallanId)
        Call New CALRERABudgetChallanDetails With {.ChallanId = 6101, .BudgetID = 6002, .Amount = 300, .Area = 4}.Save()
        Dim oRead As New CALRERABudgetChallanDetails
        oRead.GetByID(6101, 6001)
        Assert.Equal(500.35, oRead.Amount)
        Assert.Equal(12.35, oRead.Area)

        Dim oList As New CALRERABudgetChallanDetails
        ' GetAllChallans fills the object itself as a list, which is why Count and the index are
        ' read from oList.
        oList.GetAllChallans(6101, 6002)
        Assert.Equal(1, oList.Count)
        Assert.Equal(300.0, oList(0).Amount)
        ' The list is emptied so that the count after the next load reflects only that load.
        oList.Clear()
        oLine.Delete()
        oList.GetAllChallans(6101)
        Assert.Equal(1, oList.Count)
        Assert.Equal(6002L, oList(0).BudgetID)

        ' A line of the list is found and removed by its key "ChallanId,BudgetID".
        Assert.False(oList.Contains("6101,6001"))
        ' Remove of a key that is absent gives False and leaves the list unchanged.
        Assert.False(oList.Remove("6101,6001"))
        Assert.True(oList.Contains("6101,6002"))
        Assert.True(oList.Remove("6101,6002"))
        Assert.Equal(0, oList.Count)
    End Sub

    <Fact>
    Public Sub CalreraSaveUpdatesTheLineOfAnExistingPair()
        Call New CALRERABudgetChallanDetails With {.ChallanId = 6102, .BudgetID = 6001, .Amount = 100, .Area = 1}.Save()
        ' The second Save has the same ChallanId and BudgetID, so the count of 1 below shows it
        ' changed the line rather than adding one.
        Call New CALRERABudgetChallanDetails With {.ChallanId = 6102, .BudgetID = 6001, .Amount = 200, .Area = 2}.Save()
        Dim oList As New CALRERABudgetChallanDetails
        oList.GetAllChallans(6102)
        Assert.Equal(1, oList.Count)
        Assert.Equal(200.0, oList(0).Amount)
        Assert.Equal(2.0, oList(0).Area)
    End Sub

End Class
