''' <summary>
''' Round-trip tests for the notice-template classes. A head object is saved, detail lines are
''' attached to it where the template has them, and it is read back by proposal id and record id
''' into a new object. Fields are then changed and saved again, showing that a loaded object updates
''' its row instead of inserting one. Detail lines are compared through Texts in the order they were
''' created. The last tests cover the edge cases. A proposal without a row yields a blank object
''' carrying that proposal id. A broken statement is logged and yields 0 or Nothing, and a failed
''' save leaves no transaction open.
''' </summary>
<Collection("Database")>
Public Class TemplatesTests
    Inherits TCTransactionCheck

    <Fact>
    Public Sub FireNOCIsSavedReadBackAndChanged()
        Dim oNOC As New NTFireNOC With {.ProposalID = 701, .OutwardNo = "FN/1", .FireNOCDate = #3/4/2026#, .FireNOCRemarks = "Cleared"}
        ' Save inserts while the object has no record id and returns the new one; calling Save
        ' again on a loaded object updates that row, as the read-back with the same lID shows.
        Dim lID As Long = oNOC.Save()
        Assert.True(lID > 0)

        Dim oRead As NTFireNOC = New NTFireNOC().GetNTFireNOCByID(701, lID)
        Assert.Equal(lID, oRead.FireNOCID)
        Assert.Equal("FN/1", oRead.OutwardNo)
        Assert.Equal(#3/4/2026#, oRead.FireNOCDate)
        Assert.Equal("Cleared", oRead.FireNOCRemarks)

        oRead.FireNOCRemarks = "Cleared with conditions"
        oRead.Save()
        Assert.Equal("Cleared with conditions", New NTFireNOC().GetNTFireNOCByID(701, lID).FireNOCRemarks)
    End Sub

    <Fact>
    Public Sub FerfarHeadAndLinesAreSavedListedAndChanged()
        Dim oHead As New NTFerfar With {.ProposalID = 7001, .NoOfFerfar = 2, .FerfarRemarks = "Two entries"}
        ' Save must run first, because the detail lines are later listed under the head id it
        ' returned.
        Dim lID As Long = oHead.Save()
        Assert.True(lID > 0)
        Assert.True(oHead.CreateNTFerfarDetails("Entry 11") > 0)
        oHead.CreateNTFerfarDetails("Entry 12")

        Dim oRead As NTFerfar = New NTFerfar().GetNTFerfarHeadByID(7001, lID)
        Assert.Equal(lID, oRead.FerfarID)
        Assert.Equal(2L, oRead.NoOfFerfar)
        Assert.Equal("Two entries", oRead.FerfarRemarks)
        ' Texts flattens one column into an array in row order, so the expected order is the order
        ' the lines were created.
        Assert.Equal({"Entry 11", "Entry 12"}, Texts(oRead.GetNTFerfarDetailsByID(lID), "FerfarDetails"))

        oRead.NoOfFerfar = 3
        oRead.FerfarRemarks = "Three entries"
        ' NoOfFerfar is only a stored count; raising it to 3 leaves the number of lines at two.
        oRead.Save()
        oRead.UpdateNTFerfarDetails("Entry 13") ' rewrites every line of the head, as meant
        Dim oAgain As NTFerfar = New NTFerfar().GetNTFerfarHeadByID(7001, lID)
        Assert.Equal(3L, oAgain.NoOfFerfar)
        Assert.Equal("Three entries", oAgain.FerfarRemarks)
        Assert.Equal({"Entry 13", "Entry 13"}, Texts(oAgain.GetNTFerfarDetailsByID(lID), "FerfarDetails"))
    End Sub

    <Fact>
    Public Sub DemarcationHeadAndMeasurementLinesAreSavedListedAndChanged()
        Dim oHead As New NTDemarcation With {.ProposalID = 7003, .NoOfDemarcations = 1, .SubmissionDate = #2/10/2026#, .DemarcationRemarks = "East side"}
        Dim lID As Long = oHead.Save()
        Assert.True(lID > 0)
        ' Each measurement line carries a register number and a date and is listed under the head
        ' id set by Save.
        Assert.True(oHead.CreateNTDemarcationDetails("MR/7", #2/12/2026#) > 0)
        oHead.CreateNTDemarcationDetails("MR/9", #2/14/2026#)

        Dim oRead As NTDemarcation = New NTDemarcation().GetNTDemarcationHeadByID(7003, lID)
        Assert.Equal(lID, oRead.DemarcationID)
        Assert.Equal(1L, oRead.NoOfDemarcations)
        Assert.Equal(#2/10/2026#, oRead.SubmissionDate)
        Assert.Equal("East side", oRead.DemarcationRemarks)
        Dim oLines As DataTable = oRead.GetNTDemarcationDetailsByID(lID)
        Assert.Equal({"MR/7", "MR/9"}, Texts(oLines, "MeasurementRegNo"))
        ' The cell comes back as Object, so CDate is needed before comparing with a date literal.
        Assert.Equal(#2/12/2026#, CDate(oLines.Rows(0)("MeasurementDate")))

        oRead.NoOfDemarcations = 2
        oRead.SubmissionDate = #2/11/2026#
        oRead.Save()
        oRead.UpdateNTDemarcationDetails("MR/7", #2/13/2026#) ' the register number picks the line
        Dim oAgain As NTDemarcation = New NTDemarcation().GetNTDemarcationHeadByID(7003, lID)
        Assert.Equal(2L, oAgain.NoOfDemarcations)
        Assert.Equal(#2/11/2026#, oAgain.SubmissionDate)
        oLines = oAgain.GetNTDemarcationDetailsByID(lID)
        Assert.Equal({"MR/7", "MR/9"}, Texts(oLines, "MeasurementRegNo"))
        ' Only the MR/7 line's date moved; the MR/9 line keeps its date, and the row order is
        ' unchanged.
        Assert.Equal(#2/13/2026#, CDate(oLines.Rows(0)("MeasurementDate")))
        Assert.Equal(#2/14/2026#, CDate(oLines.Rows(1)("MeasurementDate")))
    End Sub

    <Fact>
    Public Sub ZoneMapHeadAndOneLinePerDemarcationAreSavedListedAndChanged()
        Dim oHead As New NTDevelopmentZone With {.ProposalID = 7004, .ZoneMapRemarks = "Residential"}
        Dim lID As Long = oHead.Save()
        Assert.True(lID > 0)
        ' The first argument is the demarcation the line belongs to and is what the later update
        ' matches on; the fourth is the road-widening effect flag.
        Assert.True(oHead.CreateNTDevelopmentZoneDetails(41, "ZM/1", #1/5/2026#, 1, "R1 zone") > 0)
        oHead.CreateNTDevelopmentZoneDetails(42, "ZM/2", #1/6/2026#, 0, "R2 zone")

        Dim oRead As NTDevelopmentZone = New NTDevelopmentZone().GetNTDevelopmentZoneHeadByID(7004, lID)
        Assert.Equal(lID, oRead.ZoneMapID)
        Assert.Equal("Residential", oRead.ZoneMapRemarks)
        oRead.ZoneMapRemarks = "Commercial"
        ' Head and lines are saved separately, so this Save of the remarks leaves the lines alone.
        oRead.Save()
        Assert.Equal("Commercial", New NTDevelopmentZone().GetNTDevelopmentZoneHeadByID(7004, lID).ZoneMapRemarks)

        ' Only the line of demarcation 42 changes; the details are text.
        oRead.UpdateNTDevelopmentZoneDetails(42, "ZM/3", #1/7/2026#, 1, "C1 zone")
        Dim oLines As DataTable = oRead.GetNTDevelopmentZoneDetailsByID(lID)
        Assert.Equal({"ZM/1", "ZM/3"}, Texts(oLines, "OutwardNo"))
        Assert.Equal({"R1 zone", "C1 zone"}, Texts(oLines, "ZoneMapDetails"))
        ' Texts uses CStr, so the flag column reads as "1"; the second line's flag went from 0 to
        ' 1 with the update.
        Assert.Equal({"1", "1"}, Texts(oLines, "RoadWideningEffect"))
        Assert.Equal(#1/5/2026#, CDate(oLines.Rows(0)("OutwardDate")))
        Assert.Equal(#1/7/2026#, CDate(oLines.Rows(1)("OutwardDate")))
    End Sub

    <Fact>
    Public Sub TaxClearanceHeadAndOneLinePerOwnerAreSavedListedAndChanged()
        Dim oHead As New NTTaxClearance With {.ProposalID = 7007, .ExtractID = 5, .TaxCertificateRemarks = "No dues"}
        Dim lID As Long = oHead.Save()
        Assert.True(lID > 0)
        ' The first argument identifies the owner and is what UpdateNTTaxCertificateDetails
        ' matches on.
        Assert.True(oHead.CreateNTTaxCertificateDetails(1, "TC/1", #4/1/2026#, #3/31/2027#) > 0)
        oHead.CreateNTTaxCertificateDetails(2, "TC/2", #4/2/2026#, #3/31/2027#)

        Dim oRead As NTTaxClearance = New NTTaxClearance().GetNTTaxCertificateHeadByID(7007, lID)
        Assert.Equal(lID, oRead.TaxCertificateID)
        Assert.Equal(5L, oRead.ExtractID)
        Assert.Equal("No dues", oRead.TaxCertificateRemarks)
        oRead.ExtractID = 6
        oRead.TaxCertificateRemarks = "No dues till March"
        oRead.Save()
        Dim oAgain As NTTaxClearance = New NTTaxClearance().GetNTTaxCertificateHeadByID(7007, lID)
        Assert.Equal(6L, oAgain.ExtractID)
        Assert.Equal("No dues till March", oAgain.TaxCertificateRemarks)

        ' Only the line of owner 2 changes.
        oRead.UpdateNTTaxCertificateDetails(2, "TC/3", #4/3/2026#, #9/30/2027#)
        Dim oLines As DataTable = oRead.GetNTTaxCertificateDetailsByID(lID)
        Assert.Equal({"TC/1", "TC/3"}, Texts(oLines, "OutwardNo"))
        Assert.Equal(#4/1/2026#, CDate(oLines.Rows(0)("OutwardDate")))
        ' Owner 1's line keeps both its dates, showing the update touched only owner 2.
        Assert.Equal(#3/31/2027#, CDate(oLines.Rows(0)("ValidTillDate")))
        Assert.Equal(#4/3/2026#, CDate(oLines.Rows(1)("OutwardDate")))
        Assert.Equal(#9/30/2027#, CDate(oLines.Rows(1)("ValidTillDate")))
    End Sub

    <Fact>
    Public Sub LandAquisitionIsSavedReadBackAndChanged()
        Dim oLand As New NTLandAquisition With {.ProposalID = 7008, .OutwardNo = "LA/1", .AquisitionDate = #5/1/2026#,
            .IsAffectedRoadWidening = 1, .RoadWideningMap = 1, .RoadWideningOutwardNo = "RW/1", .RoadWideningOutwardDate = #5/2/2026#,
            .IsAffectedResrv = 1, .ReservationMap = 1, .ReservationOutwardNo = "RS/1", .ReservationOutwardDate = #5/3/2026#,
            .IsAcquisitionInitiated = 1, .AquiredArea = 1234.56, .PurposeOfAquisition = "Road", .AquisitionProcedureDate = #5/4/2026#,
            .GBStandingResolutionNo = "GB/9", .ResolutionDate = #5/5/2026#, .PresentStage = "Award", .AwardNo = "AW/3",
            .CompensationGiven = "Yes", .PossesionOfLand = "Taken", .IsLORRETORNameAdded = 1, .LandAcqRemarks = "Done"}
        ' The fields are filled so the read-back covers the text, date, byte-flag and area columns
        ' together.
        Dim lID As Long = oLand.Save()
        Assert.True(lID > 0)

        Dim oRead As NTLandAquisition = New NTLandAquisition().GetNTLandAquisitionByID(7008, lID)
        With oRead
            Assert.Equal(lID, .AquisitionID)
            Assert.Equal({"LA/1", "RW/1", "RS/1", "Road", "GB/9", "Award", "AW/3", "Yes", "Taken", "Done"},
                {.OutwardNo, .RoadWideningOutwardNo, .ReservationOutwardNo, .PurposeOfAquisition, .GBStandingResolutionNo,
                 .PresentStage, .AwardNo, .CompensationGiven, .PossesionOfLand, .LandAcqRemarks})
            Assert.Equal({#5/1/2026#, #5/2/2026#, #5/3/2026#, #5/4/2026#, #5/5/2026#},
                {.AquisitionDate, .RoadWideningOutwardDate, .ReservationOutwardDate, .AquisitionProcedureDate, .ResolutionDate})
            ' The flags are compared as bytes, hence the Byte array on the expected side and
            ' CByte(0) further down.
            Assert.Equal(New Byte() {1, 1, 1, 1, 1, 1},
                {.IsAffectedRoadWidening, .RoadWideningMap, .IsAffectedResrv, .ReservationMap, .IsAcquisitionInitiated, .IsLORRETORNameAdded})
            Assert.Equal(1234.56, .AquiredArea)
            .ReservationMap = 0
            .AquiredArea = 1000.35
            .ResolutionDate = #6/1/2026#
            .PresentStage = "Possession"
            .Save()
        End With
        Dim oAgain As NTLandAquisition = New NTLandAquisition().GetNTLandAquisitionByID(7008, lID)
        Assert.Equal(CByte(0), oAgain.ReservationMap)
        Assert.Equal(1000.35, oAgain.AquiredArea)
        Assert.Equal(#6/1/2026#, oAgain.ResolutionDate)
        Assert.Equal("Possession", oAgain.PresentStage)
        ' LandAcqRemarks wasn't edited, so its value surviving the second Save shows untouched
        ' fields keep what was loaded.
        Assert.Equal("Done", oAgain.LandAcqRemarks)
    End Sub

    <Fact>
    Public Sub DPOpinionIsSavedWithUnsetTextsBlankReadBackAndChanged()
        ' Several text fields and flags are deliberately left unset to check what they read back
        ' as.
        Dim oDP As New NTDPOpinion With {.ProposalID = 7009, .DPopnoinDate = #7/1/2026#, .SanctionDate = #6/20/2026#, .Zone = "R1",
            .IsAffectedRoad = 1, .DPRoadWidth = 12.35, .RPRoadWidth = 9, .DP205RoadWidth = 15, .DP215RoadWidth = 18,
            .PlotDimensions = 30.45, .IsPlotDimensionMatch = 1, .IsDevZonigMap = 1}
        Dim lID As Long = oDP.Save()
        Assert.True(lID > 0)

        Dim oRead As NTDPOpinion = New NTDPOpinion().GetNTDPOpinionByID(7009, lID)
        With oRead
            Assert.Equal(lID, .DPOpinoinID)
            Assert.Equal(#7/1/2026#, .DPopnoinDate)
            Assert.Equal(#6/20/2026#, .SanctionDate)
            Assert.Equal("R1", .Zone)
            ' Text fields never assigned read back as empty strings, not Nothing.
            Assert.Equal({"", "", "", "", "", ""}, {.OutWardNo, .PropertyAddress, .TypeOfReservation, .SanctionNo, .FinalPlotNo, .DPopnionRemarks})
            Assert.Equal({12.35, 9, 15, 18, 30.45}, {.DPRoadWidth, .RPRoadWidth, .DP205RoadWidth, .DP215RoadWidth, .PlotDimensions})
            ' Flags never assigned come back as 0, while the three set to 1 keep that value.
            Assert.Equal({0, 1, 0, 1, 0, 0, 0, 0, 0, 1}, {.IsAffectedResrvation, .IsAffectedRoad, .IsFromSanctionLayout, .IsPlotDimensionMatch,
                .IsRevisedLayoutReq, .IsSubAmalgmationLayout, .IsSpecialCondition, .IsTownPlannigScheme, .IsBettermentChrgPaid, .IsDevZonigMap})
            .OutWardNo = "DP/9"
            .IsBettermentChrgPaid = 1
            .DP215RoadWidth = 24
            .SanctionDate = #6/25/2026#
            .Save()
        End With
        Dim oAgain As NTDPOpinion = New NTDPOpinion().GetNTDPOpinionByID(7009, lID)
        Assert.Equal("DP/9", oAgain.OutWardNo)
        Assert.Equal(1, oAgain.IsBettermentChrgPaid)
        Assert.Equal(24.0, oAgain.DP215RoadWidth)
        Assert.Equal(#6/25/2026#, oAgain.SanctionDate)
        Assert.Equal("R1", oAgain.Zone)
    End Sub

    <Fact>
    Public Sub GetForAProposalWithNoRowGivesAnEmptyObjectForThatProposal()
        ' With no row for the proposal, each getter returns an object carrying that proposal id
        ' and a record id of 0, not Nothing.
        Dim oFerfar As NTFerfar = New NTFerfar().GetNTFerfarHeadByID(7099)
        Dim oDemarcation As NTDemarcation = New NTDemarcation().GetNTDemarcationHeadByID(7099)
        Dim oZone As NTDevelopmentZone = New NTDevelopmentZone().GetNTDevelopmentZoneHeadByID(7099)
        Dim oTax As NTTaxClearance = New NTTaxClearance().GetNTTaxCertificateHeadByID(7099)
        Dim oDP As NTDPOpinion = New NTDPOpinion().GetNTDPOpinionByID(7099)
        Dim oLand As NTLandAquisition = New NTLandAquisition().GetNTLandAquisitionByID(7099)
        Assert.Equal({7099L, 0L}, {oFerfar.ProposalID, oFerfar.FerfarID})
        Assert.Equal({7099L, 0L}, {oDemarcation.ProposalID, oDemarcation.DemarcationID})
        Assert.Equal({7099L, 0L}, {oZone.ProposalID, oZone.ZoneMapID})
        Assert.Equal({7099L, 0L}, {oTax.ProposalID, oTax.TaxCertificateID})
        Assert.Equal({7099L, 0L}, {oDP.ProposalID, oDP.DPOpinoinID})
        Assert.Equal({7099L, 0L}, {oLand.ProposalID, oLand.AquisitionID})
        ' A details query for id 0 returns an empty table, so Rows.Count can be read without a
        ' Nothing check.
        Assert.Equal(0, oFerfar.GetNTFerfarDetailsByID(0).Rows.Count)

        ' Such an object saves as a new row for the proposal.
        oLand.AquisitionDate = #8/1/2026#
        ' The record id is still 0, so Save inserts a new row under proposal 7099.
        Dim lID As Long = oLand.Save()
        Assert.True(lID > 0)
        Assert.Equal(#8/1/2026#, New NTLandAquisition().GetNTLandAquisitionByID(7099, lID).AquisitionDate)
    End Sub

    <Fact>
    Public Sub FailingStatementIsLoggedAndGivesZeroOrNothing()
        Dim oOldError As IO.TextWriter = Console.Error
        Dim oError As New IO.StringWriter
        ' Renaming the head table makes every statement on it fail; the Finally renames it back so
        ' later tests in the collection find it again.
        RALNETEC.DataAccess.UpdateData("ALTER TABLE NT_FerfarHead RENAME TO NT_FerfarHeadAway")
        Console.SetError(oError)
        Try
            Dim oHead As New NTFerfar With {.ProposalID = 7010, .NoOfFerfar = 1, .FerfarRemarks = "Lost"}
            ' The failed insert is logged under "class.method: " and Save returns 0 without
            ' setting FerfarID.
            Assert.Equal(0L, CLng(oHead.Save()))
            Assert.Equal(0L, oHead.FerfarID)
            ' A failed lookup gives Nothing, unlike a missing row, which gives a blank object.
            Assert.Null(New NTFerfar().GetNTFerfarHeadByID(7010))
            Assert.Contains("NTFerfar.CreateNTFerfarHead: ", oError.ToString())
            Assert.Contains("NTFerfar.GetNTFerfarHeadByID: ", oError.ToString())
        Finally
            Console.SetError(oOldError)
            RALNETEC.DataAccess.UpdateData("ALTER TABLE NT_FerfarHeadAway RENAME TO NT_FerfarHead")
        End Try
    End Sub

    <Fact>
    Public Sub FailingSaveLeavesNoTransactionOpen()
        Dim oCard As New NTPropertyCard With {.ProposalID = 7011, .CardCount = 1}
        oCard.Save()
        ' NaN as the numeric argument makes the attorney-detail insert fail, and the method
        ' returns 0.
        Assert.Equal(0, oCard.CreateNTPropertyCardAttornyDetails(7011, "Holder", "Owner", Double.NaN, "R/1", 1))
        ' A successful BeginTrans on TCDataSource is taken as proof that the failed create left no
        ' transaction open. The probe transaction is rolled back at once using the flag BeginTrans
        ' returned.
        Dim bBegan As Boolean = RALNETEC.DataAccess.BeginTrans("TCDataSource")
        RALNETEC.DataAccess.RollBackTrans(bBegan, "TCDataSource")
        Assert.True(bBegan)

        ' The same check for the challan update, which reports failure as False and works on the
        ' DataSource connection.
        Assert.False(New LORRETORChallanNew With {.ProposalId = 7011, .TotalChallanAmount = Double.NaN}.UpdateChallan())
        bBegan = RALNETEC.DataAccess.BeginTrans("DataSource")
        RALNETEC.DataAccess.RollBackTrans(bBegan, "DataSource")
        Assert.True(bBegan)
    End Sub

    ''' <summary>
    ''' CStr throws on a DBNull cell, so the column must be filled on every row passed in.
    ''' </summary>
    Private Shared Function Texts(ByVal poTable As DataTable, ByVal psColumn As String) As String()
        Return poTable.Rows.Cast(Of DataRow)().Select(Function(oRow) CStr(oRow(psColumn))).ToArray()
    End Function

End Class
