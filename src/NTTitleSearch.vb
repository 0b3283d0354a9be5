Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Public Class NTTitleSearch
#Region "Class Variables"
    ''' <summary>
    ''' Zero marks an unsaved report. CreateNTReport sets it from AddData, and UpdateNTReport uses
    ''' it as its only row filter.
    ''' </summary>
    Private mlReportID As Long = 0
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' The three name parts are stored in separate columns, each passed through GetQuote.
    ''' </summary>
    Private msAdvFirstname As String = ""
    Private msAdvMiddlename As String = ""
    Private msAdvLastname As String = ""
    Private msSearchReceiptNo As String = ""
    Private msReportRemarks As String = ""
    ''' <summary>
    ''' Placeholder date until ReportDate is assigned or loaded. Saving without setting it writes
    ''' this date to the table.
    ''' </summary>
    Private mdReportDate As Date = #1/1/1900#
#End Region
#Region "Class Properties"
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
    Public Property AdvFirstName() As String
        Get
            AdvFirstName = msAdvFirstname
        End Get
        Set(ByVal Value As String)
            msAdvFirstname = Value
        End Set
    End Property
    Public Property AdvMiddleName() As String
        Get
            AdvMiddleName = msAdvMiddlename
        End Get
        Set(ByVal Value As String)
            msAdvMiddlename = Value
        End Set
    End Property
    Public Property AdvLastName() As String
        Get
            AdvLastName = msAdvLastname
        End Get
        Set(ByVal Value As String)
            msAdvLastname = Value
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
    Public Property SearchReceiptNo() As String
        Get
            SearchReceiptNo = msSearchReceiptNo
        End Get
        Set(ByVal Value As String)
            msSearchReceiptNo = Value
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
#Region "Private functions"
    ''' <summary>
    ''' Inserts one report row with seven columns, taken from the current fields in the order of the
    ''' column list, inside a TCDataSource transaction. The value returned by AddData becomes
    ''' ReportID. Any exception rolls back, resets the return value and ReportID to 0, and logs the
    ''' message.
    ''' </summary>
    Private Function CreateNTReport()
        Dim loSQL As New StringBuilder()
        Dim lbTransBegun As Boolean
        Try
            loSQL.Append("INSERT INTO NT_TitleSearchReport ").Append("(ProposalID, AdvFirstName,").Append("AdvMiddleName, AdvLastName,").Append("ReportDate, SearchReceiptNo,")
            loSQL.Append("ReportRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(GetQuote(msAdvFirstname) & ", ").Append(GetQuote(msAdvMiddlename) & ", ").Append(GetQuote(msAdvLastname) & ", ")
            loSQL.Append(GetQuote(mdReportDate) & ", ").Append(GetQuote(msSearchReceiptNo) & ", ").Append(GetQuote(msReportRemarks) & ")")
            lbTransBegun = BeginTrans("TCDataSource")
            ' Assigned before the commit, so a failing commit still leads the Catch to clear it.
            mlReportID = AddData(loSQL.ToString, "NT_TitleSearchReport", "TCDataSource")
            CreateNTReport = mlReportID
            CommitTrans(lbTransBegun, "TCDataSource")
        Catch expErr As Exception
            RollBackTrans(lbTransBegun, "TCDataSource")
            CreateNTReport = 0
            mlReportID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTitleSearch", "CreateNTReport", expErr.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Returns a new NTTitleSearch filled from the first matching row, not this instance. With
    ''' plReportID at 0 only the proposal filters, so if several reports exist, row 0 of the result
    ''' is used. If nothing matches, the object holds just the proposal ID with ReportID 0. Errors
    ''' are logged and Nothing is returned.
    ''' </summary>
    Public Function GetNTReportByID(ByVal plProposalID As Long, Optional ByVal plReportID As Long = 0)
        Dim loSQL As New StringBuilder()
        Dim ldtData As DataTable
        Dim lyNTReport As NTTitleSearch
        Try
            loSQL.Append("SELECT ReportID, ProposalID,").Append("AdvFirstName, AdvMiddleName,")
            loSQL.Append("AdvLastName, ReportDate,").Append("SearchReceiptNo, ReportRemarks")
            loSQL.Append(" FROM NT_TitleSearchReport").Append(" WHERE ProposalID = " & plProposalID)
            If plReportID <> 0 Then
                loSQL.Append(" AND ReportID = " & plReportID)
            End If
            ldtData = GetData(loSQL.ToString, , , "TCDataSource").Tables(0)
            lyNTReport = New NTTitleSearch
            ' Set before the row check, so an empty result still returns an object for the
            ' requested proposal.
            lyNTReport.ProposalID = plProposalID
            If ldtData.Rows.Count() <> 0 Then
                Initialise_NTReport(lyNTReport, ldtData.Rows(0))
            End If
            Return lyNTReport
        Catch expErr As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTitleSearch", "GetNTReportByID", expErr.Message)
        End Try
    End Function
    ''' <summary>
    ''' Maps each column by name onto the given instance. CDate and CStr throw on DBNull, and the
    ''' exception reaches GetNTReportByID's Catch.
    ''' </summary>
    Private Sub Initialise_NTReport(ByRef pyNTReport As NTTitleSearch, ByVal pdtNTReport As DataRow)
        With pyNTReport
            .ReportID = CLng(pdtNTReport.Item("ReportID"))
            .ProposalID = CLng(pdtNTReport.Item("ProposalID"))
            .ReportDate = CDate(pdtNTReport.Item("ReportDate"))
            .AdvFirstName = CStr(pdtNTReport.Item("AdvFirstName"))
            .AdvMiddleName = CStr(pdtNTReport.Item("AdvMiddleName"))
            .AdvLastName = CStr(pdtNTReport.Item("AdvLastName"))
            .SearchReceiptNo = CStr(pdtNTReport.Item("SearchReceiptNo"))
            .ReportRemarks = CStr(pdtNTReport.Item("ReportRemarks"))
        End With
    End Sub

    ''' <summary>
    ''' Writes all seven data columns back to the row matching mlReportID inside a transaction and
    ''' returns UpdateData's result. A failure rolls back and is logged.
    ''' </summary>
    Private Function UpdateNTReport()
        Dim loSQL As New StringBuilder()
        Dim lbTransBegun As Boolean
        Try
            loSQL.Append("UPDATE NT_TitleSearchReport ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("AdvFirstName = ").Append(GetQuote(msAdvFirstname) & ", ")
            loSQL.Append("AdvMiddleName = ").Append(GetQuote(msAdvMiddlename) & ", ").Append("AdvLastName = ").Append(GetQuote(msAdvLastname) & ", ")
            loSQL.Append("ReportDate = ").Append(GetQuote(mdReportDate) & ", ").Append("SearchReceiptNo = ").Append(GetQuote(msSearchReceiptNo) & ", ")
            loSQL.Append("ReportRemarks = ").Append(GetQuote(msReportRemarks))
            loSQL.Append(" WHERE ReportID = ").Append(mlReportID)
            lbTransBegun = BeginTrans("TCDataSource")
            UpdateNTReport = UpdateData(loSQL.ToString, "TCDataSource")
            CommitTrans(lbTransBegun, "TCDataSource")

        Catch expErr As Exception
            RollBackTrans(lbTransBegun, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTitleSearch", "UpdateNTReport", expErr.Message)
        End Try
    End Function

    ''' <summary>
    ''' A ReportID above 0 selects the update; otherwise the report is inserted and then keeps the
    ''' new ID, so the next Save updates it.
    ''' </summary>
    Public Function Save()
        If mlReportID > 0 Then
            Return UpdateNTReport()
        Else
            Return CreateNTReport()
        End If
    End Function

End Class
