Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Public Class NTTaxClearance
#Region "Class Variables"
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero means the head row has not been stored yet. Save branches on this value,
    ''' CreateNTTaxCertificateHead fills it from AddData, and both detail methods key their rows on
    ''' it, so it must hold the head's ID before any details are written.
    ''' </summary>
    Private mlCertificateID As Long = 0
    Private mlExtractID As Long = 0
    ''' <summary>
    ''' Remarks text. It is passed through GetQuote before it is placed into the INSERT or UPDATE
    ''' statement.
    ''' </summary>
    Private msCertificateRemarks As String = ""
#End Region
#Region "Class Properties"
    Public Property TaxCertificateID() As Long
        Get
            TaxCertificateID = mlCertificateID
        End Get
        Set(ByVal Value As Long)
            mlCertificateID = Value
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
    Public Property ExtractID() As Long
        Get
            ExtractID = mlExtractID
        End Get
        Set(ByVal Value As Long)
            mlExtractID = Value
        End Set
    End Property
    Public Property TaxCertificateRemarks() As String
        Get
            TaxCertificateRemarks = msCertificateRemarks
        End Get
        Set(ByVal Value As String)
            msCertificateRemarks = Value
        End Set
    End Property
#End Region
#Region "Private Functions"
    ''' <summary>
    ''' Builds an INSERT for the head row from the current field values, runs it inside a
    ''' TCDataSource transaction and keeps the value AddData returns as the new CertificateID. For
    ''' example, ProposalID 42 and ExtractID 7 give "VALUES (42, 7, " followed by the quoted
    ''' remarks. On any exception the transaction is rolled back and the message is logged. The
    ''' return value and mlCertificateID are also set back to 0, so a later Save tries the insert
    ''' again.
    ''' </summary>
    Private Function CreateNTTaxCertificateHead() As Long
        Dim loSQL As New StringBuilder()
        Dim lbTransBegun As Boolean
        Try
            loSQL.Append("INSERT INTO NT_TaxCertificateHead").Append("(ProposalID, ExtractID,").Append("CertificateRemarks) ").Append("VALUES (").Append(mlProposalID & ", ")
            loSQL.Append(mlExtractID & ", ").Append(GetQuote(msCertificateRemarks) & ")")
            ' The flag from BeginTrans is kept so that CommitTrans or RollBackTrans receives the
            ' same value.
            lbTransBegun = BeginTrans("TCDataSource")
            ' The ID is assigned before the commit. If CommitTrans throws, the Catch resets it to
            ' 0, and the object again counts as unsaved.
            mlCertificateID = AddData(loSQL.ToString, "NT_TaxCertificateHead", "TCDataSource")
            CreateNTTaxCertificateHead = mlCertificateID
            CommitTrans(lbTransBegun, "TCDataSource")
        Catch expErr As Exception
            RollBackTrans(lbTransBegun, "TCDataSource")
            CreateNTTaxCertificateHead = 0
            mlCertificateID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTaxCertificate", "CreateNTTaxCertificateHead", expErr.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Loads the head row for a proposal into a new NTTaxClearance instance rather than into this
    ''' one. With plCertificateID left at 0, only ProposalID filters the rows, so row 0 of whatever
    ''' matches is used. If nothing matches, the returned object has the requested ProposalID and a
    ''' CertificateID of 0, so calling Save on it inserts. Errors are logged and the function then
    ''' returns Nothing.
    ''' </summary>
    Public Function GetNTTaxCertificateHeadByID(ByVal plProposalID As Long, Optional ByVal plCertificateID As Long = 0)
        Dim loSQL As New StringBuilder()
        Dim ldtData As DataTable
        Dim lyNTTaxCertificate As NTTaxClearance
        Try
            loSQL.Append("SELECT CertificateID, ProposalID, ExtractID, CertificateRemarks ")
            loSQL.Append("FROM NT_TaxCertificateHead ")
            loSQL.Append("WHERE ProposalID = " & plProposalID)
            If plCertificateID <> 0 Then
                loSQL.Append(" AND CertificateID = " & plCertificateID)
            End If
            ldtData = GetData(loSQL.ToString, , , "TCDataSource").Tables(0)
            lyNTTaxCertificate = New NTTaxClearance
            ' The proposal is set before mapping, so an empty result still yields an object tied
            ' to the requested proposal.
            lyNTTaxCertificate.ProposalID = plProposalID
            If ldtData.Rows.Count() <> 0 Then
                Initialise_NTTaxCertificateHead(lyNTTaxCertificate, ldtData.Rows(0))
            End If
            Return lyNTTaxCertificate
        Catch expErr As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTaxCertificate", "GetNTTaxCertificateHeadByID", expErr.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies one row's columns onto the given instance. CLng and CStr throw on DBNull, and the
    ''' caller's Try turns that into a logged error.
    ''' </summary>
    Private Sub Initialise_NTTaxCertificateHead(ByRef pyNTTaxCertificate As NTTaxClearance, ByVal pdtNTTaxCertificate As DataRow)
        With pyNTTaxCertificate
            .TaxCertificateID = CLng(pdtNTTaxCertificate.Item("CertificateID"))
            .ProposalID = CLng(pdtNTTaxCertificate.Item("ProposalID"))
            .ExtractID = CLng(pdtNTTaxCertificate.Item("ExtractID"))
            .TaxCertificateRemarks = CStr(pdtNTTaxCertificate.Item("CertificateRemarks"))
        End With
    End Sub
    ''' <summary>
    ''' Rewrites every head column for the row whose CertificateID equals mlCertificateID and
    ''' returns UpdateData's result. Save reaches it only when that ID is above zero.
    ''' </summary>
    Private Function UpdateNTTaxCertificateHead()
        Dim loSQL As New StringBuilder()
        Dim lbTransBegun As Boolean
        Try
            loSQL.Append("UPDATE NT_TaxCertificateHead ").Append("SET ProposalID = ").Append(mlProposalID & ", ")
            loSQL.Append("ExtractID = ").Append(mlExtractID & ", ").Append("CertificateRemarks = ").Append(GetQuote(msCertificateRemarks))
            loSQL.Append(" WHERE CertificateID = ").Append(mlCertificateID)
            lbTransBegun = BeginTrans("TCDataSource")
            UpdateNTTaxCertificateHead = UpdateData(loSQL.ToString, "TCDataSource")
            CommitTrans(lbTransBegun, "TCDataSource")

        Catch expErr As Exception
            RollBackTrans(lbTransBegun, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTaxCertificate", "UpdateNTTaxCertificateHead", expErr.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses insert or update by whether the head has an ID. A fresh object with ID 0 inserts and
    ''' then carries the new ID, so a second Save on the same object updates that row instead of
    ''' adding another.
    ''' </summary>
    Public Function Save()
        If mlCertificateID > 0 Then
            Return UpdateNTTaxCertificateHead()
        Else
            Return CreateNTTaxCertificateHead()
        End If
    End Function
    ''' <summary>
    ''' Adds one owner's detail row under the current certificate. mlCertificateID must already hold
    ''' the head's ID, or the row is written with CertificateID 0. Returns AddData's result, or 0
    ''' after a rollback.
    ''' </summary>
    Public Function CreateNTTaxCertificateDetails(ByVal OwnerID As Long, ByVal OutwardNo As String, ByVal OutwardDate As Date, ByVal ValidTillDate As Date)
        Dim loSQL As New StringBuilder()
        Dim lbTransBegun As Boolean
        Try
            loSQL.Append("INSERT INTO NT_TaxClearanceDetails").Append("(CertificateID, OwnerID,").Append("OutwardNo, OutwardDate,")
            loSQL.Append("ValidTillDate) ").Append("VALUES (").Append(mlCertificateID & ", ").Append(OwnerID & ", ").Append(GetQuote(OutwardNo) & ", ")
            loSQL.Append(GetQuote(OutwardDate) & ", ").Append(GetQuote(ValidTillDate) & ")")
            lbTransBegun = BeginTrans("TCDataSource")
            CreateNTTaxCertificateDetails = AddData(loSQL.ToString, "NT_TaxClearanceDetails", "TCDataSource")
            CommitTrans(lbTransBegun, "TCDataSource")
        Catch expErr As Exception
            RollBackTrans(lbTransBegun, "TCDataSource")
            CreateNTTaxCertificateDetails = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTaxCertificate", "CreateNTTaxCertificateDetails", expErr.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns every detail row of the given certificate as a DataTable. On error it logs and
    ''' returns Nothing.
    ''' </summary>
    Public Function GetNTTaxCertificateDetailsByID(ByVal plCertificateID As Long) As DataTable
        Dim loSQL As New StringBuilder()
        Dim ltaData As DataTable
        Try
            loSQL.Append("SELECT CertificateID, OwnerID,").Append("OutwardNo, OutwardDate,")
            loSQL.Append("ValidTillDate").Append(" FROM NT_TaxClearanceDetails").Append(" WHERE CertificateID = ").Append(plCertificateID)
            ltaData = GetData(loSQL.ToString, , , "TCDataSource").Tables(0)
            Return ltaData
        Catch expErr As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTaxCertificate", "GetNTTaxCertificateDetailsByID", expErr.Message)
        End Try
    End Function
    ''' <summary>
    ''' Changes the outward number and both dates of the single detail row that matches the current
    ''' certificate and OwnerID. The certificate and owner columns themselves are left as they are.
    ''' </summary>
    Public Function UpdateNTTaxCertificateDetails(ByVal OwnerID As Long, ByVal OutwardNo As String, ByVal OutwardDate As Date, ByVal ValidTillDate As Date)
        Dim loSQL As New StringBuilder()
        Dim lbTransBegun As Boolean
        Try
            loSQL.Append("UPDATE NT_TaxClearanceDetails ").Append("SET OutwardNo = ").Append(GetQuote(OutwardNo) & ", ")
            loSQL.Append("OutwardDate = ").Append(GetQuote(OutwardDate) & ", ").Append("ValidTillDate = ").Append(GetQuote(ValidTillDate))
            loSQL.Append(" WHERE CertificateID = ").Append(mlCertificateID).Append(" AND OwnerID = ").Append(OwnerID)
            lbTransBegun = BeginTrans("TCDataSource")
            UpdateData(loSQL.ToString, "TCDataSource")
            CommitTrans(lbTransBegun, "TCDataSource")

        Catch expErr As Exception
            RollBackTrans(lbTransBegun, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTaxCertificate", "UpdateNTTaxCertificateDetails", expErr.Message)
        End Try
    End Function
End Class
