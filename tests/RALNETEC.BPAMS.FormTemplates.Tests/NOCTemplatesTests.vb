''' <summary>
''' Round-trip tests for each NOC form template. Each test builds a template with its own ProposalID
''' (8501 to 8509), saves it, reads it back through a fresh instance by proposal and returned ID,
''' checks every field, then changes some fields, saves again and reads back. The tests are in the
''' "Database" collection, so the DatabaseFixture builds the SQLite database once per run, and the
''' run is not parallel. Rows from earlier tests stay in the database, and the separate proposal
''' numbers keep each test's rows apart. Through TCTransactionCheck, every test also fails if a save
''' left a transaction open on TCDataSource.
''' </summary>
<Collection("Database")>
Public Class NOCTemplatesTests
    Inherits TCTransactionCheck

    <Fact>
    Public Sub SEAppointmentIsSavedReadBackAndChanged()
        ' No other shown test uses proposal 8501, so the read-back below cannot find another
        ' test's row in the shared database.
        Dim oSE As New NTSEAppointment With {.ProposalID = 8501, .SiteEngineerID = 42, .IsSiteAddressMentioned = 1, .SEAppointmentDate = #4/26/2026#, .SEAppointmentRemarks = "Appointed"}
        ' The object has no ID yet, so this Save inserts; the test expects it to return the new
        ' row's ID.
        Dim lID As Long = oSE.Save()
        Assert.True(lID > 0)
        ' A fresh instance does the lookup, so the values come from the database and not from oSE.
        ' Proposal and ID are both passed.
        Dim oRead As NTSEAppointment = New NTSEAppointment().GetNTSEAppointmentByID(8501, lID)
        Assert.Equal(lID, oRead.SEAppointmentID)
        Assert.Equal(42L, oRead.SiteEngineerID)
        Assert.Equal(1, oRead.IsSiteAddressMentioned)
        ' Dates are compared by value, so storing and parsing the date must not shift the day.
        Assert.Equal(#4/26/2026#, oRead.SEAppointmentDate)
        Assert.Equal("Appointed", oRead.SEAppointmentRemarks)

        oRead.IsSiteAddressMentioned = 2
        oRead.SEAppointmentDate = #5/1/2026#
        ' The read-back object carries its ID, so this second Save updates the row; the test
        ' expects it to return 1, not a new ID.
        Assert.Equal(1L, CLng(oRead.Save()))
        oRead = New NTSEAppointment().GetNTSEAppointmentByID(8501, lID)
        ' The value 2 comes back as written, so this field is not cut down to 0 or 1 on the way.
        Assert.Equal(2, oRead.IsSiteAddressMentioned)
        Assert.Equal(#5/1/2026#, oRead.SEAppointmentDate)
    End Sub

    <Fact>
    Public Sub WaterPortabilityReportIsSavedReadBackAndChanged()
        Dim oReport As New NTWaterPortabilityReport With {.ProposalID = 8502, .LabName = "City Lab", .ReportDate = #2/3/2026#, .IsPortable = 1, .SpecialCondition = "Boil", .ReportRemarks = "Fit"}
        Dim lID As Long = oReport.Save()
        Assert.True(lID > 0)
        Dim oRead As NTWaterPortabilityReport = New NTWaterPortabilityReport().GetNTWaterPortabilityReportByID(8502, lID)
        Assert.Equal(lID, oRead.ReportID)
        Assert.Equal("City Lab", oRead.LabName)
        Assert.Equal(#2/3/2026#, oRead.ReportDate)
        ' IsPortable is compared with a Double, though it is set from a whole number above.
        Assert.Equal(1.0, oRead.IsPortable)
        Assert.Equal("Boil", oRead.SpecialCondition)
        Assert.Equal("Fit", oRead.ReportRemarks)

        oRead.IsPortable = 0
        oRead.SpecialCondition = "Filter"
        ' The update's return value is not checked here; only the changed fields are read again.
        oRead.Save()
        oRead = New NTWaterPortabilityReport().GetNTWaterPortabilityReportByID(8502, lID)
        Assert.Equal(0.0, oRead.IsPortable)
        Assert.Equal("Filter", oRead.SpecialCondition)
    End Sub

    <Fact>
    Public Sub OwnerPAHAffidavitWaterIsSavedReadBackAndChanged()
        Dim oAffidavit As New NTOwnerPAHAffidavitWater With {.ProposalID = 8503, .OutwardNo = "AW/7", .AffidavitDate = #6/7/2026#, .AffidavitRemarks = "Sworn"}
        Dim lID As Long = oAffidavit.Save()
        Assert.True(lID > 0)
        Dim oRead As NTOwnerPAHAffidavitWater = New NTOwnerPAHAffidavitWater().GetNTWaterAffidavitByID(8503, lID)
        Assert.Equal(lID, oRead.AffidavitID)
        Assert.Equal("AW/7", oRead.OutwardNo)
        Assert.Equal(#6/7/2026#, oRead.AffidavitDate)
        Assert.Equal("Sworn", oRead.AffidavitRemarks)

        oRead.OutwardNo = "AW/8"
        oRead.Save()
        ' A fresh instance reads the row, so the new outward number must have reached the
        ' database.
        Assert.Equal("AW/8", New NTOwnerPAHAffidavitWater().GetNTWaterAffidavitByID(8503, lID).OutwardNo)
    End Sub

    <Fact>
    Public Sub TitleSearchIsSavedReadBackAndChanged()
        Dim oSearch As New NTTitleSearch With {.ProposalID = 8504, .AdvFirstName = "Asha", .AdvMiddleName = "R", .AdvLastName = "Patil", .ReportDate = #7/8/2026#, .SearchReceiptNo = "SR/9", .ReportRemarks = "Clear title"}
        Dim lID As Long = oSearch.Save()
        Assert.True(lID > 0)
        Dim oRead As NTTitleSearch = New NTTitleSearch().GetNTReportByID(8504, lID)
        Assert.Equal(lID, oRead.ReportID)
        Assert.Equal("Asha", oRead.AdvFirstName)
        Assert.Equal("R", oRead.AdvMiddleName)
        Assert.Equal("Patil", oRead.AdvLastName)
        Assert.Equal(#7/8/2026#, oRead.ReportDate)
        Assert.Equal("SR/9", oRead.SearchReceiptNo)
        Assert.Equal("Clear title", oRead.ReportRemarks)

        oRead.AdvLastName = "Joshi"
        oRead.Save()
        Assert.Equal("Joshi", New NTTitleSearch().GetNTReportByID(8504, lID).AdvLastName)
    End Sub

    <Fact>
    Public Sub MAHADALeaseDeedWithRemarkUnsetSavesBlankAndIsChanged()
        ' MahadaRemark is left unset, to show how a missing remark is stored.
        Dim oDeed As New NTMAHADALeaseDeed With {.ProposalID = 8505, .LeaseEndDate = #12/31/2090#}
        Dim lID As Long = oDeed.Save()
        Assert.True(lID > 0)
        Dim oRead As NTMAHADALeaseDeed = New NTMAHADALeaseDeed().GetNTMAHADALeaseDeedByID(8505, lID)
        Assert.Equal(lID, oRead.MahadaID)
        Assert.Equal(#12/31/2090#, oRead.LeaseEndDate)
        ' An unset remark must read back as an empty string, not Nothing.
        Assert.Equal("", oRead.MahadaRemark)

        oRead.MahadaRemark = "Renewed"
        oRead.Save()
        Assert.Equal("Renewed", New NTMAHADALeaseDeed().GetNTMAHADALeaseDeedByID(8505, lID).MahadaRemark)
    End Sub

    <Fact>
    Public Sub DrainageNOCIsSavedReadBackAndChanged()
        Dim oNOC As New NTDrainageNOC With {.ProposalID = 8506, .OutwardNo = "DN/1", .IsBasement = 1, .DrainageNOCDate = #8/9/2026#, .DrainageNOCRemarks = "Connected"}
        Dim lID As Long = oNOC.Save()
        Assert.True(lID > 0)
        Dim oRead As NTDrainageNOC = New NTDrainageNOC().GetNTDrainageNOCByID(8506, lID)
        Assert.Equal(lID, oRead.DrainageNOCID)
        Assert.Equal("DN/1", oRead.OutwardNo)
        ' The flag is compared as a Byte, so it must keep that type through save and read.
        Assert.Equal(CByte(1), oRead.IsBasement)
        Assert.Equal(#8/9/2026#, oRead.DrainageNOCDate)
        Assert.Equal("Connected", oRead.DrainageNOCRemarks)

        ' Changing the flag back to 0 checks that a false flag is written and not skipped on
        ' update.
        oRead.IsBasement = 0
        oRead.DrainageNOCRemarks = "Pending"
        oRead.Save()
        oRead = New NTDrainageNOC().GetNTDrainageNOCByID(8506, lID)
        Assert.Equal(CByte(0), oRead.IsBasement)
        Assert.Equal("Pending", oRead.DrainageNOCRemarks)
    End Sub

    <Fact>
    Public Sub DevelopmentLayoutIsSavedReadBackAndChanged()
        Dim oLayout As New NTDevelopmentLayout With {.ProposalID = 8507, .OutwardNo = "DL/2", .DevLayoutDate = #9/10/2026#, .DevLayoutRemarks = "Approved"}
        Dim lID As Long = oLayout.Save()
        Assert.True(lID > 0)
        Dim oRead As NTDevelopmentLayout = New NTDevelopmentLayout().GetNTDevLayoutByID(8507, lID)
        Assert.Equal(lID, oRead.DevLayoutID)
        Assert.Equal("DL/2", oRead.OutwardNo)
        Assert.Equal(#9/10/2026#, oRead.DevLayoutDate)
        Assert.Equal("Approved", oRead.DevLayoutRemarks)

        oRead.DevLayoutDate = #10/11/2026#
        oRead.Save()
        Assert.Equal(#10/11/2026#, New NTDevelopmentLayout().GetNTDevLayoutByID(8507, lID).DevLayoutDate)
    End Sub

    <Fact>
    Public Sub WaterNOCIsSavedReadBackAndChanged()
        Dim oNOC As New NTWaterNOC With {.ProposalID = 8508, .OutwardNo = "WN/3", .WaterNOCDate = #11/12/2026#, .WaterNOCRemarks = "Supply available"}
        Dim lID As Long = oNOC.Save()
        Assert.True(lID > 0)
        Dim oRead As NTWaterNOC = New NTWaterNOC().GetNTWaterNOCByID(8508, lID)
        Assert.Equal(lID, oRead.WaterNOCID)
        Assert.Equal("WN/3", oRead.OutwardNo)
        Assert.Equal(#11/12/2026#, oRead.WaterNOCDate)
        Assert.Equal("Supply available", oRead.WaterNOCRemarks)

        oRead.WaterNOCRemarks = "Supply from 2027"
        oRead.Save()
        ' A remark that contains digits must come back as text, unchanged.
        Assert.Equal("Supply from 2027", New NTWaterNOC().GetNTWaterNOCByID(8508, lID).WaterNOCRemarks)
    End Sub

    <Fact>
    Public Sub TenementNOCIsSavedReadBackAndChanged()
        Dim oNOC As New NTTenementNOC With {.ProposalID = 8509, .TenementNOCDate = #1/13/2026#, .IsNOCGivenForAllTenements = 1, .TenementNOCRemarks = "All agreed"}
        Dim lID As Long = oNOC.Save()
        Assert.True(lID > 0)
        Dim oRead As NTTenementNOC = New NTTenementNOC().GetNTTenementNOCByID(8509, lID)
        Assert.Equal(lID, oRead.TenementNOCID)
        Assert.Equal(#1/13/2026#, oRead.TenementNOCDate)
        ' As with IsBasement, this flag is read back as a Byte.
        Assert.Equal(CByte(1), oRead.IsNOCGivenForAllTenements)
        Assert.Equal("All agreed", oRead.TenementNOCRemarks)

        oRead.IsNOCGivenForAllTenements = 0
        oRead.Save()
        ' A flag changed from 1 to 0 must be written by the update.
        Assert.Equal(CByte(0), New NTTenementNOC().GetNTTenementNOCByID(8509, lID).IsNOCGivenForAllTenements)
    End Sub

End Class
