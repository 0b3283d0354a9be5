' Holds one row of NT_ArchOrLERegistration, linking a proposal to an architect or engineer ID with
' a selection flag and remarks, and saves or loads it through the "TCDataSource" connection. Save
' inserts when RegistrationID is zero or less and updates otherwise. GetNTRegistrationByID returns
' a new instance filled from the first matching row, leaving the caller's instance unchanged.
Option Strict Off
Option Explicit On

Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Public Class NTLncdArchOrEngrCert
    ''' <summary>
    ''' Key of the row. A value above zero makes Save update, and it is set from the insert result
    ''' or from the loaded row.
    ''' </summary>
    Private mlRegistrationID As Long = 0
    Private mlProposalID As Long = 0
    Private mlArchOrEngrID As Long = 0
    ''' <summary>
    ''' Written into the SQL as a bare number in the ArchOrEngrSelected column.
    ''' </summary>
    Private mbArchOrEngrSelected As Byte = 0
    Private msRegistrationRemarks As String = ""

    Public Property RegistrationID() As Long
        Get
            RegistrationID = mlRegistrationID
        End Get
        Set(Value As Long)
            mlRegistrationID = Value
        End Set
    End Property
    Public Property ProposalID() As Long
        Get
            ProposalID = mlProposalID
        End Get
        Set(Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property ArchitectOrEngineerID() As Long
        Get
            ArchitectOrEngineerID = mlArchOrEngrID
        End Get
        Set(Value As Long)
            mlArchOrEngrID = Value
        End Set
    End Property

    Public Property ArchitectOrEngineerSelected() As Byte
        Get
            ArchitectOrEngineerSelected = mbArchOrEngrSelected
        End Get
        Set(Value As Byte)
            mbArchOrEngrSelected = Value
        End Set
    End Property

    Public Property RegistrationRemarks() As String
        Get
            RegistrationRemarks = msRegistrationRemarks
        End Get
        Set(Value As String)
            msRegistrationRemarks = Value
        End Set
    End Property
    ''' <summary>
    ''' Inserts the four values as a new row and stores the ID that AddData returns in
    ''' mlRegistrationID, so the next Save updates it. On any exception it rolls back, logs, and
    ''' resets both the result and the stored ID to 0.
    ''' </summary>
    Private Function CreateNTRegistration()
        Dim lsSQL As StringBuilder
        lsSQL = New StringBuilder
        Dim lblnTransStarted As Boolean
        Try
            ' The VALUES order must match the column list: ProposalID, ArchOrEngrSelected,
            ' ArchOrEngrID, RegistrationRemarks. Note that ArchOrEngrSelected comes before
            ' ArchOrEngrID here.
            lsSQL.Append("INSERT INTO NT_ArchOrLERegistration ").Append("(ProposalID, ArchOrEngrSelected,").Append("ArchOrEngrID, RegistrationRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(mbArchOrEngrSelected & ", ").Append(mlArchOrEngrID & ", ").Append(GetQuote(msRegistrationRemarks, False) & ")")
            lblnTransStarted = BeginTrans("TCDataSource")
            mlRegistrationID = AddData(lsSQL.ToString(), "NT_ArchOrLERegistration", "TCDataSource")
            CreateNTRegistration = mlRegistrationID

            CommitTrans(lblnTransStarted, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(lblnTransStarted, "TCDataSource")
            CreateNTRegistration = 0
            mlRegistrationID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTLncdArchOrEngrCert", "CreateNTRegistration", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Loads the row for plProposalID, narrowed by plRegistrationID when that is non-zero, into a
    ''' new object. No match yields an object with only ProposalID set, whose Save inserts. An
    ''' exception yields Nothing after logging.
    ''' </summary>
    Public Function GetNTRegistrationByID(ByVal plProposalID As Long, Optional ByVal plRegistrationID As Long = 0)
        Dim lsSQL As StringBuilder
        Dim ldtNTRegistrationData As DataTable
        Dim lobjNTRegistration As NTLncdArchOrEngrCert
        lsSQL = New StringBuilder

        Try
            lsSQL.Append("SELECT RegistrationID, ProposalID,").Append("ArchOrEngrSelected, ArchOrEngrID,").Append("RegistrationRemarks ").Append(" FROM NT_ArchOrLERegistration").Append(" WHERE ProposalID = " & plProposalID)

            ' With the default 0 and several rows for the proposal, the query has no ordering, so
            ' the database decides which row is first.
            If plRegistrationID <> 0 Then
                lsSQL.Append(" AND RegistrationID = ").Append(plRegistrationID)
            End If
            ldtNTRegistrationData = GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            lobjNTRegistration = New NTLncdArchOrEngrCert
            lobjNTRegistration.ProposalID = plProposalID
            If ldtNTRegistrationData.Rows.Count <> 0 Then
                Initialise_NTRegistration(lobjNTRegistration, ldtNTRegistrationData.Rows(0))
            End If

            GetNTRegistrationByID = lobjNTRegistration
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTLncdArchOrEngrCert", "GetNTRegistrationByID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies each column into its property with implicit conversion. A DBNull column makes the
    ''' conversion throw into the handler in GetNTRegistrationByID.
    ''' </summary>
    Private Sub Initialise_NTRegistration(ByRef pyNTRegistration As NTLncdArchOrEngrCert, ByVal pdtNTRegistration As DataRow)
        With pyNTRegistration
            .RegistrationID = pdtNTRegistration("RegistrationID")
            .ProposalID = pdtNTRegistration("ProposalID")
            .ArchitectOrEngineerSelected = pdtNTRegistration("ArchOrEngrSelected")
            .ArchitectOrEngineerID = pdtNTRegistration("ArchOrEngrID")
            .RegistrationRemarks = pdtNTRegistration("RegistrationRemarks")

        End With
    End Sub
    ''' <summary>
    ''' Rewrites all four columns of the row matching mlRegistrationID and returns the UpdateData
    ''' result. On failure it rolls back, logs, and returns Nothing without touching the ID.
    ''' </summary>
    Private Function UpdateNTRegistration()
        Dim lsSQL As StringBuilder
        Dim lblnTransStarted As Boolean
        lsSQL = New StringBuilder
        Try
            lsSQL.Append("UPDATE NT_ArchOrLERegistration ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("ArchOrEngrSelected = ").Append(mbArchOrEngrSelected & ", ").Append("ArchOrEngrID = ").Append(mlArchOrEngrID & ", ").Append("RegistrationRemarks = ").Append(GetQuote(msRegistrationRemarks, False)).Append(" WHERE RegistrationID  = ").Append(mlRegistrationID)
            lblnTransStarted = BeginTrans("TCDataSource")
            UpdateNTRegistration = UpdateData(lsSQL.ToString, "TCDataSource")
            CommitTrans(lblnTransStarted, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(lblnTransStarted, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTLncdArchOrEngrCert", "UpdateNTRegistration", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' An ID above zero updates and any other value inserts. The return is the new ID from an
    ''' insert or the UpdateData result from an update.
    ''' </summary>
    Public Function Save()
        If mlRegistrationID > 0 Then
            Save = UpdateNTRegistration()
        Else
            Save = CreateNTRegistration()
        End If
    End Function


End Class
