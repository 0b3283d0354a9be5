''' <summary>
''' Round-trips each NT certificate class through the database. A Save on a new object returns a
''' positive id, and Get…ByID(proposal, id) reads the row into a fresh object whose fields are
''' compared. One or two fields are then changed, Save is called again on the loaded object, and a
''' fresh read shows the change. Each test uses its own ProposalID (8001 to 8010) so its rows never
''' meet another test's. The last test asks for a proposal with no row and expects an object holding
''' only that proposal id, with id 0, blank text and the no-date value.
''' </summary>
<Collection("Database")>
Public Class CertificateTemplatesTests
    Inherits TCTransactionCheck

    <Fact>
    Public Sub AllotmentLetterIsSavedReadBackAndChanged()
        ' Save on an object with no id inserts a row and returns the new id, which every later
        ' read uses.
        Dim lID As Long = New NTAllotmentLetter With {.ProposalID = 8001, .NameOfSociety = "Sai CHS", .AllotmentDate = #3/4/2026#, .Address = "Plot 4", .AllotmentArea = 120.55, .PersonToAllot = "R. Patil", .ConditionInLetter = "No sale", .AllotmentLetterRemarks = "Given"}.Save()
        Assert.True(lID > 0)
        Dim oRead As NTAllotmentLetter = New NTAllotmentLetter().GetNTAllotmentLetterByID(8001, lID)
        ' xUnit compares the two arrays element by element, so one assert checks both the id and
        ' the proposal.
        Assert.Equal({lID, 8001L}, {oRead.AllotmentLetterID, oRead.ProposalID})
        Assert.Equal({"Sai CHS", "Plot 4", "R. Patil", "No sale", "Given"}, {oRead.NameOfSociety, oRead.Address, oRead.PersonToAllot, oRead.ConditionInLetter, oRead.AllotmentLetterRemarks})
        ' Day and month in this date are both 12 or less, so a day/month swap would still give a
        ' valid date, and this assert would catch it.
        Assert.Equal(#3/4/2026#, oRead.AllotmentDate)
        ' The area has a fractional part, so the assert also checks that it comes back exactly as
        ' saved.
        Assert.Equal(120.55, oRead.AllotmentArea)

        oRead.AllotmentArea = 99.35
        oRead.AllotmentDate = #12/31/2026#
        ' This object came from a read and carries its id, so Save is expected to update that row
        ' rather than insert a new one.
        oRead.Save()
        oRead = New NTAllotmentLetter().GetNTAllotmentLetterByID(8001, lID)
        Assert.Equal(99.35, oRead.AllotmentArea)
        ' The new date has a day above 12, which cannot be read as a month, so it only round-trips
        ' when read month-first.
        Assert.Equal(#12/31/2026#, oRead.AllotmentDate)
    End Sub

    <Fact>
    Public Sub WaterYieldReportIsSavedReadBackAndChanged()
        Dim lID As Long = New NTWaterYieldReport With {.ProposalID = 8002, .CompanyName = "Aqua Labs", .YieldDate = #5/6/2026#, .YieldQuantity = 2500.45, .YieldMethod = "Pump test", .YieldRemarks = "Enough"}.Save()
        Assert.True(lID > 0)
        Dim oRead As NTWaterYieldReport = New NTWaterYieldReport().GetNTWaterYieldReportByID(8002, lID)
        Assert.Equal({lID, 8002L}, {oRead.ReportID, oRead.ProposalID})
        Assert.Equal({"Aqua Labs", "Pump test", "Enough"}, {oRead.CompanyName, oRead.YieldMethod, oRead.YieldRemarks})
        Assert.Equal(#5/6/2026#, oRead.YieldDate)
        Assert.Equal(2500.45, oRead.YieldQuantity)

        oRead.YieldQuantity = 1800.55
        oRead.Save()
        ' Reads back with a fresh object, so the value can only come from the stored row.
        Assert.Equal(1800.55, New NTWaterYieldReport().GetNTWaterYieldReportByID(8002, lID).YieldQuantity)
    End Sub

    <Fact>
    Public Sub AuthorityLetterIsSavedReadBackAndChanged()
        Dim lID As Long = New NTAuthorityLetter With {.ProposalID = 8003, .IsStampProper = 1, .LetterGivenBy = "Owner", .ArchitectID = 77, .AuthorityLetterDate = #7/8/2026#, .AuthorityLetterRemarks = "On stamp paper"}.Save()
        Assert.True(lID > 0)
        Dim oRead As NTAuthorityLetter = New NTAuthorityLetter().GetNTAuthorityLetterByID(8003, lID)
        Assert.Equal({lID, 8003L, 77L}, {oRead.AuthorityLetterID, oRead.ProposalID, oRead.ArchitectID})
        ' IsStampProper is compared as a Byte; the CByte gives both arguments the same type for
        ' Assert.Equal.
        Assert.Equal(CByte(1), oRead.IsStampProper)
        Assert.Equal({"Owner", "On stamp paper"}, {oRead.LetterGivenBy, oRead.AuthorityLetterRemarks})
        Assert.Equal(#7/8/2026#, oRead.AuthorityLetterDate)

        ' The flag is changed to 0, so the next read shows whether a zero byte is written rather
        ' than skipped.
        oRead.IsStampProper = 0
        oRead.Save()
        Assert.Equal(CByte(0), New NTAuthorityLetter().GetNTAuthorityLetterByID(8003, lID).IsStampProper)

        ' Under a day-first culture the letter keeps its date, saved and changed.
        UnderCulture(Sub(oCulture) oCulture.DateTimeFormat.ShortDatePattern = "dd/MM/yyyy",
            Sub()
                ' Only the proposal and date are set, so the rest of the letter keeps its
                ' defaults.
                oRead = New NTAuthorityLetter With {.ProposalID = 8010, .AuthorityLetterDate = #7/8/2026#}
                ' The id returned here replaces the first letter's id in lID and is used by the
                ' reads below.
                lID = oRead.Save()
                Assert.Equal(#7/8/2026#, New NTAuthorityLetter().GetNTAuthorityLetterByID(8010, lID).AuthorityLetterDate)
                oRead.AuthorityLetterDate = #7/9/2026#
                oRead.Save()
            End Sub)
        ' This read runs after the culture override, so it checks that the update made under
        ' day-first was stored as the intended date.
        Assert.Equal(#7/9/2026#, New NTAuthorityLetter().GetNTAuthorityLetterByID(8010, lID).AuthorityLetterDate)
    End Sub

    <Fact>
    Public Sub NAOrderIsSavedReadBackAndChangedWithUnsetTextBlank()
        ' AreaForNAOrder and NAOrderRemarks are never set, and CommercailArea is the property name
        ' as it stands.
        Dim lID As Long = New NTNAOrder With {.ProposalID = 8004, .NAOrderNO = "NA/12", .NAOrderDate = #9/10/2026#, .LandArea = 1000.55, .ResiArea = 600.35, .CommercailArea = 400.35}.Save()
        Assert.True(lID > 0)
        Dim oRead As NTNAOrder = New NTNAOrder().GetNAOrderByID(8004, lID)
        Assert.Equal({lID, 8004L}, {oRead.NAOrderID, oRead.ProposalID})
        ' The unset text fields come back as empty strings, not Nothing.
        Assert.Equal({"NA/12", "", ""}, {oRead.NAOrderNO, oRead.AreaForNAOrder, oRead.NAOrderRemarks})
        Assert.Equal(#9/10/2026#, oRead.NAOrderDate)
        ' All three areas have fractional parts, and each must come back exactly.
        Assert.Equal({1000.55, 600.35, 400.35}, {oRead.LandArea, oRead.ResiArea, oRead.CommercailArea})

        oRead.NAOrderRemarks = "Conditions apply"
        oRead.ResiArea = 700.55
        ' Saving a remark that was blank before, together with an area, shows that the update
        ' writes text and number columns alike.
        oRead.Save()
        oRead = New NTNAOrder().GetNAOrderByID(8004, lID)
        Assert.Equal("Conditions apply", oRead.NAOrderRemarks)
        Assert.Equal(700.55, oRead.ResiArea)
    End Sub

    <Fact>
    Public Sub SocietyNOCIsSavedReadBackAndChanged()
        Dim lID As Long = New NTSocietyNOC With {.ProposalID = 8005, .SocietyName = "Om CHS", .SocietyNOCDate = #11/12/2026#, .AddressInNOC = "Wing A", .AreaInNOC = "80 sq m", .NOCGivenTo = "Builder", .ConditionsInNOC = "Repair", .SocietyNOCRemarks = "Agreed"}.Save()
        Assert.True(lID > 0)
        Dim oRead As NTSocietyNOC = New NTSocietyNOC().GetNTSocietyNOCByID(8005, lID)
        Assert.Equal({lID, 8005L}, {oRead.SocietyNOCID, oRead.ProposalID})
        Assert.Equal({"Om CHS", "Wing A", "80 sq m", "Builder", "Repair", "Agreed"}, {oRead.SocietyName, oRead.AddressInNOC, oRead.AreaInNOC, oRead.NOCGivenTo, oRead.ConditionsInNOC, oRead.SocietyNOCRemarks})
        Assert.Equal(#11/12/2026#, oRead.SocietyNOCDate)

        oRead.NOCGivenTo = "Owner"
        oRead.Save()
        ' Only NOCGivenTo changed, and a fresh read is expected to show it.
        Assert.Equal("Owner", New NTSocietyNOC().GetNTSocietyNOCByID(8005, lID).NOCGivenTo)
    End Sub

    <Fact>
    Public Sub DevelopmentAgreementIsSavedReadBackAndChangedWithUnsetTextBlank()
        ' AddressOfDeveloper and DevlopmentAgreementRemarks are left unset on purpose, so the read
        ' can check that they come back blank.
        Dim lID As Long = New NTDevelopmentAgreement With {.ProposalID = 8006, .IsAgrreementReg = 1, .AreaMentioned = 450.55, .NameOfDeveloper = "Shree Builders"}.Save()
        Assert.True(lID > 0)
        Dim oRead As NTDevelopmentAgreement = New NTDevelopmentAgreement().GetNTDevelopmentAgreementByID(8006, lID)
        Assert.Equal({lID, 8006L}, {oRead.DevAgreementID, oRead.ProposalID})
        ' IsAgrreementReg is compared with an Integer literal, unlike the Byte flags of the other
        ' classes.
        Assert.Equal(1, oRead.IsAgrreementReg)
        Assert.Equal(450.55, oRead.AreaMentioned)
        Assert.Equal({"Shree Builders", "", ""}, {oRead.NameOfDeveloper, oRead.AddressOfDeveloper, oRead.DevlopmentAgreementRemarks})

        oRead.IsAgrreementReg = 0
        oRead.AddressOfDeveloper = "MG Road"
        ' The update clears the flag and fills a field that was blank, and both must show on the
        ' reread.
        oRead.Save()
        oRead = New NTDevelopmentAgreement().GetNTDevelopmentAgreementByID(8006, lID)
        Assert.Equal(0, oRead.IsAgrreementReg)
        Assert.Equal("MG Road", oRead.AddressOfDeveloper)
    End Sub

    <Fact>
    Public Sub TPOpinionIsSavedReadBackAndChanged()
        ' IsBetterMentChg is a flag saved as 1 and read back as a Byte.
        Dim lID As Long = New NTTPOpinion With {.ProposalID = 8007, .OutwardNo = "TP/9", .TPOpinionDate = #1/2/2026#, .FinalPlotNo = "FP 31", .OwnerName = "S. Joshi", .IsBetterMentChg = 1, .TPODetails = "Residential", .TPORemarks = "Fit"}.Save()
        Assert.True(lID > 0)
        Dim oRead As NTTPOpinion = New NTTPOpinion().GetNTTPOpinionByID(8007, lID)
        Assert.Equal({lID, 8007L}, {oRead.TPOpinionID, oRead.ProposalID})
        Assert.Equal({"TP/9", "FP 31", "S. Joshi", "Residential", "Fit"}, {oRead.OutwardNo, oRead.FinalPlotNo, oRead.OwnerName, oRead.TPODetails, oRead.TPORemarks})
        Assert.Equal(#1/2/2026#, oRead.TPOpinionDate)
        Assert.Equal(CByte(1), oRead.IsBetterMentChg)

        oRead.TPOpinionDate = #2/3/2026#
        oRead.Save()
        ' Only the date changes; a fresh read must return the new day and month, not swapped.
        Assert.Equal(#2/3/2026#, New NTTPOpinion().GetNTTPOpinionByID(8007, lID).TPOpinionDate)
    End Sub

    <Fact>
    Public Sub ArchitectOrEngineerRegistrationIsSavedReadBackAndChanged()
        ' ArchitectOrEngineerSelected is saved as 2 and read back as a Byte; the read method for
        ' this class is GetNTRegistrationByID.
        Dim lID As Long = New NTLncdArchOrEngrCert With {.ProposalID = 8008, .ArchitectOrEngineerSelected = 2, .ArchitectOrEngineerID = 55, .RegistrationRemarks = "Valid"}.Save()
        Assert.True(lID > 0)
        Dim oRead As NTLncdArchOrEngrCert = New NTLncdArchOrEngrCert().GetNTRegistrationByID(8008, lID)
        Assert.Equal({lID, 8008L, 55L}, {oRead.RegistrationID, oRead.ProposalID, oRead.ArchitectOrEngineerID})
        Assert.Equal(CByte(2), oRead.ArchitectOrEngineerSelected)
        Assert.Equal("Valid", oRead.RegistrationRemarks)

        oRead.ArchitectOrEngineerID = 56
        oRead.Save()
        ' The reread checks that the changed id of the architect or engineer was stored.
        Assert.Equal(56L, New NTLncdArchOrEngrCert().GetNTRegistrationByID(8008, lID).ArchitectOrEngineerID)
    End Sub

    <Fact>
    Public Sub StructuralStabilityReportIsSavedReadBackAndChanged()
        ' ExistingFloorGiven and ExistingFloorUnstable are Byte flags, saved as 1 and 0 so that
        ' both values are checked.
        Dim lID As Long = New NTStructuralStabilityReport With {.ProposalID = 8009, .SiteEngineerID = 12, .ReportDate = #4/5/2026#, .ReportSignBy = "K. Rao", .ExistingFloorGiven = 1, .ExistingFloorUnstable = 0, .ReportRemarks = "Stable"}.Save()
        Assert.True(lID > 0)
        Dim oRead As NTStructuralStabilityReport = New NTStructuralStabilityReport().GetNTStructuralStabilityReportByID(8009, lID)
        Assert.Equal({lID, 8009L, 12L}, {oRead.ReportID, oRead.ProposalID, oRead.SiteEngineerID})
        Assert.Equal({CByte(1), CByte(0)}, {oRead.ExistingFloorGiven, oRead.ExistingFloorUnstable})
        Assert.Equal({"K. Rao", "Stable"}, {oRead.ReportSignBy, oRead.ReportRemarks})
        Assert.Equal(#4/5/2026#, oRead.ReportDate)

        oRead.ExistingFloorUnstable = 1
        oRead.Save()
        ' The flag goes from 0 to 1, and the reread shows the update stored it.
        Assert.Equal(CByte(1), New NTStructuralStabilityReport().GetNTStructuralStabilityReportByID(8009, lID).ExistingFloorUnstable)
    End Sub

    <Fact>
    Public Sub GetForAProposalWithNoRowHoldsOnlyThatProposalID()
        ' No test saves anything for proposal 8400, so each read below finds no row.
        Dim oLetter As NTAllotmentLetter = New NTAllotmentLetter().GetNTAllotmentLetterByID(8400)
        ' With no row, the object keeps the proposal it was asked for, and its id stays 0.
        Assert.Equal({8400L, 0L}, {oLetter.ProposalID, oLetter.AllotmentLetterID})
        Assert.Equal("", oLetter.NameOfSociety)
        ' An absent date comes back as the no-date value, not as Nothing or the minimum date.
        Assert.Equal(#1/1/1900#, oLetter.AllotmentDate)
        Dim oYield As NTWaterYieldReport = New NTWaterYieldReport().GetNTWaterYieldReportByID(8400)
        ' The same empty result holds for each certificate class in turn.
        Assert.Equal({8400L, 0L}, {oYield.ProposalID, oYield.ReportID})
        Dim oAuthority As NTAuthorityLetter = New NTAuthorityLetter().GetNTAuthorityLetterByID(8400)
        Assert.Equal({8400L, 0L}, {oAuthority.ProposalID, oAuthority.AuthorityLetterID})
        Dim oNA As NTNAOrder = New NTNAOrder().GetNAOrderByID(8400)
        Assert.Equal({8400L, 0L}, {oNA.ProposalID, oNA.NAOrderID})
        Dim oSociety As NTSocietyNOC = New NTSocietyNOC().GetNTSocietyNOCByID(8400)
        Assert.Equal({8400L, 0L}, {oSociety.ProposalID, oSociety.SocietyNOCID})
        Dim oAgreement As NTDevelopmentAgreement = New NTDevelopmentAgreement().GetNTDevelopmentAgreementByID(8400)
        Assert.Equal({8400L, 0L}, {oAgreement.ProposalID, oAgreement.DevAgreementID})
        Dim oTP As NTTPOpinion = New NTTPOpinion().GetNTTPOpinionByID(8400)
        Assert.Equal({8400L, 0L}, {oTP.ProposalID, oTP.TPOpinionID})
        Dim oRegistration As NTLncdArchOrEngrCert = New NTLncdArchOrEngrCert().GetNTRegistrationByID(8400)
        Assert.Equal({8400L, 0L}, {oRegistration.ProposalID, oRegistration.RegistrationID})
        Dim oStability As NTStructuralStabilityReport = New NTStructuralStabilityReport().GetNTStructuralStabilityReportByID(8400)
        Assert.Equal({8400L, 0L}, {oStability.ProposalID, oStability.ReportID})
    End Sub

End Class
