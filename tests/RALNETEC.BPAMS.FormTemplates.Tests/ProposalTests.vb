''' <summary>
''' Exercises the proposal, plot-detail and sanction-detail classes against a real database, along
''' with the static SQL-fragment helpers. Each round-trip test writes rows under its own proposal or
''' document id. It reads them into a fresh object, changes a few fields, saves, and reads again, so
''' both the write and load paths are checked. Failure paths are checked by capturing Console.Error,
''' where the loaders log the failing method's name instead of throwing. The Database collection
''' keeps these tests from running alongside others in that collection, which the consecutive-id
''' check relies on.
''' </summary>
<Collection("Database")>
Public Class ProposalTests

    ''' <summary>
    ''' Callers pass a distinct document id per test so rows from different tests don't collide, and
    ''' the asserts mirror these literal values.
    ''' </summary>
    Private Shared Function NewProposal(ByVal plDocId As Long) As LORRETORProposal
        Return New LORRETORProposal With {.DocId = plDocId, .Title = "Bungalow", .OwnerFName = "Asha", .SurveyNo = "12/3",
            .PlotArea = 1234.56, .ScrutinyFees = 2450.35, .RevNo = 2, .InwardDate = #2/3/2026#, .ApprovalDate = #3/4/2026#}
    End Function

    <Fact>
    Public Sub ProposalIsCreatedLoadedByIdOrDocIdAndChanged()
        Dim oProposal As LORRETORProposal = NewProposal(4001)
        ' CreateProposal returns the new id and also stores it on the object, which is what lets
        ' UpdateProposal on this same instance reach the row later.
        Dim lID As Long = oProposal.CreateProposal()
        Assert.True(lID > 0)
        Assert.Equal(lID, oProposal.ProposalID)

        Dim oRead As New LORRETORProposal
        ' Flag 1 looks the record up by proposal id; the later call with flag 2 looks it up by
        ' document id, so the same row is reached both ways.
        oRead.GetProposalRecord(1, lID)
        Assert.Equal(4001L, oRead.DocId)
        Assert.Equal("Bungalow", oRead.Title)
        Assert.Equal("12/3", oRead.SurveyNo)
        Assert.Equal(1234.56, oRead.PlotArea)
        Assert.Equal(2450.35, oRead.ScrutinyFees)
        Assert.Equal(2, oRead.RevNo)
        Assert.Equal(#2/3/2026#, oRead.InwardDate)
        Assert.Equal(#3/4/2026#, oRead.ApprovalDate)

        oProposal.Title = "Row house"
        oProposal.ApprovalDate = #5/6/2026#
        oProposal.UpdateProposal()
        Dim oByDoc As New LORRETORProposal
        ' Reading by document id returns the original lID, so the update changed the row in place
        ' instead of adding a second one.
        oByDoc.GetProposalRecord(2, 4001)
        Assert.Equal(lID, oByDoc.ProposalID)
        Assert.Equal("Row house", oByDoc.Title)
        Assert.Equal(#5/6/2026#, oByDoc.ApprovalDate)
    End Sub

    <Fact>
    Public Sub SecondProposalGetsTheNextIdAndKeepsItsOwnRow()
        Dim oFirst As LORRETORProposal = NewProposal(4002)
        Dim lFirst As Long = oFirst.CreateProposal()
        Dim oSecond As LORRETORProposal = NewProposal(4003)
        oSecond.Title = "Second"
        ' Ids are handed out consecutively, so another create running between these two would
        ' break the lFirst + 1 expectation.
        Assert.Equal(lFirst + 1, oSecond.CreateProposal())

        Dim oRead As New LORRETORProposal
        oRead.GetProposalRecord(1, lFirst)
        Assert.Equal("Bungalow", oRead.Title)
        oRead.GetProposalRecord(1, lFirst + 1)
        Assert.Equal("Second", oRead.Title)
    End Sub

    <Fact>
    Public Sub PlotDetailsAreSavedLoadedAndChanged()
        Dim oPlot As New LORRETORPlotDetails With {.ProposalID = 4010, .AreaZone = "Z1", .NoOfRccColumn = 12,
            .LocationType = "Corner", .North = "Road", .North_Value = "9 m", .East_Value = "Plot 7", .IndexValue = 1.55, .ReadyRecValue = 32000}
        ' CreatePlotDetails returns the proposal id the row was saved under (4010 here), and CLng
        ' normalises its return type for the comparison.
        Assert.Equal(4010L, CLng(oPlot.CreatePlotDetails()))

        Dim oRead As New LORRETORPlotDetails
        oRead.GetPlotDetailsRecord(1, 4010)
        Assert.Equal(4010L, oRead.ProposalID)
        Assert.Equal("Z1", oRead.AreaZone)
        Assert.Equal(12L, oRead.NoOfRccColumn)
        Assert.Equal("Corner", oRead.LocationType)
        Assert.Equal("Road", oRead.North)
        Assert.Equal("9 m", oRead.North_Value)
        Assert.Equal("Plot 7", oRead.East_Value)
        Assert.Equal(1.55, oRead.IndexValue)
        Assert.Equal(32000.0, oRead.ReadyRecValue)

        oRead.LocationType = "Inner"
        oRead.ReadyRecValue = 35000
        oRead.UpdatePlotDetails()
        Dim oAgain As New LORRETORPlotDetails
        oAgain.GetPlotDetailsRecord(1, 4010)
        Assert.Equal("Inner", oAgain.LocationType)
        Assert.Equal(35000.0, oAgain.ReadyRecValue)
        Assert.Equal("Z1", oAgain.AreaZone)
    End Sub

    <Fact>
    Public Sub SanctionDetailsAreLoadedAndChanged()
        ' The sanction row is seeded with parameterised SQL, so this test covers only loading and
        ' updating.
        RALNETEC.DataAccess.GetData("INSERT INTO BPPMC_TemplateSanctions (ProposalID, CCNo, CCDate, CoverageArea, BuildingHeight, " &
            "ResidentialArea, NonResidentialArea, Tenaments, ProfOffices, Shops, Offices, Units, TotalArea) " &
            "VALUES (@p, 'CC/1', @d, 120.55, 15, 300, 40, 6, 1, 2, 3, 12, 340)", "",
            New Dictionary(Of String, Object) From {{"@p", 4020}, {"@d", #1/15/2026#}})

        Dim oSanction As New LORRETORSanctionDetails
        oSanction.GetSanctionDetailsRecord(1, 4020)
        Assert.Equal(4020L, oSanction.ProposalID)
        Assert.Equal("CC/1", oSanction.CCNo)
        Assert.Equal(#1/15/2026#, oSanction.CCDate)
        Assert.Equal(120.55, oSanction.CoverageArea)
        Assert.Equal(12.0, oSanction.Units)
        Assert.Equal(340.0, oSanction.TotalArea)

        oSanction.CCNo = "CC/1A"
        oSanction.CCDate = #2/20/2026#
        oSanction.TotalArea = 355.35
        oSanction.UpdateSanctionDetails()
        Dim oRead As New LORRETORSanctionDetails
        oRead.GetSanctionDetailsRecord(1, 4020)
        Assert.Equal("CC/1A", oRead.CCNo)
        Assert.Equal(#2/20/2026#, oRead.CCDate)
        Assert.Equal(355.35, oRead.TotalArea)
        Assert.Equal(300.0, oRead.ResidentialArea)
    End Sub

    <Fact>
    Public Sub UnknownIdLeavesObjectsUnchangedAndIsLogged()
        ' The Finally restores the real stream even when an assert fails, so later tests don't
        ' write into this StringWriter.
        Dim oError As IO.TextWriter = Console.Error
        Dim oLog As New IO.StringWriter
        Console.SetError(oLog)
        Try
            Dim oProposal As New LORRETORProposal With {.Title = "Keep"}
            oProposal.GetProposalRecord(1, 4999)
            ' A missing id leaves previously set fields as they were instead of clearing them.
            Assert.Equal("Keep", oProposal.Title)
            Dim oPlot As New LORRETORPlotDetails With {.AreaZone = "Keep"}
            oPlot.GetPlotDetailsRecord(1, 4999)
            Assert.Equal("Keep", oPlot.AreaZone)
            Dim oSanction As New LORRETORSanctionDetails With {.CCNo = "Keep"}
            oSanction.GetSanctionDetailsRecord(1, 4999)
            Assert.Equal("Keep", oSanction.CCNo)
            oSanction.GetSanctionDetailsRecord(2, 4999) ' flag 2 builds no condition, so the query itself fails
            Assert.Equal("Keep", oSanction.CCNo)
        Finally
            Console.SetError(oError)
        End Try
        Dim sLog As String = oLog.ToString()
        Assert.Contains("LORRETORProposal.GetProposalRecord", sLog)
        Assert.Contains("LORRETORPlotDetails.GetPlotDetailsRecord", sLog)
        ' The sanction loader logs under the name spelled exactly as here, not as
        ' GetSanctionDetailsRecord.
        Assert.Contains("LORRETORSanctionDetails.GetSanctiondetails", sLog)
    End Sub

    <Fact>
    Public Sub GetNextIdStartsEachNewTableAtOneAndCountsOn()
        ' Each table name keeps its own counter starting at 1, so the 4D call doesn't advance the
        ' 4C sequence, which runs 1, 2, 3.
        Assert.Equal(1L, LORRETORProposal.GetNextId("TestCounter4C"))
        Assert.Equal(1L, LORRETORProposal.GetNextId("TestCounter4D"))
        Assert.Equal(2L, LORRETORProposal.GetNextId("TestCounter4C"))
        Assert.Equal(3L, LORRETORProposal.GetNextId("TestCounter4C"))
    End Sub

    <Fact>
    Public Sub SqlFragmentsAreBuilt()
        ' Columns are split on commas and each gets ASC, or DESC when the second argument is
        ' False; a blank list gives Nothing.
        Assert.Equal(" Order By Name ASC , InwardDate ASC ", New clsEnums().MkSortClause("Name,InwardDate"))
        Assert.Equal(" Order By Name DESC ", New clsEnums().MkSortClause("Name", False))
        Assert.Null(New clsEnums().MkSortClause("  "))
        ' GetQuote trims, doubles embedded single quotes and wraps the text in quotes, and True
        ' appends a % for LIKE, so " O'Neil " becomes 'O''Neil%'.
        Assert.Equal("'O''Neil%'", clsEnums.GetQuote(" O'Neil ", True))
        Assert.Equal("''", clsEnums.GetQuote("   "))
        Assert.Equal("'a', 'b', 'c'", clsEnums.GetQuoteForIn("a, b,c"))
        ' When both bounds are the placeholder default date no filter is produced, and when only
        ' the end is the placeholder the range runs to Date(GetDate()).
        Assert.Equal("  AND InwardDate  BETWEEN  '2026-01-01' AND '2026-01-31'" & vbNewLine,
            clsEnums.GetDateRangeFilteration(#1/1/2026#, #1/31/2026#, "InwardDate"))
        Assert.Equal("", clsEnums.GetDateRangeFilteration(#1/1/1900#, #1/1/1900#, "InwardDate"))
        Assert.Equal("  AND InwardDate  BETWEEN  '2026-01-01' AND  Date(GetDate()) " & vbNewLine,
            clsEnums.GetDateRangeFilteration(#1/1/2026#, #1/1/1900#, "InwardDate"))
    End Sub

End Class
