Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

#Region "  NTDrainageNoc Class"
''' <summary>
''' Holds one NT_DrainageNOC row and saves it with the same insert-or-update pattern as the opinion
''' class, keyed on DrainageNOCID.
''' </summary>
Public Class NTDrainageNOC
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Filename      :   NTDrainageNOC.vb
    ' Desc          :   Data & methods for NT_DrainageNOC table
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
#Region " Variable Declarations "
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero marks an unsaved record; Save updates only when this value is above zero, and a failed
    ''' insert sets it back to zero.
    ''' </summary>
    Private mlDrainageNOCID As Long = 0
    ''' <summary>
    ''' Stored as a Byte, so only 0 to 255 fit; the loader converts with CByte.
    ''' </summary>
    Private mbIsBasement As Byte = 0
    ''' <summary>
    ''' In this class the string fields start as empty strings, not Nothing.
    ''' </summary>
    Private msOutwardNo As String = ""
    Private msDrainageNOCRemarks As String = ""
    ''' <summary>
    ''' An unset date keeps 1 January 1900 and is saved with that value.
    ''' </summary>
    Private mdDrainageNOCDate As DateTime = #1/1/1900#

#End Region

#Region " Propery definations "
    Public Property DrainageNOCID() As Long
        Get
            DrainageNOCID = mlDrainageNOCID
        End Get
        Set(ByVal Value As Long)
            mlDrainageNOCID = Value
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

    Public Property IsBasement() As Byte
        Get
            IsBasement = mbIsBasement
        End Get
        Set(ByVal Value As Byte)
            mbIsBasement = Value
        End Set
    End Property

    Public Property DrainageNOCDate() As DateTime
        Get
            DrainageNOCDate = mdDrainageNOCDate
        End Get
        Set(ByVal Value As DateTime)
            mdDrainageNOCDate = Value
        End Set
    End Property

    Public Property DrainageNOCRemarks() As String
        Get
            DrainageNOCRemarks = msDrainageNOCRemarks
        End Get
        Set(ByVal Value As String)
            msDrainageNOCRemarks = Value
        End Set
    End Property
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Inserts ProposalID, OutwardNo, IsBasement, the date and the remarks in one transaction, and
    ''' keeps AddData's return as the new DrainageNOCID. On failure, the result and the stored ID
    ''' both become 0 and the error is logged, so a later Save retries the insert.
    ''' </summary>
    Private Function CreateNTDrainageNOC()
        Dim lstrSQL As New StringBuilder
        Dim lblnTrans As Boolean
        Try
            lstrSQL.Append("INSERT INTO NT_DrainageNOC") _
            .Append("(ProposalID, OutwardNo,") _
            .Append("IsBasement, DrainageNOCDate,") _
            .Append("DrainageNOCRemarks) ") _
            .Append("VALUES (") _
            .Append(mlProposalID & ", ") _
            .Append(GetQuote(msOutwardNo) & ", ") _
            .Append(mbIsBasement & ", ") _
            .Append(GetQuote(mdDrainageNOCDate) & ", ") _
            .Append(GetQuote(msDrainageNOCRemarks) & ")")

            lblnTrans = BeginTrans()
            mlDrainageNOCID = AddData(lstrSQL.ToString, "NT_DrainageNOC")
            CreateNTDrainageNOC = mlDrainageNOCID
            CommitTrans(lblnTrans)
        Catch ex As Exception
            RollBackTrans(lblnTrans)
            CreateNTDrainageNOC = 0
            mlDrainageNOCID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDrainageNOC", "CreateNTDrainageNOC", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns a new NTDrainageNOC for the proposal, filled from the first matching row; a
    ''' DrainageNOCID of 0 filters by proposal only. With no match, the object carries only the
    ''' ProposalID and ID 0, so Save inserts. On an error the result is Nothing after logging.
    ''' </summary>
    Public Function GetNTDrainageNOCByID(ByVal plProposalID As Long, _
                Optional ByVal plDrainageNOCID As Long = 0)
        Dim lstrSQL As New StringBuilder

        Try
            lstrSQL.Append("SELECT DrainageNOCID, ProposalID,") _
            .Append("OutwardNo, IsBasement,") _
            .Append("DrainageNOCDate, DrainageNOCRemarks") _
            .Append(" FROM NT_DrainageNOC") _
            .Append(" WHERE ProposalID = ").Append(plProposalID)
            If plDrainageNOCID <> 0 Then lstrSQL.Append(" AND DrainageNOCID = ").Append(plDrainageNOCID)

            With GetData(lstrSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
                Dim lyNTDrainageNOC As New NTDrainageNOC
                ' Set first so that an empty result still names the requested proposal.
                lyNTDrainageNOC.ProposalID = plProposalID
                If .Rows.Count <> 0 Then Initialise_NTDrainageNOC(lyNTDrainageNOC, .Rows(0))
                GetNTDrainageNOCByID = lyNTDrainageNOC
            End With


        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDrainageNOC", "GetNTDrainageNOCByID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the six columns into the target through its setters; the column names must match the
    ''' SELECT in GetNTDrainageNOCByID.
    ''' </summary>
    Private Sub Initialise_NTDrainageNOC(ByRef pyNTDrainageNOC As NTDrainageNOC, ByVal pdtNTDrainageNOC As DataRow)
        With pyNTDrainageNOC
            .DrainageNOCID = CLng(pdtNTDrainageNOC("DrainageNOCID"))
            .ProposalID = CLng(pdtNTDrainageNOC("ProposalID"))
            .IsBasement = CByte(pdtNTDrainageNOC("IsBasement"))
            .DrainageNOCDate = CDate(pdtNTDrainageNOC("DrainageNOCDate"))
            .OutwardNo = CStr(pdtNTDrainageNOC("OutwardNo"))
            .DrainageNOCRemarks = CStr(pdtNTDrainageNOC("DrainageNOCRemarks"))
        End With
    End Sub
    ''' <summary>
    ''' Rewrites all columns, ProposalID included, for the row with the stored DrainageNOCID,
    ''' passing every value through GetQuote. Returns UpdateData's result, or Nothing after a logged
    ''' rollback, and leaves the ID unchanged.
    ''' </summary>
    Private Function UpdateNTDrainageNOC()
        Dim lstrSQL As New StringBuilder
        Dim lblnTrans As Boolean
        Try
            lstrSQL.Append("UPDATE NT_DrainageNOC ") _
            .Append("SET ProposalID = ").Append(GetQuote(mlProposalID) & ", ") _
            .Append("OutwardNo = ").Append(GetQuote(msOutwardNo) & ", ") _
            .Append("IsBasement = ").Append(GetQuote(mbIsBasement) & ", ") _
            .Append("DrainageNOCDate = ").Append(GetQuote(mdDrainageNOCDate) & ", ") _
            .Append("DrainageNOCRemarks = ").Append(GetQuote(msDrainageNOCRemarks)) _
            .Append(" WHERE DrainageNOCID  = ").Append(mlDrainageNOCID)

            lblnTrans = BeginTrans()
            UpdateNTDrainageNOC = UpdateData(lstrSQL.ToString)
            CommitTrans(lblnTrans)
        Catch ex As Exception
            RollBackTrans(lblnTrans)
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDrainageNOC", "UpdateNTDrainageNOC", ex.Message)
        End Try
    End Function
#End Region

#Region " Public Methods "
    Public Function Save()
        ' For example, an object loaded with DrainageNOCID 12 runs UpdateNTDrainageNOC, while a
        ' new object with ID 0 runs CreateNTDrainageNOC.
        If mlDrainageNOCID > 0 Then
            Save = UpdateNTDrainageNOC()
        Else
            Save = CreateNTDrainageNOC()
        End If
    End Function
#End Region
End Class
#End Region
