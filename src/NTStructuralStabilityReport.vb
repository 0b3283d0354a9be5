Imports System.Text
Imports RALNETEC.DataAccess.ClsFunctions
Imports RALNETEC.DataAccess.DateFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Public Class NTStructuralStabilityReport

#Region " Variables "
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' The row key, read from and written to the StructStabilityID column. Zero means unsaved,
    ''' which Save uses to choose an insert over an update.
    ''' </summary>
    Private mlReportID As Long = 0
    Private mlSiteEngrID As Long = 0
    ''' <summary>
    ''' These two Byte flags are appended as bare numbers to both the INSERT and UPDATE statements,
    ''' so any value from 0 to 255 reaches the database unchanged.
    ''' </summary>
    Private mbExistingFloorGiven As Byte = 0
    Private mbExistingFloorUnstable As Byte = 0

    Private msReportSignBy As String = ""
    Private msReportRemarks As String = ""
    ''' <summary>
    ''' Stays at 1 January 1900 unless a caller assigns a date, and that is the date written if none
    ''' is set.
    ''' </summary>
    Private mdReportDate As Date = New Date(1900, 1, 1)
#End Region

#Region " Properties"
    Public Property ReportID() As Long
        Get
            ReportID = mlReportID
        End Get
        Set(ByVal Value As Long)
            mlReportID = Value
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            ProposalID = mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property SiteEngineerID() As Long
        Get
            SiteEngineerID = mlSiteEngrID
        End Get
        Set(ByVal Value As Long)
            mlSiteEngrID = Value
        End Set
    End Property

    Public Property ExistingFloorGiven() As Byte
        Get
            ExistingFloorGiven = mbExistingFloorGiven
        End Get
        Set(ByVal Value As Byte)
            mbExistingFloorGiven = Value
        End Set
    End Property

    Public Property ExistingFloorUnstable() As Byte
        Get
            ExistingFloorUnstable = mbExistingFloorUnstable
        End Get
        Set(ByVal Value As Byte)
            mbExistingFloorUnstable = Value
        End Set
    End Property

    Public Property ReportSignBy() As String
        Get
            ReportSignBy = msReportSignBy
        End Get
        Set(ByVal Value As String)
            msReportSignBy = Value
        End Set
    End Property

    Public Property ReportDate() As Date
        Get
            ReportDate = mdReportDate
        End Get
        Set(ByVal Value As Date)
            mdReportDate = Value
        End Set
    End Property

    Public Property ReportRemarks() As String
        Get
            ReportRemarks = msReportRemarks
        End Get
        Set(ByVal Value As String)
            msReportRemarks = Value
        End Set
    End Property

#End Region

#Region " Methods "

    Private Function CreateNTStructuralStabilityReport()
        Dim strSQLQuery As New StringBuilder
        Dim tnTransaction As Boolean
        Try
            ' The seven columns and seven values must line up in order. ProposalID, SEID and the
            ' two floor flags are bare numbers, while the date, signatory and remarks go through
            ' GetQuote. For proposal 42, engineer 5 and flags 1 and 0, the numeric parts read "42,
            ' 5, " and later "1, 0, ".
            strSQLQuery.Append("INSERT INTO NT_StructuralStability").Append("(ProposalID, SEID,").Append("ReportDate, ReportSignBy,").Append("ExistingFloorGiven, ExistingFloorUnstable,").Append("ReportRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(mlSiteEngrID & ", ").Append(GetQuote(mdReportDate, False) & ", ").Append(GetQuote(msReportSignBy, False) & ", ").Append(mbExistingFloorGiven & ", ").Append(mbExistingFloorUnstable & ", ").Append(GetQuote(msReportRemarks, False) & ")")

            ' The flag BeginTrans returns is what CommitTrans and RollBackTrans later receive for
            ' the same data source. If query building throws before this line, the flag is still
            ' False in the Catch block.
            tnTransaction = BeginTrans("TCDataSource")
            ' The key AddData returns is kept in mlReportID and returned, so the same object's
            ' next Save updates this row.
            mlReportID = AddData(strSQLQuery.ToString, "NT_StructuralStability", "TCDataSource")

            CreateNTStructuralStabilityReport = mlReportID
            CommitTrans(tnTransaction, "TCDataSource")
        Catch ex As Exception
            ' On failure, the transaction is rolled back and the error is only logged. The result
            ' and mlReportID both become 0, so the object still counts as unsaved.
            RollBackTrans(tnTransaction, "TCDataSource")
            CreateNTStructuralStabilityReport = 0
            mlReportID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTStructuralStructuralStabilityReport", "CreateNTStructuralStabilityReport", ex.Message)
        End Try
    End Function

    Public Function GetNTStructuralStabilityReportByID(ByVal plProposalID As Long, Optional ByVal plReportID As Long = 0)
        ' Returns a newly built report and does not change the instance the method is called on.
        Dim strSQLQuery As New StringBuilder
        Dim dtNTStabilityReport As DataTable
        Try
            ' The key column is StructStabilityID, and only ProposalID is filtered here, with no
            ' ORDER BY. If several reports exist for a proposal and no report ID is given, the
            ' first row returned is used.
            strSQLQuery.Append("SELECT StructStabilityID, ProposalID," _
                ).Append("SEID, ReportDate," _
                ).Append("ReportSignBy, ExistingFloorGiven," _
                ).Append("ExistingFloorUnstable, ReportRemarks" _
                ).Append(" FROM NT_StructuralStability" _
                ).Append(" WHERE ProposalID = " & plProposalID)
            ' A report ID of 0 means any report for the proposal. For example, 3 appends " AND
            ' StructStabilityID = 3".
            If plReportID <> 0 Then
                strSQLQuery.Append(" AND StructStabilityID = ").Append(plReportID)
            End If

            dtNTStabilityReport = GetData(strSQLQuery.ToString, "", Nothing, "TCDataSource").Tables(0)
            Dim yNTStabilityReport As New NTStructuralStabilityReport
            ' The proposal is set before checking rows, so an empty result still carries it, and
            ' saving that object inserts a report for the proposal.
            yNTStabilityReport.ProposalID = plProposalID
            ' With no rows, the other properties keep their defaults, and the zero ReportID makes
            ' Save insert.
            If dtNTStabilityReport.Rows.Count <> 0 Then
                Call Initialise_NTStabilityReport(yNTStabilityReport, dtNTStabilityReport.Rows(0))
            End If
            GetNTStructuralStabilityReportByID = yNTStabilityReport
        Catch ex As Exception
            ' Exceptions are logged and swallowed. Since the return value was never assigned, the
            ' caller receives Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTStructuralStabilityReport", "GetNTStructuralStabilityReportByID", ex.Message)
        End Try
    End Function

    Private Sub Initialise_NTStabilityReport(ByRef pyNTStabilityReport As NTStructuralStabilityReport, ByVal pdtNTStabilityReport As DataRow)
        ' Values are converted implicitly to each property's type. A DBNull in any column throws,
        ' and so does a flag value above 255, which overflows Byte.
        ' GetNTStructuralStabilityReportByID catches either case and returns Nothing.
        With pyNTStabilityReport
            .ReportID = pdtNTStabilityReport.Item("StructStabilityID")
            .ProposalID = pdtNTStabilityReport.Item("ProposalID")
            .SiteEngineerID = pdtNTStabilityReport.Item("SEID")
            .ReportDate = pdtNTStabilityReport.Item("ReportDate")
            .ReportSignBy = pdtNTStabilityReport.Item("ReportSignBy")
            .ExistingFloorGiven = pdtNTStabilityReport.Item("ExistingFloorGiven")
            .ExistingFloorUnstable = pdtNTStabilityReport.Item("ExistingFloorUnstable")
            .ReportRemarks = pdtNTStabilityReport.Item("ReportRemarks")
        End With
    End Sub

    Private Function UpdateNTStructuralStabilityReport()
        Dim strSQLQuery As New StringBuilder
        Dim tnTransaction As Boolean
        Try
            ' Every data column, ProposalID included, is replaced from the current fields. Only
            ' the row whose StructStabilityID equals mlReportID is matched.
            strSQLQuery.Append("UPDATE NT_StructuralStability ").Append("SET ProposalID = ").Append(mlProposalID & ", ") _
                 .Append("SEID = ").Append(mlSiteEngrID & ", ") _
                 .Append("ReportDate = ").Append(GetQuote(mdReportDate, False) & ", ") _
                 .Append("ReportSignBy = ").Append(GetQuote(msReportSignBy, False) & ", ") _
                 .Append("ExistingFloorGiven = ").Append(mbExistingFloorGiven & ", ") _
                 .Append("ExistingFloorUnstable = ").Append(mbExistingFloorUnstable & ", ") _
                 .Append("ReportRemarks = ").Append(GetQuote(msReportRemarks, False)) _
                 .Append(" WHERE StructStabilityID  = ").Append(mlReportID)

            tnTransaction = BeginTrans("TCDataSource")

            ' The function passes on UpdateData's return value. On an exception it returns Nothing
            ' and keeps mlReportID unchanged, unlike the insert path.
            UpdateNTStructuralStabilityReport = UpdateData(strSQLQuery.ToString, "TCDataSource")

            CommitTrans(tnTransaction, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(tnTransaction, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTStructuralStabilityReport", "UpdateNTStructuralStabilityReport", ex.Message)
        End Try
    End Function

    Public Function Save()
        ' A ReportID above zero selects the update; zero or negative inserts. After an insert, the
        ' new key is returned; after an update, UpdateData's result is returned.
        If mlReportID > 0 Then
            Save = UpdateNTStructuralStabilityReport()
        Else
            Save = CreateNTStructuralStabilityReport()
        End If
    End Function

#End Region

End Class
