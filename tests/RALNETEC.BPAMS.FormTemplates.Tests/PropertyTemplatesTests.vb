''' <summary>
''' Tests for property templates. Property card and extract each have a head row plus detail,
''' ownership, attorney-group and attorney line rows. Plot amalgamation, plot subdivision, charity
''' registration and B form are single-row templates. A head is saved first, and its lines are then
''' created through the saved object; the line Get methods take the head ID before the proposal. The
''' tests check that a line update changes only the row it targets, so the other lines of the same
''' head and the other card's lines keep their values. The B form test also saves under a culture
''' whose decimal separator is a comma.
''' </summary>
<Collection("Database")>
Public Class PropertyTemplatesTests
    Inherits TCTransactionCheck

    <Fact>
    Public Sub PropertyCardHeadAndLinesAreSavedListedAndChanged()
        ' The head is saved first. Its returned ID is what the Get methods below use to list the
        ' card's lines.
        Dim oCard As New NTPropertyCard With {.ProposalID = 7501, .CardCount = 2, .CardRemarks = "Two cards"}
        Dim lID As Long = oCard.Save()
        Assert.True(lID > 0)

        Dim oRead As NTPropertyCard = New NTPropertyCard().GetNTPropertyCardHeadByID(7501, lID)
        Assert.Equal(lID, oRead.CardID)
        Assert.Equal(2, oRead.CardCount)
        Assert.Equal("Two cards", oRead.CardRemarks)
        oRead.CardRemarks = "Three cards"
        oRead.CardCount = 3
        oRead.Save()
        oRead = New NTPropertyCard().GetNTPropertyCardHeadByID(7501, lID)
        Assert.Equal(3, oRead.CardCount)
        Assert.Equal("Three cards", oRead.CardRemarks)

        ' Each Create is expected to return a positive value. The second argument, 1, is the line
        ' number; the next test filters on that number.
        Assert.True(oRead.CreateNTPropertyCardDetails(7501, 1, "S/12", "SH/4", #5/6/2025#, 2, 1250.55, "Equal", 1, 1, 1, 1) > 0)
        Assert.True(oRead.CreateNTPropertyCardOwnershipDetails(7501, "Asha Rao", 1, 625.35, "G1", "Signed", "None", "Person", 1) > 0)
        Assert.True(oRead.CreateNTPropertyCardAttornyGroupDetails(7501, "Ravi Shah", "G1", 1, 0) > 0)
        Assert.True(oRead.CreateNTPropertyCardAttornyDetails(7501, "Ravi Shah", "Asha Rao", 625.35, "R/9", 1) > 0)
        ' A second attorney for the same holder is added, so the update below can be shown to
        ' change only one row.
        oRead.CreateNTPropertyCardAttornyDetails(7501, "Ravi Shah", "Mohan Rao", 300, "R/11", 1)

        ' Argument order here is card ID, proposal, line number. This is the reverse of the head
        ' lookup, which takes proposal first.
        Dim oRow As DataRow = oRead.GetNTPropertyCardDetailsByID(lID, 7501, 1).Rows(0)
        Assert.Equal("S/12", oRow("SurveyNo"))
        Assert.Equal(#5/6/2025#, oRow("CardDate"))
        ' CDbl makes the check rest on the stored value, 1250.55, and not on the column's type.
        Assert.Equal(1250.55, CDbl(oRow("CumulativeArea")))
        oRow = oRead.GetNTPropertyCardOwnershipDetailsByID(lID, 7501).Rows(0)
        Assert.Equal("Asha Rao", oRow("OwnerName"))
        Assert.Equal(625.35, CDbl(oRow("IndivisualArea")))
        Assert.Equal("Person", oRow("OwnerType"))
        oRow = oRead.GetNTPropertyCardAttornyGroupDetailsByID(lID, 7501).Rows(0)
        Assert.Equal("G1", oRow("GroupNo"))
        ' The flag column is expected back as a Long (1L), not an Integer.
        Assert.Equal(1L, oRow("PAHSigned"))

        ' The update is keyed by proposal, holder and owner. That owner's row changes area from
        ' 625.35 to 600, reg no. from R/9 to R/10, and BIChecked from 1 to 0.
        oRead.UpdateNTPropertyCardAttornyDetails(7501, "Ravi Shah", "Asha Rao", 600, "R/10", 0)
        Dim oAttorneys As DataTable = oRead.GetNTPropertyCardAttornyDetailsByID(lID, 7501)
        ' There are still two rows: the update neither added a row nor overwrote the other owner's
        ' attorney.
        Assert.Equal(2, oAttorneys.Rows.Count)
        ' The test relies on rows coming back in the order they were inserted.
        Assert.Equal("R/10", oAttorneys.Rows(0)("RegNo"))
        Assert.Equal("R/11", oAttorneys.Rows(1)("RegNo")) ' the holder's other attorney stays
        ' Area is compared as a Double straight from the row, with no conversion.
        Assert.Equal(600.0, oAttorneys.Rows(0)("Area"))
        Assert.Equal(0L, oAttorneys.Rows(0)("BIChecked"))
    End Sub

    <Fact>
    Public Sub PropertyCardLinesAndChangesStayWithTheirOwnCard()
        ' Both cards share proposal 7502, so only the card ID can keep their lines and heads
        ' apart.
        Dim oFirst As New NTPropertyCard With {.ProposalID = 7502, .CardCount = 1, .CardRemarks = "First"}
        Dim oSecond As New NTPropertyCard With {.ProposalID = 7502, .CardCount = 1, .CardRemarks = "Second"}
        oFirst.Save()
        oSecond.Save()
        ' Both cards have a line numbered 1, so the line number alone does not pick a row.
        oFirst.CreateNTPropertyCardDetails(7502, 1, "S/1", "SH/1", #5/6/2025#, 1, 100, "Whole", 1, 0, 0, 1)
        oFirst.CreateNTPropertyCardDetails(7502, 2, "S/2", "SH/1", #5/7/2025#, 1, 200, "Whole", 1, 0, 0, 1)
        oSecond.CreateNTPropertyCardDetails(7502, 1, "S/9", "SH/2", #5/8/2025#, 1, 900, "Whole", 1, 0, 0, 1)
        oFirst.CreateNTPropertyCardAttornyDetails(7502, "Holder A", "Owner A", 100, "R/1", 1)
        oSecond.CreateNTPropertyCardAttornyDetails(7502, "Holder B", "Owner B", 900, "R/2", 1)

        ' The one-argument call returns only this card's two lines, not all three lines under the
        ' proposal.
        Assert.Equal(2, oFirst.GetNTPropertyCardDetailsByID(oFirst.CardID).Rows.Count)
        Dim oLines As DataTable = oFirst.GetNTPropertyCardDetailsByID(oFirst.CardID, 0, 2)
        Assert.Equal(1, oLines.Rows.Count)
        Assert.Equal("S/2", oLines.Rows(0)("SurveyNo"))

        oSecond.CardRemarks = "Second, changed"
        oSecond.Save()
        ' This updates the second card's attorney. The check below shows that the first card's R/1
        ' row is unchanged.
        oSecond.UpdateNTPropertyCardAttornyDetails(7502, "Holder B", "Owner B", 900, "R/3", 1)
        ' Changing the second head's remarks must leave the first head's remarks as they were.
        Assert.Equal("First", New NTPropertyCard().GetNTPropertyCardHeadByID(7502, oFirst.CardID).CardRemarks)
        Assert.Equal("Second, changed", New NTPropertyCard().GetNTPropertyCardHeadByID(7502, oSecond.CardID).CardRemarks)
        Assert.Equal("R/1", oFirst.GetNTPropertyCardAttornyDetailsByID(oFirst.CardID).Rows(0)("RegNo"))
        Assert.Equal("R/3", oSecond.GetNTPropertyCardAttornyDetailsByID(oSecond.CardID).Rows(0)("RegNo"))
    End Sub

    <Fact>
    Public Sub ExtractHeadAndLinesAreSavedListedAndChanged()
        Dim oExtract As New NTExtract With {.ProposalID = 7511, .UtaraCount = 2, .ExtractRemarks = "7/12 on file"}
        Dim lID As Long = oExtract.Save()
        Assert.True(lID > 0)

        Dim oRead As NTExtract = New NTExtract().GetNTExtractHeadByID(7511, lID)
        Assert.Equal(lID, oRead.ExtractID)
        Assert.Equal(2, oRead.UtaraCount)
        Assert.Equal("7/12 on file", oRead.ExtractRemarks)
        oRead.UtaraCount = 1
        oRead.Save()
        Assert.Equal(1, New NTExtract().GetNTExtractHeadByID(7511, lID).UtaraCount)

        ' The extract line takes an extra class text and one less flag than a property card line.
        Assert.True(oRead.CreateNTExtractDetails(7511, 1, "S/3", "H/1", #2/3/2024#, "Class I", 1, 410.45, "Whole", 1, 1, 1) > 0)
        Assert.True(oRead.CreateNTExtractDetails(7511, 2, "S/4", "H/2", #2/4/2024#, "Class I", 1, 90, "Whole", 0, 0, 1) > 0)
        Assert.True(oRead.CreateNTExtractOwnershipDetails(7511, "Meena Patil", 1, 410.45, "G2", "Signed", "Loan", 1) > 0)
        Assert.True(oRead.CreateNTExtractAttornyGroupDetails(7511, "Kiran Joshi", "G2", 1, 1) > 0)
        Assert.True(oRead.CreateNTExtractAttornyDetails(7511, "Kiran Joshi", "Meena Patil", 410.45, "R/5", 1) > 0)
        ' A second owner, a second group and a second attorney (same holder, other owner) are
        ' added, so the updates below can be shown to leave them alone.
        oRead.CreateNTExtractOwnershipDetails(7511, "Raj Patil", 0, 90, "G4", "Signed", "None", 1)
        oRead.CreateNTExtractAttornyGroupDetails(7511, "Asha Kale", "G4", 1, 1)
        oRead.CreateNTExtractAttornyDetails(7511, "Kiran Joshi", "Raj Patil", 90, "R/7", 1)

        ' The update is keyed by proposal and extract number 2. It changes the survey no., the
        ' date, and the area from 90 to 95.55.
        oRead.UpdateNTExtractDetails(7511, 2, "S/4A", "H/2", #3/4/2024#, "Class II", 2, 95.55, "Half", 1, 1, 0)
        Dim oLines As DataTable = oRead.GetNTExtractDetailsByID(lID, 7511)
        ' Sorting the view by UtaraNo makes the checks below independent of row order. The checks
        ' read DefaultView, not Rows.
        oLines.DefaultView.Sort = "UtaraNo"
        Assert.Equal(2, oLines.Rows.Count)
        Assert.Equal("S/3", oLines.DefaultView(0)("SurveyNo"))
        Assert.Equal(#2/3/2024#, oLines.DefaultView(0)("UtaraDate"))
        Assert.Equal("S/4A", oLines.DefaultView(1)("SurveyNo"))
        Assert.Equal(#3/4/2024#, oLines.DefaultView(1)("UtaraDate"))
        Assert.Equal(95.55, CDbl(oLines.DefaultView(1)("UtaraArea")))

        ' The ownership update is keyed by proposal and owner name. It changes the proposer flag
        ' from 1 to 0, the area from 410.45 to 400, and the status.
        oRead.UpdateNTExtractOwnershipDetails(7511, "Meena Patil", 0, 400, "G2", "Pending", "None", 1)
        ' The group update is keyed by holder; the group number changes from G2 to G3.
        oRead.UpdateNTExtractAttornyGroupDetails(7511, "Kiran Joshi", "G3", 0, 1)
        oRead.UpdateNTExtractAttornyDetails(7511, "Kiran Joshi", "Meena Patil", 400, "R/6", 1)
        Dim oRow As DataRow = oRead.GetNTExtractOwnershipDetailsByID(lID, 7511).Rows(0)
        Assert.Equal("Pending", oRow("OwnerGroupStatus"))
        Assert.Equal(400.0, oRow("IndivisualArea"))
        ' IsProposer is expected back as a Long (0L).
        Assert.Equal(0L, oRow("IsProposer"))
        Assert.Equal("G3", oRead.GetNTExtractAttornyGroupDetailsByID(lID, 7511).Rows(0)("GroupNo"))
        Assert.Equal("R/6", oRead.GetNTExtractAttornyDetailsByID(lID, 7511).Rows(0)("RegNo"))
        ' The extract's other owner, group and attorney keep their values.
        Assert.Equal("Signed", oRead.GetNTExtractOwnershipDetailsByID(lID, 7511).Rows(1)("OwnerGroupStatus"))
        ' Unlike the lines above, these rows are not sorted, so index 1 assumes insert order.
        Assert.Equal("G4", oRead.GetNTExtractAttornyGroupDetailsByID(lID, 7511).Rows(1)("GroupNo"))
        Assert.Equal("R/7", oRead.GetNTExtractAttornyDetailsByID(lID, 7511).Rows(1)("RegNo"))
    End Sub

    <Fact>
    Public Sub PlotAmalgamationAndSubdivisionAreSavedReadBackAndChanged()
        Dim oAmalgamation As New NTPlotAmalgamation With {.ProposalID = 7521, .OutwardNo = "PA/1", .PlotArea = 812.55, .PlotAmalgamationDate = #7/8/2025#, .PlotAmalgamationRemarks = "Two plots"}
        Dim lID As Long = oAmalgamation.Save()
        Assert.True(lID > 0)
        Dim oA As NTPlotAmalgamation = New NTPlotAmalgamation().GetNTPlotAmalgamationByID(7521, lID)
        Assert.Equal(lID, oA.PlotAmalgamationID)
        Assert.Equal("PA/1", oA.OutwardNo)
        ' PlotArea is a Double property and is compared directly with 812.55.
        Assert.Equal(812.55, oA.PlotArea)
        Assert.Equal(#7/8/2025#, oA.PlotAmalgamationDate)
        Assert.Equal("Two plots", oA.PlotAmalgamationRemarks)
        oA.PlotAmalgamationDate = #7/9/2025#
        oA.Save()
        Assert.Equal(#7/9/2025#, New NTPlotAmalgamation().GetNTPlotAmalgamationByID(7521, lID).PlotAmalgamationDate)

        ' lID is reused for the subdivision's new ID; the amalgamation checks are already done.
        Dim oSubdivision As New NTPlotSubdivision With {.ProposalID = 7522, .OutwardNo = "PS/1", .PlotArea = 300.35, .PlotSubdivisionDate = #9/10/2025#, .PlotSubdivisionRemarks = "Three parts"}
        lID = oSubdivision.Save()
        Assert.True(lID > 0)
        Dim oS As NTPlotSubdivision = New NTPlotSubdivision().GetNTPlotSubdivisionByID(7522, lID)
        Assert.Equal(lID, oS.PlotSubdivisionID)
        Assert.Equal("PS/1", oS.OutwardNo)
        Assert.Equal(300.35, oS.PlotArea)
        Assert.Equal(#9/10/2025#, oS.PlotSubdivisionDate)
        Assert.Equal("Three parts", oS.PlotSubdivisionRemarks)
        ' A whole-number area (280) must read back as 280.0.
        oS.PlotArea = 280
        oS.Save()
        Assert.Equal(280.0, New NTPlotSubdivision().GetNTPlotSubdivisionByID(7522, lID).PlotArea)
    End Sub

    <Fact>
    Public Sub CharityRegistrationIsSavedReadBackAndChanged()
        Dim oCharity As New NTCharityRegistration With {.ProposalID = 7531, .TrustRegistrationNo = "T/77", .RegisteredUnder = "Trusts Act", .CharityRegistrationDate = #11/12/2020#, .ExtraFSIDemand = 1, .NOCAttached = 0, .AimsObjectAttached = 1, .CharityRegistrationRemarks = "Registered"}
        Dim lID As Long = oCharity.Save()
        Assert.True(lID > 0)

        Dim oRead As NTCharityRegistration = New NTCharityRegistration().GetNTCharityRegistrationByID(7531, lID)
        Assert.Equal(lID, oRead.CharityRegistrationID)
        Assert.Equal("T/77", oRead.TrustRegistrationNo)
        Assert.Equal("Trusts Act", oRead.RegisteredUnder)
        Assert.Equal(#11/12/2020#, oRead.CharityRegistrationDate)
        ' All three flags are compared as Bytes.
        Assert.Equal(CByte(1), oRead.ExtraFSIDemand)
        Assert.Equal(CByte(0), oRead.NOCAttached)
        Assert.Equal(CByte(1), oRead.AimsObjectAttached)
        Assert.Equal("Registered", oRead.CharityRegistrationRemarks)

        oRead.NOCAttached = 1
        oRead.AimsObjectAttached = 0
        oRead.Save()
        oRead = New NTCharityRegistration().GetNTCharityRegistrationByID(7531, lID)
        Assert.Equal(CByte(1), oRead.NOCAttached)
        Assert.Equal(CByte(0), oRead.AimsObjectAttached)
    End Sub

    <Fact>
    Public Sub BformIsSavedReadBackAndChanged()
        ' OutWordNo is left unset, to check what a missing value reads back as.
        Dim oBform As New NTBform With {.ProposalID = 7541, .BFormDate = #1/15/2026#, .FinalPlotNo = "FP/21", .FinalPlotArea = 515.55, .TownPlanScheme = "TPS III", .IsBetterMentReq = 1, .ChallanNo = "CH/3", .ChallanDate = #1/20/2026#, .BFormRemaks = "Paid"}
        Dim lID As Long = oBform.Save()
        Assert.True(lID > 0)

        Dim oRead As NTBform = New NTBform().GetNTBFormByID(7541, lID)
        Assert.Equal(lID, oRead.BFormID)
        ' An unset OutWordNo reads back as an empty string.
        Assert.Equal("", oRead.OutWordNo)
        Assert.Equal(#1/15/2026#, oRead.BFormDate)
        Assert.Equal("FP/21", oRead.FinalPlotNo)
        Assert.Equal(515.55, oRead.FinalPlotArea)
        Assert.Equal("TPS III", oRead.TownPlanScheme)
        Assert.Equal(1, oRead.IsBetterMentReq)
        Assert.Equal("CH/3", oRead.ChallanNo)
        Assert.Equal(#1/20/2026#, oRead.ChallanDate)
        Assert.Equal("Paid", oRead.BFormRemaks)

        oRead.OutWordNo = "OW/8"
        ' The value 2 must be kept as written, as with the NOC flag.
        oRead.IsBetterMentReq = 2
        oRead.Save()
        oRead = New NTBform().GetNTBFormByID(7541, lID)
        Assert.Equal("OW/8", oRead.OutWordNo)
        Assert.Equal(2, oRead.IsBetterMentReq)

        ' A culture with a decimal comma still writes the area with a point.
        UnderCulture(Sub(oCulture) oCulture.NumberFormat.NumberDecimalSeparator = ",",
            Sub()
                ' New proposal 7542. The insert here and the update below both run while the
                ' thread culture uses a comma, so both save paths are covered.
                Dim oComma As New NTBform With {.ProposalID = 7542, .BFormDate = #1/15/2026#, .FinalPlotArea = 610.35, .ChallanDate = #1/20/2026#}
                lID = oComma.Save()
                Assert.Equal(610.35, New NTBform().GetNTBFormByID(7542, lID).FinalPlotArea)
                ' The update path saves 620.45 while the comma culture is still in force.
                oComma.FinalPlotArea = 620.45
                oComma.Save()
            End Sub)
        ' This read runs after UnderCulture has restored the old culture, and lID holds the ID
        ' assigned inside the lambda.
        Assert.Equal(620.45, New NTBform().GetNTBFormByID(7542, lID).FinalPlotArea)
    End Sub

End Class
