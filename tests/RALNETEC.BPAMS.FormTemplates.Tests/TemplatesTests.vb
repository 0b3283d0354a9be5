<Collection("Database")>
Public Class TemplatesTests

    <Fact>
    Public Sub FireNOCIsSavedReadBackAndChanged()
        Dim oNOC As New NTFireNOC With {.ProposalID = 701, .OutwardNo = "FN/1", .FireNOCDate = #3/4/2026#, .FireNOCRemarks = "Cleared"}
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

End Class
