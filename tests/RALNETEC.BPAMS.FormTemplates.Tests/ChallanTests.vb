''' <summary>
''' Tests the fee slip classes LORRETORChallan, LORRETORChallanDetails, LORRETORChallanNew and
''' LORRETORReconChallan against the shared database. The constructor seeds three type-R budget
''' heads (codes 9101 to 9103) once per run. NewSlip issues slips, and Find queries them through
''' GetLORRETORChallan, keeping the loaded slip in moFound for the asserts that follow. Lines and
''' HeaderFees read the stored tables directly through Sql, so the tests check what was written and
''' not only what the classes return. Each test uses its own proposal id (5001 to 5008), so its
''' counts are not disturbed by the others.
''' </summary>
<Collection("Database")>
Public Class ChallanTests

    ''' <summary>
    ''' Shared because xUnit builds a new instance per test, while the heads must be inserted once.
    ''' </summary>
    Private Shared mbSeeded As Boolean
    ''' <summary>
    ''' Set by each Find call, so it is valid only after a Find and holds the result of the latest
    ''' one.
    ''' </summary>
    Private moFound As LORRETORChallan

    ''' <summary>Budget heads of type R (Id, head, code), once a run.</summary>
    Public Sub New()
        If mbSeeded Then Exit Sub
        mbSeeded = True
        For Each oHead As Object() In {New Object() {5101, "Fee A", 9101}, New Object() {5102, "Fee B", 9102}, New Object() {5103, "Rada", 9103}}
            ' @h is used twice, so each head's description is its head name. The masters map codes
            ' 9101, 9102 and 9103 to ids 5101, 5102 and 5103.
            Sql("INSERT INTO LORRETOR_BudgetMaster (Id, BudgetHead, BudgetCode, Type, Description) VALUES (@i, @h, @c, 'R', @h)", "@i", oHead(0), "@h", oHead(1), "@c", oHead(2))
        Next
    End Sub

    ''' <summary>
    ''' pvPairs alternates parameter name and value, so it must have an even count; a dangling name
    ''' would index past the end.
    ''' </summary>
    Private Shared Function Sql(ByVal psSql As String, ByVal ParamArray pvPairs() As Object) As DataTable
        Dim oParameters As New Dictionary(Of String, Object)
        For i As Integer = 0 To UBound(pvPairs) Step 2
            oParameters(pvPairs(i)) = pvPairs(i + 1)
        Next
        ' GetData names the table "Table" when none is given; Tables(0) takes it either way.
        Return RALNETEC.DataAccess.GetData(psSql, "", oParameters).Tables(0)
    End Function

    ''' <summary>The budget lines of a slip as "ValueID:BudgetID=Amount;" in ValueID order.</summary>
    Private Shared Function Lines(ByVal plChallanID As Long) As String
        Dim sLines As String = ""
        ' ValueID is the fee's fixed slot: free heads 1 to 4, scrutiny 5, development 6, basement
        ' 13 and the combo head 14, as the expected strings below show.
        For Each oRow As DataRow In Sql("SELECT ValueID, BudgetID, Amount FROM BPPMC_ChallanBudgetDetails WHERE ChallanID = @c ORDER BY ValueID", "@c", plChallanID).Rows
            sLines &= oRow(0) & ":" & oRow(1) & "=" & oRow(2) & ";"
        Next
        Return sLines
    End Function

    Private Shared Function HeaderFees(ByVal plChallanID As Long) As String
        ' Rows(0) expects exactly one header row for the slip. An unset combo head prints as
        ' nothing, so "500,60," has an empty last field.
        Dim oRow As DataRow = Sql("SELECT ScrutinyAmount, DevelopmentCharges, RadaRodaComboHead FROM BPPMC_TemplateChallanDetails WHERE ChallanId = @c", "@c", plChallanID).Rows(0)
        Return oRow(0) & "," & oRow(1) & "," & oRow(2)
    End Function

    Private Shared Function NewSlip(ByVal plProposalID As Long, ByVal psType As String, ByVal pdtDate As Date, ByVal pdtPaid As Date, Optional ByVal poFees As LORRETORChallanDetails = Nothing, Optional ByVal psDept As String = "BP") As LORRETORChallan
        ' Every slip gets the same owner and total, and a number of type/proposal such as
        ' "NC/5001".
        Dim oSlip As New LORRETORChallan With {.ProposalID = plProposalID, .ChallanType = psType, .ChallanNo = psType & "/" & plProposalID,
            .ChallanDate = pdtDate, .PaymentDate = pdtPaid, .CreatedOnDate = pdtDate, .LastModifiedDate = pdtDate, .DepartmentType = psDept,
            .Owner = "R. Shah", .TotalChallanAmount = 640.35, .PaymentMode = "Cash"}
        ' The fee set is attached only when given, so slips made without it have no details.
        If poFees IsNot Nothing Then oSlip.ChallanDetails = poFees
        ' The assert inside the helper stops a test at the create step if the insert fails.
        Assert.True(oSlip.CreateLORRETORChallan() > 0)
        Return oSlip
    End Function

    ''' <summary>
    ''' How many slips GetLORRETORChallan finds; the one it loads is kept in moFound. piSortBy is a
    ''' System.Windows.Forms.SortOrder (1 ascending, 2 descending).
    ''' </summary>
    Private Function Find(ByVal plProposalID As Long, ByVal psType As String, ByVal piPaymentDue As Integer,
                          Optional ByVal pdtFrom As Date = #1/1/1900#, Optional ByVal pdtTo As Date = #1/1/1900#,
                          Optional ByVal psNo As String = "ALL", Optional ByVal psDept As String = "BP",
                          Optional ByVal psSortOn As String = "", Optional ByVal piSortBy As Integer = 1) As Long
        ' Starts at -1 so a count that is never written back cannot pass for 0.
        Dim lCount As Long = -1
        moFound = New LORRETORChallan
        ' The arguments are two zeros, the count, proposal, type, slip number, date range, payment
        ' state, department, sort column and sort direction.
        moFound.GetLORRETORChallan(0, 0, lCount, plProposalID, psType, psNo, pdtFrom, pdtTo, piPaymentDue, psDept, psSortOn, piSortBy)
        Return lCount
    End Function

    <Fact>
    Public Sub SlipIsIssuedWithItsFeeSet()
        Dim oFees As New LORRETORChallanDetails With {.ScrutinyCharges = 500.35, .DevelopmentCharges = 60, .ChargesHead1 = "9101@@Fee A", .Amount1 = 40.45, .RadaRodaComboHead = "9103@@Rada", .RadaRodaComboCharges = 40}
        ' A PaymentDate left empty is saved as SQL Server's no-date, 01/01/1900: the slip is unpaid.
        Dim oSlip As LORRETORChallan = NewSlip(5001, "NC", #3/1/2026#, Nothing, oFees)

        ' A payment state of 0 selects unpaid slips.
        Assert.Equal(1, Find(5001, "NC", 0))
        Assert.Equal(oSlip.ChallanID, moFound.ChallanID)
        Assert.Equal("NC/5001", moFound.ChallanNo)
        Assert.Equal("R. Shah", moFound.Owner)
        Assert.Equal(640.35, moFound.TotalChallanAmount)
        Assert.Equal(#3/1/2026#, moFound.ChallanDate)
        ' The combo head is stored in the header as its "code@@name" text, next to the scrutiny
        ' and development amounts.
        Assert.Equal("500.35,60,9103@@Rada", HeaderFees(oSlip.ChallanID))

        Dim oRead As LORRETORChallanDetails = New LORRETORChallanDetails().GetChallanDetailsRecord(1, oSlip.ChallanID)
        Assert.Equal(500.35, oRead.ScrutinyCharges)
        Assert.Equal(60, oRead.DevelopmentCharges)
        Assert.Equal("9101@@Fee A", oRead.ChargesHead1)
        Assert.Equal(40.45, oRead.Amount1)
        Assert.Equal("9103@@Rada", oRead.RadaRodaComboHead)
        Assert.Equal(40, oRead.RadaRodaComboCharges)

        ' So is a slip whose PaymentDate is never set.
        Assert.True(New LORRETORChallan With {.ProposalID = 5001, .ChallanType = "RC", .ChallanDate = #3/1/2026#, .DepartmentType = "BP"}.CreateLORRETORChallan() > 0)
        ' The RC slip's PaymentDate was never set, yet the unpaid filter still finds it.
        Assert.Equal(1, Find(5001, "RC", 0))
    End Sub

    <Fact>
    Public Sub FixedFeesAreBookedUnderTheirOwnIdsAndFreeHeadsUnderTheMasterId()
        ' Head 2 names no master row (wrong code), so it gets no line; zero fees get none either.
        Dim oFees As New LORRETORChallanDetails With {.ScrutinyCharges = 500, .BasementCharges = 75, .ChargesHead1 = "9101@@Fee A", .Amount1 = 40,
            .ChargesHead2 = "9102@@Fee A", .Amount2 = 30, .ChargesHead3 = "9102@@Fee B", .Amount3 = 20}
        ' A free head gets a line only when both the code and the name match a master. Head 1
        ' (9101, Fee A) becomes 5101, head 3 (9102, Fee B) becomes 5102, while scrutiny 500 and
        ' basement 75 are booked under the fixed ids 1001 and 1009.
        Dim oSlip As LORRETORChallan = NewSlip(5002, "NC", #3/1/2026#, #1/1/1900#, oFees)
        Assert.Equal("1:5101=40;3:5102=20;5:1001=500;13:1009=75;", Lines(oSlip.ChallanID))

        Dim oRead As LORRETORChallanDetails = New LORRETORChallanDetails().GetChallanDetailsRecord(1, oSlip.ChallanID)
        Assert.Equal("9101@@Fee A", oRead.ChargesHead1)
        ' Head 2 saved no line, so it reads back as Nothing and not as "0@@".
        Assert.Null(oRead.ChargesHead2)
        Assert.Equal("9102@@Fee B", oRead.ChargesHead3)
        Assert.Equal(75, oRead.BasementCharges)
    End Sub

    <Fact>
    Public Sub SlipIsFoundByProposalTypeNumberAndDate()
        Dim oSlip As LORRETORChallan = NewSlip(5003, "RC", #3/5/2026#, #3/6/2026#)
        ' A second, later paid slip of another type, so the type and number filters below have
        ' something to exclude.
        NewSlip(5003, "AN", #3/9/2026#, #3/9/2026#)

        ' A To date left at its default means today.
        Assert.Equal(1, Find(5003, "RC", 1, #3/1/2026#, psNo:="RC/5003"))
        ' The slip is found even though the To date was left at its default.
        Assert.Equal(oSlip.ChallanID, moFound.ChallanID)
        Assert.Equal(5003, moFound.ProposalID)
        Assert.Equal(#3/6/2026#, moFound.PaymentDate)
        ' A number that matches no slip gives a count of 0.
        Assert.Equal(0, Find(5003, "RC", 1, psNo:="RC/9"))
    End Sub

    <Fact>
    Public Sub PaymentStateTypeListDateRangeAndDepartmentChooseTheSlips()
        ' Four slips: NC unpaid, RC paid, AN paid and then reconciled, and NA paid but in
        ' department FD, so the default "BP" filter leaves it out.
        NewSlip(5004, "NC", #3/1/2026#, #1/1/1900#)
        Dim oRC As LORRETORChallan = NewSlip(5004, "RC", #3/5/2026#, #3/6/2026#)
        Dim oAN As LORRETORChallan = NewSlip(5004, "AN", #3/10/2026#, #3/11/2026#)
        NewSlip(5004, "NA", #3/12/2026#, #3/12/2026#, psDept:="FD")
        Dim oRecon As New LORRETORReconChallan With {.ChallanId = oAN.ChallanID, .ProposalID = 5004, .PaymentDate = #3/11/2026#, .ReconcileDate = #3/20/2026#}
        ' CreateReconciliationChallan returns the slip's id.
        Assert.Equal(oAN.ChallanID, oRecon.CreateReconciliationChallan())

        ' With the BP slips, state 0 gives NC only, 1 gives the paid RC and AN, 2 gives all three,
        ' and 3 gives RC alone, the paid slip with no reconciliation.
        Assert.Equal(1, Find(5004, "ALL", 0))
        Assert.Equal(2, Find(5004, "ALL", 1))
        Assert.Equal(3, Find(5004, "ALL", 2))
        Assert.Equal(1, Find(5004, "ALL", 3))
        Assert.Equal(oRC.ChallanID, moFound.ChallanID)
        ' Sorting by ChallanDate descending puts AN first, and the first row is the one loaded.
        Assert.Equal(3, Find(5004, "ALL", 2, psSortOn:="ChallanDate", piSortBy:=2))
        Assert.Equal(oAN.ChallanID, moFound.ChallanID)
        ' Ascending by type gives AN, NC, RC, so AN is loaded.
        Find(5004, "ALL", 2, psSortOn:="ChallanType", piSortBy:=1)
        Assert.Equal("AN", moFound.ChallanType)
        ' A comma list of types selects both listed types.
        Assert.Equal(2, Find(5004, "NC,AN", 2))
        ' The range starts after NC's date and ends before AN's, so of the three BP slips only RC
        ' falls inside it.
        Assert.Equal(1, Find(5004, "ALL", 2, #3/2/2026#, #3/9/2026#))
        Assert.Equal("RC", moFound.ChallanType)
        ' Listing both departments brings the FD slip back, giving all four.
        Assert.Equal(4, Find(5004, "ALL", 2, psDept:="BP,FD"))
        Assert.Equal(1, Find(5004, "ALL", 2, psDept:="FD"))
    End Sub

    <Fact>
    Public Sub SlipIsChangedAndMarkedPaid()
        Dim oSlip As LORRETORChallan = NewSlip(5005, "NC", #3/1/2026#, #1/1/1900#, New LORRETORChallanDetails With {.ScrutinyCharges = 500})
        Assert.Equal(1, Find(5005, "NC", 0))

        ' The found slip is reused for the update, so it keeps the ChallanID that Find loaded.
        Dim oPay As LORRETORChallan = moFound
        ' The stored fee set is loaded first, so the update carries scrutiny 500 along with the
        ' new development charge.
        oPay.ChallanDetails = New LORRETORChallanDetails().GetChallanDetailsRecord(1, oPay.ChallanID)
        oPay.ChallanDetails.DevelopmentCharges = 60
        oPay.PaymentDate = #3/4/2026#
        oPay.PaymentMode = "DD"
        oPay.BankName = "State Bank"
        ' UpdateLORRETORChallan reports success as True.
        Assert.True(oPay.UpdateLORRETORChallan())

        ' After the payment date is set, the slip leaves the unpaid filter and appears under paid.
        Assert.Equal(0, Find(5005, "NC", 0))
        Assert.Equal(1, Find(5005, "NC", 1))
        Assert.Equal(oSlip.ChallanID, moFound.ChallanID)
        Assert.Equal(#3/4/2026#, moFound.PaymentDate)
        Assert.Equal("DD", moFound.PaymentMode)
        Assert.Equal("State Bank", moFound.BankName)
        ' The header now shows the development charge, so the slip update also wrote the fee set.
        Assert.Equal("500,60,", HeaderFees(oSlip.ChallanID))

        ' A failing update says so.
        oPay.TotalChallanAmount = Double.NaN
        ' The update with a NaN total is expected to report the failure by returning False rather
        ' than throwing.
        Assert.False(oPay.UpdateLORRETORChallan())
    End Sub

    <Fact>
    Public Sub ChallanNewIssuesAndChangesASlip()
        ' LORRETORChallanNew uses its own property names (ProposalId, Challandate, DeptType and so
        ' on), yet Find through LORRETORChallan must see the slip it issues.
        Dim oNew As New LORRETORChallanNew With {.ProposalId = 5006, .ChallanType = "GNC", .ChallanNo = "G/1", .Challandate = #3/2/2026#,
            .CreatedOn = #3/2/2026#, .LastModified = #3/2/2026#, .PaymentDate = #1/1/1900#, .DeptType = "BP", .TotalChallanAmount = 900}
        Dim lID As Long = oNew.CreateLORRETORChallan()
        Assert.True(lID > 0)
        Assert.Equal(1, Find(5006, "GNC", 0))
        Assert.Equal(lID, moFound.ChallanID)
        Assert.Equal(900, moFound.TotalChallanAmount)

        oNew.PaymentDate = #3/3/2026#
        oNew.BankName = "Union Bank"
        ' UpdateChallan on the same object marks the slip paid, and the paid filter then finds it.
        Assert.True(oNew.UpdateChallan())
        Assert.Equal(1, Find(5006, "GNC", 1))
        Assert.Equal("Union Bank", moFound.BankName)
        Assert.Equal(#3/3/2026#, moFound.PaymentDate)
    End Sub

    <Fact>
    Public Sub FeeSetIsReadBackAndChanged()
        Dim oFees As New LORRETORChallanDetails With {.ScrutinyCharges = 500, .ChargesHead1 = "9101@@Fee A", .Amount1 = 40}
        Dim lID As Long = NewSlip(5007, "NC", #3/1/2026#, #1/1/1900#, oFees).ChallanID

        Dim oEdit As LORRETORChallanDetails = New LORRETORChallanDetails().GetChallanDetailsRecord(1, lID)
        oEdit.ScrutinyCharges = 650
        oEdit.DevelopmentCharges = 80
        ' This rewrites only the header amounts; the budget lines keep their old values until
        ' UpdateBudgetChallanDetails runs.
        oEdit.UpdateChallanDetails(1, lID)
        Assert.Equal("650,80,", HeaderFees(lID))
        ' The lines are rebuilt from the edited fee set: head 1 stays at 5101=40, scrutiny becomes
        ' 1001=650, development gets 1002=80, and heads 2 to 4 and the combo slot get lines with
        ' budget 0.
        oEdit.UpdateBudgetChallanDetails()
        ' The empty free heads and combo head get lines with budget 0.
        Assert.Equal("1:5101=40;2:0=0;3:0=0;4:0=0;5:1001=650;6:1002=80;14:0=0;", Lines(lID))

        Dim oRead As LORRETORChallanDetails = New LORRETORChallanDetails().GetChallanDetailsRecord(1, lID)
        Assert.Equal(650, oRead.ScrutinyCharges)
        Assert.Equal(80, oRead.DevelopmentCharges)
        Assert.Equal("9101@@Fee A", oRead.ChargesHead1)
        Assert.Equal(40, oRead.Amount1)
        ' The empty head 2 now has a line with budget 0, so it reads back as "0@@" and not as
        ' Nothing.
        Assert.Equal("0@@", oRead.ChargesHead2)
    End Sub

    <Fact>
    Public Sub ReconciliationIsRecordedReadAndChanged()
        ' Slips 5901 and 5902 are never issued; reconciliations are recorded for them anyway.
        For Each lChallan As Long In {5901, 5902}
            Dim oRecon As New LORRETORReconChallan With {.ChallanId = lChallan, .ProposalID = 5008, .ChallanNo = "R/" & lChallan, .PaymentMode = "Cash",
                .DraftChqNo = "", .BankName = "State Bank", .BranchName = "Fort", .DeptType = "BP", .ChallanAmount = 300.35, .PaymentDate = #3/4/2026#, .ReconcileDate = #3/9/2026#}
            ' Each create returns the ChallanId it was given.
            Assert.Equal(lChallan, oRecon.CreateReconciliationChallan())
        Next

        Dim oFirst As New LORRETORReconChallan
        ' Called with only the proposal, it loads the first reconciliation, the one for 5901.
        oFirst.GetReconciliationChallan(5008)
        Assert.Equal(5901, oFirst.ChallanId)
        Assert.Equal("Fort", oFirst.BranchName)
        Assert.Equal(#3/9/2026#, oFirst.ReconcileDate)

        ' With 2 as the first argument, every reconciliation of the proposal comes back as an
        ' array, in the order they were created.
        Dim oAll As LORRETORReconChallan() = New LORRETORReconChallan().GetReconciliationChallanRecord(2, 5008)
        Assert.Equal(2, oAll.Length)
        Assert.Equal("R/5902", oAll(1).ChallanNo)

        oFirst.ReconcileDate = #3/10/2026#
        oFirst.ChallanAmount = 350
        ' The update is keyed by proposal and challan, so only 5901's row changes.
        oFirst.UpdateReconciliationChallan(1, 5008, 5901)
        Dim oRead As LORRETORReconChallan = New LORRETORReconChallan().GetReconciliationChallanRecord(1, 5008, 5901)
        Assert.Equal(#3/10/2026#, oRead.ReconcileDate)
        Assert.Equal(350, oRead.ChallanAmount)
        ' The 5902 row keeps its amount of 300.35, which shows that the update touched only one
        ' slip.
        Assert.Equal(300.35, CType(New LORRETORReconChallan().GetReconciliationChallanRecord(1, 5008, 5902), LORRETORReconChallan).ChallanAmount)
    End Sub

End Class
