Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Public Class NTTenementNOC
#Region "Class Variables"
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero until the row is stored. Save uses this value to choose between insert and update, and
    ''' the update's WHERE clause is keyed on it.
    ''' </summary>
    Private mlTenementNOCID As Long = 0
    Private msTenementNOCRemarks As String = ""
    ''' <summary>
    ''' Held as a Byte and appended to the SQL as a plain number; for example, 1 puts "1" in the
    ''' VALUES list. Loading reads it back with CByte.
    ''' </summary>
    Private mbIsNOCGivenAllTenements As Byte = 0
    ''' <summary>
    ''' Default date used until a value is set or loaded. It is written to the table like any other
    ''' date.
    ''' </summary>
    Private mdTenementNOCDate As Date = #1/1/1900#
#End Region
#Region "Class Properties"
    Public Property TenementNOCID() As Long
        Get
            TenementNOCID = mlTenementNOCID
        End Get
        Set(ByVal Value As Long)
            mlTenementNOCID = Value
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
    Public Property TenementNOCDate() As Date
        Get
            TenementNOCDate = mdTenementNOCDate
        End Get
        Set(ByVal Value As Date)
            mdTenementNOCDate = Value
        End Set
    End Property
    Public Property TenementNOCRemarks() As String
        Get
            TenementNOCRemarks = msTenementNOCRemarks
        End Get
        Set(ByVal Value As String)
            msTenementNOCRemarks = Value
        End Set
    End Property
    Public Property IsNOCGivenForAllTenements() As Byte
        Get
            IsNOCGivenForAllTenements = mbIsNOCGivenAllTenements
        End Get
        Set(ByVal Value As Byte)
            mbIsNOCGivenAllTenements = Value
        End Set
    End Property
#End Region
#Region "Private Functions"
    ''' <summary>
    ''' Inserts the NOC row with all current fields inside a TCDataSource transaction and adopts
    ''' AddData's result as TenementNOCID. On failure the transaction is rolled back, and both the
    ''' return value and the ID go back to 0, so the object still counts as unsaved.
    ''' </summary>
    Private Function CreateNTTenementNOC()
        Dim loSQL As New StringBuilder()
        Dim lbTransBegun As Boolean
        Try
            loSQL.Append("INSERT INTO NT_TenementNOC").Append("(ProposalID, TenementNOCDate,").Append("IsNOCGivenAllTenements,TenementNOCRemarks) ").Append("VALUES (").Append(mlProposalID & ", ")
            loSQL.Append(GetQuote(mdTenementNOCDate) & ", ").Append(mbIsNOCGivenAllTenements & ", ").Append(GetQuote(msTenementNOCRemarks) & ")")
            lbTransBegun = BeginTrans("TCDataSource")
            ' The ID is taken before the commit. If the commit throws, the Catch clears it again.
            mlTenementNOCID = AddData(loSQL.ToString, "NT_TenementNOC", "TCDataSource")
            CreateNTTenementNOC = mlTenementNOCID
            CommitTrans(lbTransBegun, "TCDataSource")
        Catch expErr As Exception
            RollBackTrans(lbTransBegun, "TCDataSource")
            CreateNTTenementNOC = 0
            mlTenementNOCID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTenementNOC", "CreateNTTenementNOC", expErr.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Builds a new NTTenementNOC from the first row for the proposal, narrowed by TenementNOCID
    ''' when that argument is non-zero. For example, proposal 15 with no rows returns an object with
    ''' ProposalID 15 and TenementNOCID 0, which Save would insert. Errors are logged and Nothing is
    ''' returned.
    ''' </summary>
    Public Function GetNTTenementNOCByID(ByVal plProposalID As Long, Optional ByVal plTenementNOCID As Long = 0)
        Dim loSQL As New StringBuilder()
        Dim ldtData As DataTable
        Dim lyNTTenementNOC As NTTenementNOC
        Try
            loSQL.Append("SELECT TenementNOCID, ProposalID,").Append("TenementNOCDate, IsNOCGivenAllTenements,")
            loSQL.Append("TenementNOCRemarks").Append(" FROM NT_TenementNOC").Append(" WHERE ProposalID = " & plProposalID)
            If plTenementNOCID <> 0 Then
                loSQL.Append(" AND TenementNOCID = ").Append(plTenementNOCID)
            End If
            ldtData = GetData(loSQL.ToString, , , "TCDataSource").Tables(0)
            lyNTTenementNOC = New NTTenementNOC
            ' Set before the row check, so the proposal link survives even when no row is found.
            lyNTTenementNOC.ProposalID = plProposalID
            If ldtData.Rows.Count() <> 0 Then
                Initialise_NTTenementNOC(lyNTTenementNOC, ldtData.Rows(0))
            End If
            Return lyNTTenementNOC
        Catch expErr As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTenementNOC", "GetNTTenementNOCByID", expErr.Message)
        End Try
    End Function

    ''' <summary>
    ''' CDate and CByte fail on DBNull or unconvertible values. That exception surfaces in
    ''' GetNTTenementNOCByID's Catch and is logged there.
    ''' </summary>
    Private Sub Initialise_NTTenementNOC(ByRef pyNTTenementNOC As NTTenementNOC, ByVal pdtNTTenementNOC As DataRow)
        With pyNTTenementNOC
            .TenementNOCID = CLng(pdtNTTenementNOC.Item("TenementNOCID"))
            .ProposalID = CLng(pdtNTTenementNOC.Item("ProposalID"))
            .TenementNOCDate = CDate(pdtNTTenementNOC.Item("TenementNOCDate"))
            .IsNOCGivenForAllTenements = CByte(pdtNTTenementNOC.Item("IsNOCGivenAllTenements"))
            .TenementNOCRemarks = CStr(pdtNTTenementNOC.Item("TenementNOCRemarks"))
        End With
    End Sub
    ''' <summary>
    ''' Overwrites all columns, including ProposalID, of the row identified by mlTenementNOCID,
    ''' within a transaction. UpdateData's result is returned, and errors are rolled back and
    ''' logged.
    ''' </summary>
    Private Function UpdateNTTenementNOC()
        Dim loSQL As New StringBuilder()
        Dim lbTransBegun As Boolean
        Try
            loSQL.Append("UPDATE NT_TenementNOC ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("TenementNOCDate = ").Append(GetQuote(mdTenementNOCDate) & ", ")
            loSQL.Append("IsNOCGivenAllTenements = ").Append(mbIsNOCGivenAllTenements & ", ").Append("TenementNOCRemarks = ").Append(GetQuote(msTenementNOCRemarks))
            loSQL.Append(" WHERE TenementNOCID = ").Append(mlTenementNOCID)
            lbTransBegun = BeginTrans("TCDataSource")
            UpdateNTTenementNOC = UpdateData(loSQL.ToString, "TCDataSource")
            CommitTrans(lbTransBegun, "TCDataSource")

        Catch expErr As Exception
            RollBackTrans(lbTransBegun, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTenementNOC", "UpdateNTTenementNOC", expErr.Message)
        End Try
    End Function
    ''' <summary>
    ''' Updates when an ID is held and inserts otherwise. After a successful insert the ID is set,
    ''' so repeated calls on the same object update that row.
    ''' </summary>
    Public Function Save()
        If mlTenementNOCID > 0 Then
            Return UpdateNTTenementNOC()
        Else
            Return CreateNTTenementNOC()
        End If
    End Function

End Class
