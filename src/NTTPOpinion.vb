Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
''' <summary>
''' Holds one row of the NT_TPOpinion table in private fields, and reads or writes that row through
''' SQL text built from those fields and run against the "TCDataSource" connection.
''' </summary>
Public Class NTTPOpinion

#Region "Data Declarations"

    ''' <summary>
    ''' Written into every insert and update; GetNTTPOpinionByID also sets it on the object it
    ''' returns, even when no row matched.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero means no stored row yet; Save tests this value to choose insert (0 or below) or update
    ''' (above 0), and a successful insert replaces it with the value AddData returns.
    ''' </summary>
    Private mlTPOpinionID As Long = 0
    Private msOutwardNo As String = ""
    Private msFinalPlotNo As String = ""
    Private msOwnerName As String = ""
    Private msTPODetails As String = ""
    Private msTPORemarks As String = ""
    Private mbIsBetterMentChg As Byte
    ''' <summary>
    ''' Default used when TPOpinionDate is never set, so an unset date is still written to the table
    ''' as this value.
    ''' </summary>
    Private mdTPOpinionDate As Date = #1/1/1900#

#End Region
#Region "Property"

    Public Property TPOpinionID() As Long
        Get
            Return mlTPOpinionID
        End Get
        Set(ByVal value As Long)
            mlTPOpinionID = value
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
        Set(ByVal value As String)
            msOutwardNo = value
        End Set
    End Property

    Public Property TPOpinionDate() As Date
        Get
            Return mdTPOpinionDate
        End Get
        Set(ByVal value As Date)
            mdTPOpinionDate = value
        End Set
    End Property

    Public Property FinalPlotNo() As String
        Get
            Return msFinalPlotNo
        End Get
        Set(ByVal value As String)
            msFinalPlotNo = value
        End Set
    End Property

    Public Property OwnerName() As String
        Get
            Return msOwnerName
        End Get
        Set(ByVal value As String)
            msOwnerName = value
        End Set
    End Property

    Public Property IsBetterMentChg() As Byte
        Get
            Return mbIsBetterMentChg
        End Get
        Set(ByVal Value As Byte)
            mbIsBetterMentChg = Value
        End Set
    End Property

    Public Property TPODetails() As String
        Get
            Return msTPODetails
        End Get
        Set(ByVal Value As String)
            msTPODetails = Value
        End Set
    End Property

    Public Property TPORemarks() As String
        Get
            Return msTPORemarks
        End Get
        Set(ByVal Value As String)
            msTPORemarks = Value
        End Set
    End Property
#End Region
#Region "Functions"

    ''' <summary>
    ''' Declared without an As clause, so it returns Object: the value from AddData on success, or 0
    ''' when anything inside the Try throws.
    ''' </summary>
    Private Function CreateNTTPOpinion()
        'Comments   : Add
        'Returns    : New Key created for NT_TPOpinion
        Dim lobjSB As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean

        Try
            ' The column order here must match the order of the values appended below; a new
            ' column has to go into both lists at the same position.
            lobjSB.Append("INSERT INTO NT_TPOpinion").Append("(ProposalID, OutwardNo,").Append("TPOpinionDate, FinalPlotNo,").Append("OwnerName, IsBetterMentChg,").Append("TPODetails, TPORemarks) ")
            lobjSB.Append("VALUES (").Append(mlProposalID & ", ")
            lobjSB.Append(GetQuote(msOutwardNo, False) & ", ")
            lobjSB.Append(GetQuote(TPOpinionDate, False) & ", ")
            lobjSB.Append(GetQuote(msFinalPlotNo, False) & ", ")
            lobjSB.Append(GetQuote(msOwnerName, False) & ", ")
            ' The flag byte goes in as an unquoted number, e.g. 1 becomes "1, ".
            lobjSB.Append(mbIsBetterMentChg & ", ")
            lobjSB.Append(GetQuote(msTPODetails, False) & ", ")
            lobjSB.Append(GetQuote(msTPORemarks, False) & ")")

            ' The Boolean from BeginTrans is kept and handed to CommitTrans and RollBackTrans, so
            ' both calls receive the outcome of this BeginTrans.
            lbTransBegun = BeginTrans("TCDataSource")
            mlTPOpinionID = AddData(lobjSB.ToString, "NT_TPOpinion", "TCDataSource")
            CreateNTTPOpinion = mlTPOpinionID
            ' The result is assigned before the commit; if CommitTrans throws, the Catch sets both
            ' the result and the stored key back to 0 even though AddData already ran.
            CommitTrans(lbTransBegun, "TCDataSource")

        Catch ex As Exception
            ' If the failure came before BeginTrans returned, lbTransBegun is still False and that
            ' is what RollBackTrans receives.
            RollBackTrans(lbTransBegun, "TCDataSource")
            CreateNTTPOpinion = 0
            ' Resetting the key to 0 keeps the next Save on the insert path instead of updating a
            ' row that was never committed.
            mlTPOpinionID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTPOpinion", "CreateNTTPOpinion", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Filters on the proposal and, when a nonzero opinion ID is given, on that ID too; e.g. (12)
    ''' gives "WHERE ProposalID = 12" and (12, 5) adds " AND TPOpinionID = 5". Only the first
    ''' returned row is loaded.
    ''' </summary>
    Public Function GetNTTPOpinionByID(ByVal plProposalID As Long, Optional ByVal plTPOpinionID As Long = 0)
        'Comments   : Get Particular NTTPOpinion
        'Returns    : NTTPOpinion Object
        Dim lobjSB As New StringBuilder
        Try
            lobjSB.Append("SELECT TPOpinionID, ProposalID,").Append("OutwardNo, TPOpinionDate,")
            lobjSB.Append("FinalPlotNo, OwnerName,").Append("IsBetterMentChg, TPODetails,")
            lobjSB.Append("TPORemarks").Append(" FROM NT_TPOpinion")
            lobjSB.Append(" WHERE ProposalID = ").Append(plProposalID)
            If plTPOpinionID <> 0 Then
                lobjSB.Append(" AND TPOpinionID = ").Append(plTPOpinionID)
            End If

            Dim ldtTable As DataTable
            ldtTable = GetData(lobjSB.ToString, "", Nothing, "TCDataSource").Tables(0)

            ' A new object is returned rather than Me; with no matching row it carries only the
            ' ProposalID and an ID of 0, so calling Save on it inserts.
            Dim lobjNTTPOpinion As New NTTPOpinion
            lobjNTTPOpinion.ProposalID = plProposalID
            If ldtTable.Rows.Count <> 0 Then
                Initialise_NTTPOpinion(lobjNTTPOpinion, ldtTable.Rows(0))
            End If
            Return lobjNTTPOpinion

        Catch ex As Exception
            ' Any exception, including a failed conversion in Initialise_NTTPOpinion, ends here
            ' and the function returns Nothing, so callers have to check for that.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTPOpinion", "GetNTTPOpinionByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies each column of the row into the given object's properties, not into Me; a NULL column
    ''' makes its CStr, CLng, CDate or CByte conversion throw.
    ''' </summary>
    Private Sub Initialise_NTTPOpinion(ByRef pyNTTPOpinion As NTTPOpinion, ByVal pdtNTTPOpinion As DataRow)
        With pyNTTPOpinion
            .TPOpinionID = CLng(pdtNTTPOpinion.Item("TPOpinionID"))
            .ProposalID = CLng(pdtNTTPOpinion.Item("ProposalID"))
            .OutwardNo = CStr(pdtNTTPOpinion.Item("OutwardNo"))
            .TPODetails = CStr(pdtNTTPOpinion.Item("TPODetails"))
            .TPORemarks = CStr(pdtNTTPOpinion.Item("TPORemarks"))
            .FinalPlotNo = CStr(pdtNTTPOpinion.Item("FinalPlotNo"))
            .OwnerName = CStr(pdtNTTPOpinion.Item("OwnerName"))
            .TPOpinionDate = CDate(pdtNTTPOpinion.Item("TPOpinionDate"))
            .IsBetterMentChg = CByte(pdtNTTPOpinion.Item("IsBetterMentChg"))
        End With
    End Sub
    ''' <summary>
    ''' Rewrites every column from the current fields, so the object should first be filled from its
    ''' row (for example by GetNTTPOpinionByID) or unset fields overwrite stored values with their
    ''' defaults.
    ''' </summary>
    Private Function UpdateNTTPOpinion()
        Dim lobjSB As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean
        Try
            lobjSB.Append("UPDATE NT_TPOpinion ").Append("SET ProposalID = ").Append(mlProposalID & ", ")
            lobjSB.Append("OutwardNo = ").Append(GetQuote(msOutwardNo, False) & ", ")
            lobjSB.Append("TPOpinionDate = ").Append(GetQuote(mdTPOpinionDate, False) & ", ")
            lobjSB.Append("FinalPlotNo = ").Append(GetQuote(msFinalPlotNo, False) & ", ")
            lobjSB.Append("OwnerName = ").Append(GetQuote(msOwnerName, False) & ", ")
            lobjSB.Append("IsBetterMentChg = ").Append(mbIsBetterMentChg & ", ")
            lobjSB.Append("TPODetails = ").Append(GetQuote(msTPODetails, False) & ", ")
            lobjSB.Append("TPORemarks = ").Append(GetQuote(msTPORemarks, False))
            lobjSB.Append(" WHERE TPOpinionID = ").Append(mlTPOpinionID)
            lbTransBegun = BeginTrans("TCDataSource")
            ' Returns whatever UpdateData returns; after a caught exception the function result
            ' stays Nothing.
            UpdateNTTPOpinion = UpdateData(lobjSB.ToString, "TCDataSource")
            CommitTrans(lbTransBegun, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(lbTransBegun, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTPOpinion", "UpdateNTTPOpinion", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Single entry point for persisting: after a successful first call the key is set, so a second
    ''' call on the same object updates that row instead of inserting again.
    ''' </summary>
    Public Function Save()
        If mlTPOpinionID > 0 Then
            Save = UpdateNTTPOpinion()
        Else
            Save = CreateNTTPOpinion()
        End If
    End Function
#End Region
End Class
