''' <summary>
''' Creates a proposal, issues a fee slip with a scrutiny fee for it and saves a Fire NOC, then
''' prints what the database gives back. The SQLite file that App.config names is created from the
''' library's Schema.sql when it does not exist.
''' </summary>
Module Program

    ''' <summary>
    ''' The DataSource setting is a connection string; the piece after its first "=" is taken as the
    ''' database file path, so the schema script runs only when that file is not there yet.
    ''' </summary>
    Sub Main()
        If Not File.Exists(Split(ConfigurationManager.AppSettings("DataSource"), "=")(1)) Then
            ' Schema.sql is read from the program's base directory. UpdateData runs it as one
            ' command, because the script does not start with DECLARE.
            RALNETEC.DataAccess.UpdateData(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schema.sql")))
        End If

        Dim oProposal As New LORRETORProposal With {.Title = "Residential building", .OwnerFName = "Asha", .OwnerLName = "Patil",
            .SurveyNo = "12/3", .PlotArea = 250.5, .ScrutinyFees = 1500, .InwardDate = Today, .ApprovalDate = #1/1/1900#}
        ' The returned id keys everything below: the proposal read, the slip, its fee set and the
        ' NOC.
        Dim lProposalID As Long = oProposal.CreateProposal()
        Console.WriteLine("New proposal id: " & lProposalID)
        ' A fresh object is used so that the values printed come back from the database, not from
        ' the object just built.
        oProposal = New LORRETORProposal
        oProposal.GetProposalRecord(1, lProposalID)
        Console.WriteLine("Proposal " & oProposal.ProposalID & ": " & oProposal.Title & ", owner " & oProposal.OwnerFName & " " &
            oProposal.OwnerLName & ", survey no. " & oProposal.SurveyNo & ", plot area " & oProposal.PlotArea)

        ' The slip number is made from the proposal id. PaymentDate gets the same no-date value
        ' the slip tests use for an unpaid slip.
        Dim oChallan As New LORRETORChallan With {.ProposalID = lProposalID, .ChallanNo = "SF/" & lProposalID, .ChallanType = "NC",
            .DepartmentType = "BP", .ChallanDate = Today, .CreatedOnDate = Today, .LastModifiedDate = Today, .PaymentDate = #1/1/1900#,
            .Owner = "Asha Patil", .TotalChallanAmount = 1500, .PaymentMode = "Cash"}
        ' The fee set is attached before CreateLORRETORChallan, so it is saved with the slip.
        oChallan.ChallanDetails = New LORRETORChallanDetails With {.ScrutinyCharges = 1500}
        Dim lChallanID As Long = oChallan.CreateLORRETORChallan()
        Dim lCount As Long
        oChallan = New LORRETORChallan
        ' The slip found is loaded into oChallan, and its count comes back through lCount. The
        ' line printed below calls that count the unpaid slips of the proposal.
        oChallan.GetLORRETORChallan(0, 0, lCount, lProposalID)
        Dim oFees As LORRETORChallanDetails = New LORRETORChallanDetails().GetChallanDetailsRecord(1, lChallanID)
        Console.WriteLine("Fee slip " & oChallan.ChallanNo & " (id " & oChallan.ChallanID & ", " & lCount & " unpaid for the proposal): type " &
            oChallan.ChallanType & ", dated " & oChallan.ChallanDate.ToString("yyyy-MM-dd") & ", total " & oChallan.TotalChallanAmount &
            ", scrutiny fee " & oFees.ScrutinyCharges)

        Dim oNOC As New NTFireNOC With {.ProposalID = lProposalID, .OutwardNo = "FN/" & lProposalID, .FireNOCDate = Today, .FireNOCRemarks = "No objection"}
        Dim lNOCID As Long = oNOC.Save()
        ' The NOC is read back by both the proposal id and the id that Save returned.
        oNOC = New NTFireNOC().GetNTFireNOCByID(lProposalID, lNOCID)
        Console.WriteLine("Fire NOC " & oNOC.FireNOCID & ": outward no. " & oNOC.OutwardNo & ", dated " &
            oNOC.FireNOCDate.ToString("yyyy-MM-dd") & ", " & oNOC.FireNOCRemarks)
    End Sub

End Module
