' Keeps one water yield report row from NT_WaterYieldReport on the "TCDataSource" connection. Save
' is the only public write: it updates when ReportID is above 0 and inserts otherwise. A
' successful insert stores the AddData result in ReportID, so the next Save on the same object
' updates. GetNTWaterYieldReportByID builds a new instance and fills it from the first matching
' row through Initialise_NTWaterYieldReport.
Imports System.Text
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Public Class NTWaterYieldReport
    Private mlProposalID As Int64 = 0
    Private mlReportID As Int64 = 0
    Private mdYieldQuantity As Double = 0
    Private msCompanyName As String = ""
    Private msYieldRemarks As String = ""
    Private msYieldMethod As String = ""
    ''' <summary>
    ''' Until YieldDate is set, this value is what the insert and the update write.
    ''' </summary>
    Private mdYieldDate As System.DateTime = #1/1/1900#

    Public Property ReportID() As Int64
        Get
            Return mlReportID
        End Get
        Set(ByVal Value As Int64)
            mlReportID = Value
        End Set
    End Property

    Public Property ProposalID() As Int64
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Int64)
            mlProposalID = Value
        End Set
    End Property

    Public Property YieldQuantity() As Double
        Get
            Return mdYieldQuantity
        End Get
        Set(ByVal Value As Double)
            mdYieldQuantity = Value
        End Set
    End Property

    Public Property CompanyName() As String
        Get
            Return msCompanyName
        End Get
        Set(ByVal Value As String)
            msCompanyName = Value
        End Set
    End Property

    Public Property YieldDate() As System.DateTime
        Get
            Return mdYieldDate
        End Get
        Set(ByVal Value As System.DateTime)
            mdYieldDate = Value
        End Set
    End Property

    Public Property YieldRemarks() As String
        Get
            Return msYieldRemarks
        End Get
        Set(ByVal Value As String)
            msYieldRemarks = Value
        End Set
    End Property

    Public Property YieldMethod() As String
        Get
            Return msYieldMethod
        End Get
        Set(ByVal Value As String)
            msYieldMethod = Value
        End Set
    End Property

    ''' <summary>
    ''' The SQL text is built before the transaction opens, so a failure there hands RollBackTrans a
    ''' flag that is still False. Any failure resets ReportID to 0 so the next Save tries the insert
    ''' again, and the error is logged under the class name NTStructuralWaterYieldReport.
    ''' </summary>
    Private Function CreateNTWaterYieldReport()
        Dim lstrSQL As New StringBuilder
        Dim lbTransBegun As Boolean
        Try
            lstrSQL.Append("INSERT INTO NT_WaterYieldReport").Append("(ProposalID, CompanyName,")
            lstrSQL.Append("YieldDate, YieldQuantity,").Append("YieldMethod, YieldRemarks) ")
            lstrSQL.Append("VALUES (").Append(mlProposalID & ", ")
            lstrSQL.Append(GetQuote(msCompanyName, False) & ", ")
            lstrSQL.Append(GetQuote(mdYieldDate, False) & ", ")
            lstrSQL.Append(mdYieldQuantity & ", ")
            lstrSQL.Append(GetQuote(msYieldMethod, False) & ", ")
            lstrSQL.Append(GetQuote(msYieldRemarks, False) & ")")
            lbTransBegun = BeginTrans("TCDataSource")
            ' ReportID and the result are set before the commit; if CommitTrans throws, the Catch
            ' sets both back to 0.
            mlReportID = AddData(lstrSQL.ToString, "NT_WaterYieldReport", "TCDataSource")
            CreateNTWaterYieldReport = mlReportID
            CommitTrans(lbTransBegun, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(lbTransBegun, "TCDataSource")
            CreateNTWaterYieldReport = 0
            mlReportID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
                        "NTStructuralWaterYieldReport", "CreateNTWaterYieldReport", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns a new instance, not Me, with ProposalID always set to plProposalID. A plReportID of
    ''' 0 drops the report filter and the first row for the proposal is used, so ProposalID 40 alone
    ''' gives WHERE ProposalID = 40. With no row the other fields keep their defaults, ReportID 0
    ''' among them, so saving that instance inserts. On an exception the result is Nothing.
    ''' </summary>
    Public Function GetNTWaterYieldReportByID(ByVal plProposalID As Int64, Optional ByVal plReportID As Int64 = 0)
        Dim lstrSQL As New StringBuilder
        Dim tdtNTWaterYieldReport As DataTable
        Dim tvNTWaterYieldReport As NTWaterYieldReport
        Try
            lstrSQL.Append("SELECT YieldReportID, ProposalID,").Append("CompanyName, YieldDate,")
            lstrSQL.Append("YieldQuantity, YieldMethod,").Append("YieldRemarks")
            lstrSQL.Append(" FROM NT_WaterYieldReport")
            lstrSQL.Append(" WHERE ProposalID = " & plProposalID)

            If plReportID <> 0 Then
                lstrSQL.Append(" AND YieldReportID = ").Append(plReportID)
            End If

            tdtNTWaterYieldReport = GetData(lstrSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            tvNTWaterYieldReport = New NTWaterYieldReport
            tvNTWaterYieldReport.ProposalID = plProposalID
            ' The row count is checked, so no match returns defaults instead of throwing as the
            ' budget classes do.
            If tdtNTWaterYieldReport.Rows.Count() <> 0 Then
                Initialise_NTWaterYieldReport(tvNTWaterYieldReport, tdtNTWaterYieldReport.Rows(0))
            End If
            GetNTWaterYieldReportByID = tvNTWaterYieldReport
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
                        "NTWaterYieldReport", "GetNTWaterYieldReportByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies through the properties. A null or unconvertible value in any column throws during
    ''' conversion, which the caller's Try logs, and the lookup then returns Nothing.
    ''' </summary>
    Private Sub Initialise_NTWaterYieldReport(ByRef pyNTWaterYieldReport As NTWaterYieldReport, ByVal pdtNTWaterYieldReport As DataRow)

        With pyNTWaterYieldReport
            .ReportID = pdtNTWaterYieldReport("YieldReportID")
            .ProposalID = pdtNTWaterYieldReport("ProposalID")
            .YieldDate = pdtNTWaterYieldReport("YieldDate")
            .YieldQuantity = pdtNTWaterYieldReport("YieldQuantity")
            .CompanyName = pdtNTWaterYieldReport("CompanyName")
            .YieldMethod = pdtNTWaterYieldReport("YieldMethod")
            .YieldRemarks = pdtNTWaterYieldReport("YieldRemarks")
        End With

    End Sub

    ''' <summary>
    ''' Rewrites every column, ProposalID included, for the row whose YieldReportID equals ReportID.
    ''' The result is the UpdateData return value, set before the commit; on failure it stays
    ''' Nothing and ReportID is unchanged.
    ''' </summary>
    Private Function UpdateNTWaterYieldReport()
        Dim lstrSQL As New StringBuilder
        Dim lbTransBegun As Boolean
        Dim llngRowsAffected As Int64
        Try
            lstrSQL.Append("UPDATE NT_WaterYieldReport ")
            lstrSQL.Append("SET ProposalID = ").Append(mlProposalID & ", ")
            lstrSQL.Append("CompanyName = ").Append(GetQuote(msCompanyName, False) & ", ")
            lstrSQL.Append("YieldDate = ").Append(GetQuote(mdYieldDate, False) & ", ")
            lstrSQL.Append("YieldQuantity = ").Append(mdYieldQuantity & ", ")
            lstrSQL.Append("YieldMethod = ").Append(GetQuote(msYieldMethod, False) & ", ")
            lstrSQL.Append("YieldRemarks = ").Append(GetQuote(msYieldRemarks, False))
            lstrSQL.Append(" WHERE YieldReportID = ").Append(mlReportID)
            lbTransBegun = BeginTrans("TCDataSource")
            llngRowsAffected = UpdateData(lstrSQL.ToString, "TCDataSource")
            UpdateNTWaterYieldReport = llngRowsAffected
            CommitTrans(lbTransBegun, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(lbTransBegun, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
                        "NTWaterYieldReport", "UpdateNTWaterYieldReport", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A new object has ReportID 0 and goes to CreateNTWaterYieldReport, while an object loaded
    ''' from a row with YieldReportID 15 goes to UpdateNTWaterYieldReport. A negative ReportID also
    ''' takes the insert path.
    ''' </summary>
    Public Function Save()
        If mlReportID > 0 Then
            Return UpdateNTWaterYieldReport()
        Else
            Return CreateNTWaterYieldReport()
        End If
    End Function

End Class
