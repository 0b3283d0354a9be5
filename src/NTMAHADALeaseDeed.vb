Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

''' <summary>
''' Holds one NT_MAHADALeaseDeed row and writes it to the "TCDataSource" connection through the
''' shared data-access helpers. Callers load an object with GetNTMAHADALeaseDeedByID, change its
''' properties, then call Save, which inserts or updates depending on MahadaID.
''' </summary>
Public Class NTMAHADALeaseDeed
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero marks an object that has not been stored yet. Save inserts while this is 0 or negative
    ''' and updates once it is positive, and a successful insert writes the new key back here.
    ''' </summary>
    Private mlMahadaID As Long = 0
    ''' <summary>
    ''' An object whose date was never set or loaded carries 1/1/1900, and Save writes that value to
    ''' LeaseEndDate unchanged.
    ''' </summary>
    Private mdtLeaseEndDate As Date = #1/1/1900#
    Private msMahadaRemark As String

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
    Public Property MahadaID() As Long
        Get
            Return mlMahadaID
        End Get
        Set(ByVal Value As Long)
            mlMahadaID = Value
        End Set
    End Property
    Public Property LeaseEndDate() As Date
        Get
            Return mdtLeaseEndDate
        End Get
        Set(ByVal Value As Date)
            mdtLeaseEndDate = Value
        End Set
    End Property
    Public Property MahadaRemark() As String
        Get
            Return msMahadaRemark
        End Get
        Set(ByVal Value As String)
            msMahadaRemark = Value
        End Set
    End Property

    ' ***************************************************************
    ' Purpose : 	To create Mahada Lease Deed
    ' Parameters:	Objects
    ' Returns :		Mahada ID 
    '      No./MahadaID
    ' ***************************************************************
    Private Function CreateNTMAHADALeaseDeed() As Long

        Dim lsSQL As New System.Text.StringBuilder 'Query
        Dim lblnTransStarted As Boolean
        Try
            ' MahadaID is left out of the column list because AddData supplies the new key. Date
            ' and text values go through GetQuote, while ProposalID is appended bare as a number,
            ' so ProposalID 15 gives "Values (15, ...".
            lsSQL.Append("Insert into NT_MAHADALeaseDeed").Append("(ProposalID, LeaseEndDate,").Append("MahadaRemark) ").Append("Values (").Append(mlProposalID).Append(", ").Append(GetQuote(mdtLeaseEndDate)).Append(", ").Append(GetQuote(msMahadaRemark)).Append(")")
            ' The flag returned here is passed to both CommitTrans and RollBackTrans. If the
            ' statement build throws before this line runs, the flag keeps its default of False.
            lblnTransStarted = BeginTrans("TCDataSource")
            mlMahadaID = AddData(lsSQL.ToString, "NT_MAHADALeaseDeed", "TCDataSource")

            ' The result is set before the commit, so if CommitTrans throws, the catch block still
            ' replaces it with 0.
            CreateNTMAHADALeaseDeed = mlMahadaID
            CommitTrans(lblnTransStarted, "TCDataSource")

        Catch lex As Exception
            RollBackTrans(lblnTransStarted, "TCDataSource")
            ' Failure is reported only through the log and a 0 result. MahadaID is reset as well,
            ' so a later Save tries an insert again rather than an update.
            CreateNTMAHADALeaseDeed = 0
            mlMahadaID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentAgreement", "CreateNTMAHADALeaseDeed", lex.Message)
        End Try
    End Function

    ' ***************************************************************
    ' Purpose : 	To get Mahada Lease Deed  details based on selected key(s) 
    ' Parameters:	Long,Long
    ' Returns :		Object
    ' ***************************************************************
    Public Function GetNTMAHADALeaseDeedByID(ByVal plProposalID As Long, Optional ByVal plMahadaID As Long = 0) As Object

        Dim lsSQL As New System.Text.StringBuilder 'Query
        Try
            lsSQL.Append("Select ProposalID, MahadaID,").Append("LeaseEndDate, MahadaRemark").Append(" FROM NT_MAHADALeaseDeed").Append(" WHERE proposalid = ").Append(plProposalID)

            ' With plMahadaID left at 0 the query filters on the proposal only. A call with (15)
            ' yields "WHERE proposalid = 15", and a call with (15, 3) adds " AND MahadaID = 3".
            If plMahadaID <> 0 Then
                lsSQL.Append(" AND MahadaID = ").Append(plMahadaID)
            End If

            Dim ldtbLeaseDeed As DataTable = GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            Dim lobjLeaseDeed As New NTMAHADALeaseDeed
            lobjLeaseDeed.ProposalID = plProposalID
            ' Only the first returned row is read, and the query has no ORDER BY. With no rows the
            ' caller gets an object holding just ProposalID, with MahadaID 0, so its Save will
            ' insert.
            If ldtbLeaseDeed.Rows.Count <> 0 Then
                Initialise_NTMAHADALeaseDeed(lobjLeaseDeed, ldtbLeaseDeed.Rows(0))
            End If
            Return lobjLeaseDeed
        Catch lex As Exception
            ' No value is assigned on this path, so the function returns Nothing and callers must
            ' check for it.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_MAHADALeaseDeed", "GetNT_MAHADALeaseDeedByID", lex.Message)
        End Try
    End Function

    ' ***************************************************************
    ' Purpose : 	To Initialise Mahada Lease Deed  object with database values
    ' Parameters:	Agreement object
    '              DataRow
    ' Returns :		None 
    ' ***************************************************************
    Private Sub Initialise_NTMAHADALeaseDeed(ByRef pyNTMAHADALeaseDeed As NTMAHADALeaseDeed, ByVal pdtNTMAHADALeaseDeed As DataRow)

        With pyNTMAHADALeaseDeed
            ' Column values arrive as Object and are converted on assignment because Option Strict
            ' is Off. A value that cannot convert raises an exception, which lands in the Try of
            ' GetNTMAHADALeaseDeedByID.
            .ProposalID = pdtNTMAHADALeaseDeed("ProposalID")
            .MahadaID = pdtNTMAHADALeaseDeed("MahadaID")
            .LeaseEndDate = pdtNTMAHADALeaseDeed("LeaseEndDate")
            .MahadaRemark = pdtNTMAHADALeaseDeed("MahadaRemark")
        End With

    End Sub

    ' ***************************************************************
    ' Purpose : 	To update Mahada Lease Deed
    ' Parameters:	None
    ' Returns :		Records affected by the update
    ' ***************************************************************
    Private Function UpdateNTMAHADALeaseDeed()
        Dim lsSQL As New System.Text.StringBuilder
        Dim lblnTransStarted As Boolean

        Try
            ' The statement rewrites ProposalID along with the data fields and finds the row by
            ' MahadaID alone.
            lsSQL.Append("update NT_MAHADALeaseDeed ").Append("SET ProposalID = ").Append(mlProposalID).Append(", ").Append("LeaseEndDate = ").Append(GetQuote(mdtLeaseEndDate)).Append(", ").Append("MahadaRemark = ").Append(GetQuote(msMahadaRemark)).Append(" WHERE MahadaID = ").Append(mlMahadaID)

            lblnTransStarted = BeginTrans("TCDataSource")
            ' The function has no As clause, so it returns Object. On an exception nothing is
            ' assigned here, and the caller receives Nothing.
            UpdateNTMAHADALeaseDeed = UpdateData(lsSQL.ToString, "TCDataSource")

            CommitTrans(lblnTransStarted, "TCDataSource")

        Catch lex As Exception
            RollBackTrans(lblnTransStarted, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_MAHADALeaseDeed", "UpdateNTMAHADALeaseDeed", lex.Message)
        End Try
    End Function

    ' ***************************************************************
    ' Purpose : 	To insert/update Mahada Lease Deed 
    ' Parameters:	None
    ' Returns :		New MahadaID or records affected by the update
    ' NOTE:A record will be inserted if 
    '      MahadaID is 0 else the existing record will be updated
    ' ***************************************************************
    Public Function Save()

        ' Save returns the new key, or 0 on failure, from the insert path, but whatever UpdateData
        ' gave from the update path. Callers cannot read both results the same way.
        If mlMahadaID > 0 Then
            Save = UpdateNTMAHADALeaseDeed()
        Else
            Save = CreateNTMAHADALeaseDeed()
        End If
    End Function
End Class
