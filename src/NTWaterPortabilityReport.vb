Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
''' <summary>
''' Maps one row of NT_WaterPortabilityReport onto private fields, keyed by ReportID, with the same
''' load, insert and update flow as the other record classes.
''' </summary>
Public Class NTWaterPortabilityReport

    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Save tests this key: above 0 updates, otherwise inserts; a failed insert resets it to 0.
    ''' </summary>
    Private mlReportID As Long = 0
    ''' <summary>
    ''' Held as a Double and written into the SQL unquoted, e.g. 1 becomes "1, "; reading back goes
    ''' through CDbl.
    ''' </summary>
    Private mbIsPortable As Double = 0
    Private msLabName As String = ""
    Private msReportRemarks As String = ""
    Private msSpecialCondition As String = ""
    ''' <summary>
    ''' An unset report date keeps this default and is written as it stands.
    ''' </summary>
    Private mdReportDate As Date = #1/1/1900#

#Region "Property"
    Public Property ReportID() As Long
        Get
            Return mlReportID
        End Get
        Set(ByVal value As Long)
            mlReportID = value
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal value As Long)
            mlProposalID = value
        End Set
    End Property

    Public Property IsPortable() As Double
        Get
            Return mbIsPortable
        End Get
        Set(ByVal Value As Double)
            mbIsPortable = Value
        End Set
    End Property

    Public Property LabName() As String
        Get
            Return msLabName
        End Get
        Set(ByVal Value As String)
            msLabName = Value
        End Set
    End Property

    Public Property ReportDate() As Date
        Get
            Return mdReportDate
        End Get
        Set(ByVal Value As Date)
            mdReportDate = Value
        End Set
    End Property

    Public Property ReportRemarks() As String
        Get
            Return msReportRemarks
        End Get
        Set(ByVal Value As String)
            msReportRemarks = Value
        End Set
    End Property

    Public Property SpecialCondition() As String
        Get
            Return msSpecialCondition
        End Get
        Set(ByVal Value As String)
            msSpecialCondition = Value
        End Set
    End Property
#End Region
#Region "Private Functions"

    ''' <summary>
    ''' Returns Object: the AddData value on success, or 0 after any exception.
    ''' </summary>
    Private Function CreateNTWaterPortabilityReport()
        'Comments   : Add WaterPortabilityReport
        'Returns    : New Key created for NT_WaterPortabilityReport
        Dim lobjSB As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean

        Try
            ' Six columns in this order; the values below follow it: proposal, lab, date, portable
            ' number, condition, remarks.
            lobjSB.Append("INSERT INTO NT_WaterPortabilityReport").Append("(ProposalID, LabName,").Append("ReportDate, IsPortable,").Append("SpecialCondition, ReportRemarks) ")
            lobjSB.Append("VALUES (").Append(mlProposalID & ", ")
            lobjSB.Append(GetQuote(msLabName, False) & ", ")
            lobjSB.Append(GetQuote(mdReportDate, False) & ", ")
            lobjSB.Append(mbIsPortable & ", ")
            lobjSB.Append(GetQuote(msSpecialCondition, False) & ", ")
            lobjSB.Append(GetQuote(msReportRemarks, False) & ")")

            lbTransBegun = BeginTrans("TCDataSource")
            mlReportID = AddData(lobjSB.ToString, "NT_WaterPortabilityReport", "TCDataSource")
            ' Set before the commit; if CommitTrans throws, the Catch resets both result and key
            ' to 0.
            CreateNTWaterPortabilityReport = mlReportID
            CommitTrans(lbTransBegun, "TCDataSource")

        Catch ex As Exception
            ' lbTransBegun is still False if the failure happened before BeginTrans returned.
            RollBackTrans(lbTransBegun, "TCDataSource")
            CreateNTWaterPortabilityReport = 0
            ' Keeps the next Save on the insert path, since no row was committed.
            mlReportID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTStructuralWaterPortabilityReport", "CreateNTWaterPortabilityReport", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Example: (3, 9) gives "WHERE ProposalID = 3 AND ReportID = 9"; a ReportID of 0 drops the
    ''' second condition and the first of possibly several rows is loaded.
    ''' </summary>
    Public Function GetNTWaterPortabilityReportByID(ByVal plProposalID As Long, Optional ByVal plReportID As Long = 0)
        'Comments   : Get Particular 
        'Returns    : NTWaterPortabilityReport object
        Dim lobjSB As New StringBuilder
        Try
            lobjSB.Append("SELECT ReportID, ProposalID,").Append("LabName, ReportDate,")
            lobjSB.Append("IsPortable, SpecialCondition,").Append("ReportRemarks").Append(" FROM NT_WaterPortabilityReport")
            lobjSB.Append(" WHERE ProposalID = ").Append(plProposalID)
            If plReportID <> 0 Then
                lobjSB.Append(" AND ReportID = ").Append(plReportID)
            End If

            Dim ldtTable As DataTable
            ldtTable = GetData(lobjSB.ToString, "", Nothing, "TCDataSource").Tables(0)

            ' With no matching row the object keeps only ProposalID and a ReportID of 0, so Save
            ' on it inserts.
            Dim lyNTWaterPortabilityReport As New NTWaterPortabilityReport
            lyNTWaterPortabilityReport.ProposalID = plProposalID
            If ldtTable.Rows.Count <> 0 Then
                Initialise_NTWaterPortabilityReport(lyNTWaterPortabilityReport, ldtTable.Rows(0))
            End If
            Return lyNTWaterPortabilityReport

        Catch ex As Exception
            ' After logging, the function returns Nothing, which also happens when a conversion
            ' fails during Initialise_NTWaterPortabilityReport.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterPortabilityReport", "GetNTWaterPortabilityReportByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes into the passed object rather than Me; a NULL in any column makes its conversion
    ''' throw.
    ''' </summary>
    Private Sub Initialise_NTWaterPortabilityReport(ByRef pyNTWaterPortabilityReport As NTWaterPortabilityReport, ByVal pdtNTWaterPortabilityReport As DataRow)
        With pyNTWaterPortabilityReport
            .ReportID = CLng(pdtNTWaterPortabilityReport.Item("ReportID"))
            .ProposalID = CLng(pdtNTWaterPortabilityReport.Item("ProposalID"))
            .ReportDate = CDate(pdtNTWaterPortabilityReport.Item("ReportDate"))
            ' CDbl accepts any numeric column value here; a NULL value throws instead.
            .IsPortable = CDbl(pdtNTWaterPortabilityReport.Item("IsPortable"))
            .LabName = CStr(pdtNTWaterPortabilityReport.Item("LabName"))
            .SpecialCondition = CStr(pdtNTWaterPortabilityReport.Item("SpecialCondition"))
            .ReportRemarks = CStr(pdtNTWaterPortabilityReport.Item("ReportRemarks"))
        End With
    End Sub
    ''' <summary>
    ''' Overwrites every data column from the fields, so fill the object from its row first or unset
    ''' fields replace stored values with defaults.
    ''' </summary>
    Private Function UpdateNTWaterPortabilityReport()
        'Comments   : Update 
        Dim lobjSB As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean

        Try
            lobjSB.Append("UPDATE NT_WaterPortabilityReport ").Append("SET ProposalID = ").Append(mlProposalID & ", ")
            lobjSB.Append("LabName = ").Append(GetQuote(msLabName, False) & ", ")
            lobjSB.Append("ReportDate = ").Append(GetQuote(mdReportDate, False) & ", ")
            lobjSB.Append("IsPortable = ").Append(mbIsPortable & ", ")
            lobjSB.Append("SpecialCondition = ").Append(GetQuote(msSpecialCondition, False) & ", ")
            lobjSB.Append("ReportRemarks = ").Append(GetQuote(msReportRemarks, False))
            ' Targets the row whose ReportID equals the current key; Save reaches this method only
            ' when that key is above 0.
            lobjSB.Append(" WHERE ReportID = " & mlReportID)

            lbTransBegun = BeginTrans("TCDataSource")
            ' Returns the UpdateData result, or Nothing when an exception was caught.
            UpdateNTWaterPortabilityReport = UpdateData(lobjSB.ToString, "TCDataSource")
            CommitTrans(lbTransBegun, "TCDataSource")

        Catch ex As Exception
            RollBackTrans(lbTransBegun, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterPortabilityReport", "UpdateNTWaterPortabilityReport", ex.Message)
        End Try
    End Function

#End Region
#Region "Public Function"

    ''' <summary>
    ''' Chooses by the key, so the first successful Save inserts and later calls on the same object
    ''' update that row.
    ''' </summary>
    Public Function Save()
        If mlReportID > 0 Then
            Save = UpdateNTWaterPortabilityReport()
        Else
            Save = CreateNTWaterPortabilityReport()
        End If
    End Function

#End Region

End Class
