Imports System.Text
Imports RALNETEC.DataAccess

Public Class NTDevelopmentLayout
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Save uses this key to choose between an update (above 0) and an insert. A failed insert
    ''' resets it to 0.
    ''' </summary>
    Private mlDevLayoutID As Long = 0
    Private msOutwardNo As String = ""
    ''' <summary>
    ''' A layout date the caller never sets keeps this default and is written by both the insert and
    ''' the update.
    ''' </summary>
    Private mdDevLayoutDate As Date = New DateTime(1900, 1, 1)
    Private msDevLayoutRemarks As String = ""


    Public Property DevLayoutID() As Long
        Get
            DevLayoutID = mlDevLayoutID
        End Get
        Set(ByVal Value As Long)
            mlDevLayoutID = Value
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
    Public Property OutwardNo() As String
        Get
            OutwardNo = msOutwardNo
        End Get
        Set(ByVal Value As String)
            msOutwardNo = Value
        End Set
    End Property
    Public Property DevLayoutDate() As Date
        Get
            DevLayoutDate = mdDevLayoutDate
        End Get
        Set(ByVal Value As Date)
            mdDevLayoutDate = Value
        End Set
    End Property
    Public Property DevLayoutRemarks() As String
        Get
            DevLayoutRemarks = msDevLayoutRemarks
        End Get
        Set(ByVal Value As String)
            msDevLayoutRemarks = Value
        End Set
    End Property
    ''' <summary>
    ''' Inserts a new layout row from the fields and stores the ID that AddData returns in
    ''' mlDevLayoutID, so the next Save becomes an update. On failure it rolls back, resets the ID
    ''' to 0 and returns 0. Error log entries from this class carry the name NTDevLayout.
    ''' </summary>
    Private Function CreateNTDevLayout()
        Dim lsSQL As New StringBuilder
        Dim lblnTransOn As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_DevelopmentLayout").Append( _
                         "(ProposalID, OutwardNo,").Append( _
                         "DevLayoutDate, DevLayoutRemarks) ").Append(
                         "VALUES (").Append(mlProposalID & ", ").Append(
                         clsFunctions.GetQuote(msOutwardNo, False) & ", ").Append(
                         clsFunctions.GetQuote(mdDevLayoutDate, False) & ", ").Append(
                         clsFunctions.GetQuote(msDevLayoutRemarks, False) & ")")
            lblnTransOn = clsDataAccessFunctions.BeginTrans("TCDataSource")
            mlDevLayoutID = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_DevelopmentLayout", "TCDataSource")
            CreateNTDevLayout = mlDevLayoutID
            clsDataAccessFunctions.CommitTrans(lblnTransOn, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lblnTransOn, "TCDataSource")
            CreateNTDevLayout = 0
            mlDevLayoutID = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevLayout", "CreateNTDevLayout", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns a new NTDevelopmentLayout for the proposal, filled from the first matching row. If
    ''' there is none, the object is blank except for ProposalID, with DevLayoutID 0. A nonzero
    ''' plDevLayoutID narrows the match to that row. Errors are logged and the result is Nothing.
    ''' </summary>
    Public Function GetNTDevLayoutByID(ByVal plProposalID As Long, Optional ByVal plDevLayoutID As Long = 0)
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append("SELECT DevLayoutID, ProposalID,").Append( _
                         "OutwardNo, DevLayoutDate,").Append( _
                         "DevLayoutRemarks").Append(
                         " FROM NT_DevelopmentLayout ").Append(
                         "WHERE ProposalID = ").Append(plProposalID)
            If plDevLayoutID <> 0 Then
                lsSQL.Append(" AND DevLayoutID = ").Append(plDevLayoutID)
            End If
            Dim dtTable As DataTable = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            Dim lyNTDevLayout As NTDevelopmentLayout = New NTDevelopmentLayout
            lyNTDevLayout.ProposalID = plProposalID
            If dtTable.Rows.Count <> 0 Then
                Initialise_NTDevLayout(lyNTDevLayout, dtTable.Rows(0))
            End If
            GetNTDevLayoutByID = lyNTDevLayout
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevLayout", "GetNTDevLayoutByID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' CLng, CDate and CStr throw on DBNull, so a NULL in any column makes GetNTDevLayoutByID log
    ''' the error and return Nothing.
    ''' </summary>
    Private Sub Initialise_NTDevLayout(ByRef pyNTDevLayout As NTDevelopmentLayout, ByVal pdtNTDevLayout As DataRow)
        With pyNTDevLayout
            .DevLayoutID = CLng(pdtNTDevLayout("DevLayoutID"))
            .ProposalID = CLng(pdtNTDevLayout("ProposalID"))
            .DevLayoutDate = CDate(pdtNTDevLayout("DevLayoutDate"))
            .OutwardNo = CStr(pdtNTDevLayout("OutwardNo"))
            .DevLayoutRemarks = CStr(pdtNTDevLayout("DevLayoutRemarks"))
        End With
    End Sub
    ''' <summary>
    ''' Rewrites all columns of the row keyed by mlDevLayoutID, ProposalID included, and returns
    ''' UpdateData's result. An exception leaves the return value unassigned, so it comes back as
    ''' Nothing.
    ''' </summary>
    Private Function UpdateNTDevLayout()
        Dim lsSQL As New StringBuilder
        Dim lblnTransOn As Boolean
        Try
            lsSQL.Append("UPDATE NT_DevelopmentLayout ").Append( _
                "SET ProposalID = " & mlProposalID & ", ").Append( _
                "OutwardNo = ").Append(clsFunctions.GetQuote(msOutwardNo, False) & ", ").Append( _
                "DevLayoutDate = ").Append(clsFunctions.GetQuote(mdDevLayoutDate, False) & ", ").Append( _
                "DevLayoutRemarks = ").Append(clsFunctions.GetQuote(msDevLayoutRemarks, False)).Append( _
                " WHERE DevLayoutID  = ").Append(mlDevLayoutID)
            lblnTransOn = clsDataAccessFunctions.BeginTrans("TCDataSource")
            UpdateNTDevLayout = clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lblnTransOn, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lblnTransOn, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevLayout", "UpdateNTDevLayout", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Example: after GetNTDevLayoutByID finds row 7, Save on the returned object updates row 7. On
    ''' a blank object, or after a failed insert reset the ID to 0, it inserts.
    ''' </summary>
    Public Function Save()
        If mlDevLayoutID > 0 Then
            Return UpdateNTDevLayout()
        Else
            Return CreateNTDevLayout()
        End If
    End Function
End Class
