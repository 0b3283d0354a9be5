Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
''' <summary>
''' Maps one row of NT_WaterNOC onto private fields; Save chooses insert or update by the key, and
''' GetNTWaterNOCByID loads a row into a new object.
''' </summary>
Public Class NTWaterNOC
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' 0 or below sends Save to the insert path; a successful insert sets it from AddData, a failed
    ''' one puts it back to 0.
    ''' </summary>
    Private mlWaterNOCID As Long = 0
    Private msOutwardNo As String = ""
    Private msWaterNOCRemarks As String = ""
    ''' <summary>
    ''' An unset date keeps this default and is written to the table as it stands.
    ''' </summary>
    Private mdWaterNOCDate As Date = #1/1/1900#

#Region "Property"
    Public Property WaterNOCID() As Long
        Get
            Return mlWaterNOCID
        End Get
        Set(ByVal value As Long)
            mlWaterNOCID = value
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

    Public Property OutwardNo() As String
        Get
            Return msOutwardNo
        End Get
        Set(ByVal Value As String)
            msOutwardNo = Value
        End Set
    End Property

    Public Property WaterNOCDate() As Date
        Get
            Return mdWaterNOCDate
        End Get
        Set(ByVal Value As Date)
            mdWaterNOCDate = Value
        End Set
    End Property

    Public Property WaterNOCRemarks() As String
        Get
            Return msWaterNOCRemarks
        End Get
        Set(ByVal Value As String)
            msWaterNOCRemarks = Value
        End Set
    End Property

#End Region
#Region "Private Functions"

    ''' <summary>
    ''' Returns Object: the AddData value on success, 0 after any exception.
    ''' </summary>
    Private Function CreateNTWaterNOC()
        'Comments   : Add WaterNOC
        'Returns    : New Key created for NT_WaterNOC
        Dim lobjSB As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean

        Try
            ' Four columns are listed here; the four values below must follow in the same order.
            lobjSB.Append("INSERT INTO NT_WaterNOC").Append("(ProposalID, OutwardNo,").Append("WaterNOCDate, WaterNOCRemarks) ")
            lobjSB.Append("VALUES (").Append(mlProposalID & ", ")
            lobjSB.Append(GetQuote(msOutwardNo, False) & ", ")
            lobjSB.Append(GetQuote(mdWaterNOCDate, False) & ", ")
            lobjSB.Append(GetQuote(msWaterNOCRemarks, False) & ")")

            lbTransBegun = BeginTrans("TCDataSource")
            mlWaterNOCID = AddData(lobjSB.ToString, "NT_WaterNOC", "TCDataSource")
            ' Assigned before CommitTrans; if the commit throws, the Catch sets both result and
            ' key back to 0.
            CreateNTWaterNOC = mlWaterNOCID
            CommitTrans(lbTransBegun, "TCDataSource")

        Catch ex As Exception
            ' lbTransBegun stays False when the exception came before BeginTrans returned.
            RollBackTrans(lbTransBegun, "TCDataSource")
            CreateNTWaterNOC = 0
            mlWaterNOCID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterNOC", "CreateNTWaterNOC", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Filters by proposal, plus by WaterNOCID when a nonzero one is given; e.g. (7, 0) gives
    ''' "WHERE ProposalID = 7". With several matches only Rows(0) is used.
    ''' </summary>
    Public Function GetNTWaterNOCByID(ByVal plProposalID As Long, Optional ByVal plWaterNOCID As Long = 0)
        'Comments   : Get Particular NTWaterNOC
        Dim lobjSB As New StringBuilder
        Try
            lobjSB.Append("SELECT WaterNOCID, ProposalID,").Append("OutwardNo, WaterNOCDate,")
            lobjSB.Append("WaterNOCRemarks").Append(" FROM NT_WaterNOC")
            lobjSB.Append(" WHERE ProposalID = ").Append(plProposalID)
            If plWaterNOCID <> 0 Then
                lobjSB.Append(" AND WaterNOCID = ").Append(plWaterNOCID)
            End If

            Dim ldtTable As DataTable
            ldtTable = GetData(lobjSB.ToString, "", Nothing, "TCDataSource").Tables(0)

            ' With no row found, the returned object has ProposalID set and WaterNOCID at 0, so
            ' its Save inserts.
            Dim lobjNTWaterNOC As New NTWaterNOC
            lobjNTWaterNOC.ProposalID = plProposalID
            If ldtTable.Rows.Count <> 0 Then
                Initialise_NTWaterNOC(lobjNTWaterNOC, ldtTable.Rows(0))
            End If
            Return lobjNTWaterNOC

        Catch ex As Exception
            ' Returns Nothing after logging, including when a NULL column breaks a conversion
            ' inside Initialise_NTWaterNOC.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterNOC", "GetNTWaterNOCByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the passed object, not Me, from the row; any NULL column makes its conversion throw.
    ''' </summary>
    Private Sub Initialise_NTWaterNOC(ByRef pyNTWaterNOC As NTWaterNOC, ByVal pdtNTWaterNOC As DataRow)
        With pyNTWaterNOC
            .WaterNOCID = CLng(pdtNTWaterNOC.Item("WaterNOCID"))
            .ProposalID = CLng(pdtNTWaterNOC.Item("ProposalID"))
            .WaterNOCDate = CDate(pdtNTWaterNOC.Item("WaterNOCDate"))
            .OutwardNo = CStr(pdtNTWaterNOC.Item("OutwardNo"))
            .WaterNOCRemarks = CStr(pdtNTWaterNOC.Item("WaterNOCRemarks"))
        End With
    End Sub
    ''' <summary>
    ''' All four data columns are overwritten from the fields, so load the row first or defaults
    ''' replace stored values; the WHERE clause uses mlWaterNOCID.
    ''' </summary>
    Private Function UpdateNTWaterNOC()
        'Comments   : Update NT Water NOC
        Dim lobjSB As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean

        Try
            lobjSB.Append("UPDATE NT_WaterNOC ").Append("SET ProposalID = ").Append(mlProposalID & ", ")
            lobjSB.Append("OutwardNo = ").Append(GetQuote(msOutwardNo, False) & ", ")
            lobjSB.Append("WaterNOCDate = ").Append(GetQuote(mdWaterNOCDate, False) & ", ")
            lobjSB.Append("WaterNOCRemarks = ").Append(GetQuote(msWaterNOCRemarks, False))
            lobjSB.Append(" WHERE WaterNOCID = ").Append(mlWaterNOCID)

            lbTransBegun = BeginTrans("TCDataSource")
            ' Returns the UpdateData result, or Nothing if an exception was caught.
            UpdateNTWaterNOC = UpdateData(lobjSB.ToString, "TCDataSource")
            CommitTrans(lbTransBegun, "TCDataSource")

        Catch ex As Exception
            RollBackTrans(lbTransBegun, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterNOC", "UpdateNTWaterNOC", ex.Message)
        End Try
    End Function

#End Region
#Region "Public Function"

    ''' <summary>
    ''' Dispatches on the key, so repeated Save calls on one object insert once and then update that
    ''' row.
    ''' </summary>
    Public Function Save()
        If mlWaterNOCID > 0 Then
            Save = UpdateNTWaterNOC()
        Else
            Save = CreateNTWaterNOC()
        End If
    End Function

#End Region

End Class
