Option Strict Off
Option Explicit On
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports System.Data.SqlClient

''' <summary>
''' Stores the water affidavit record for a proposal in NT_OwnerPAHAffdvtWater on "TCDataSource".
''' GetNTWaterAffidavitByID fills an instance, and Save inserts it or updates it depending on
''' AffidavitID.
''' </summary>
Public Class NTOwnerPAHAffidavitWater
    'To store owner/PAH of subject land for affidavit 
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' This backs the public AffidavitID property. A value of 0 keeps Save on the insert path, and
    ''' a successful insert stores the new key here.
    ''' </summary>
    Private mlWaterAffidavitID As Long = 0
    ''' <summary>
    ''' The text fields start as empty strings rather than Nothing, so a new object passes defined
    ''' text to GetQuote.
    ''' </summary>
    Private msOutwardNo As String = ""
    Private msAffidavitRemarks As String = ""
    ''' <summary>
    ''' This field holds a Date and defaults to 1/1/1900. That value is saved when no date was set.
    ''' </summary>
    Private msAffidavitDate As Date = #1/1/1900#

    Public Property AffidavitID() As Long

        Get
            Return mlWaterAffidavitID
        End Get
        Set(ByVal Value As Long)
            mlWaterAffidavitID = Value
        End Set
    End Property
    Public Property ProposalID() As Long

        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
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
    Public Property AffidavitDate() As Date

        Get
            Return msAffidavitDate
        End Get

        Set(ByVal Value As Date)
            msAffidavitDate = Value
        End Set
    End Property
    Public Property AffidavitRemarks() As String

        Get
            Return msAffidavitRemarks
        End Get
        Set(ByVal Value As String)
            msAffidavitRemarks = Value

        End Set

    End Property

    ' ***************************************************************
    ' Purpose : 	To create NT To Water Affidavit
    ' Parameters:	Objects
    ' Returns :		Affidavit ID 
    ' ***************************************************************
    Private Function CreateNTWaterAffidavit()

        Dim lsSQL As New System.Text.StringBuilder 'Query
        Dim lblnTransStarted As Boolean
        Try
            ' AffidavitID is not listed because AddData supplies it. ProposalID is appended as a
            ' number and the other values go through GetQuote, so proposal 15 gives "VALUES (15,
            ' ...".
            lsSQL.Append("INSERT INTO NT_OwnerPAHAffdvtWater").Append("(ProposalID, OutwardNo,").Append("AffidavitDate, AffidavitRemarks) ").Append("VALUES (").Append(mlProposalID).Append(", ").Append(GetQuote(msOutwardNo)).Append(", ").Append(GetQuote(msAffidavitDate)).Append(", ").Append(GetQuote(msAffidavitRemarks)).Append(")")
            ' The flag from BeginTrans goes to both CommitTrans and RollBackTrans. It is still
            ' False if the statement build throws first.
            lblnTransStarted = BeginTrans("TCDataSource")
            mlWaterAffidavitID = AddData(lsSQL.ToString, "NT_OwnerPAHAffdvtWater", "TCDataSource")

            ' The key is set before the commit, so a commit failure still reaches the catch block
            ' and ends with 0.
            CreateNTWaterAffidavit = mlWaterAffidavitID
            CommitTrans(lblnTransStarted, "TCDataSource")
        Catch lex As Exception
            RollBackTrans(lblnTransStarted, "TCDataSource")
            CreateNTWaterAffidavit = 0
            ' Zeroing the key leaves the object unsaved, so a retry through Save inserts again.
            mlWaterAffidavitID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterAffidavit", "CreateNTWaterAffidavit", lex.Message)
        End Try
    End Function

    ' ***************************************************************
    ' Purpose : 	To get NT Water Affidavit details based on selected key(s) 
    ' Parameters:	Long,Long
    ' Returns :		Object
    ' ***************************************************************
    Public Function GetNTWaterAffidavitByID(ByVal plProposalID As Long, Optional ByVal plWaterAffidavitID As Long = 0) As Object

        Dim lsSQL As New System.Text.StringBuilder 'Query

        Try
            lsSQL.Append("SELECT AffidavitID, ProposalID,").Append("OutwardNo, AffidavitDate,").Append("AffidavitRemarks").Append(" FROM NT_OwnerPAHAffdvtWater").Append(" WHERE ProposalID = ").Append(plProposalID)

            ' Leaving plWaterAffidavitID at 0 selects by proposal only. (15) gives "WHERE
            ' ProposalID = 15", and (15, 4) appends " AND AffidavitID = 4".
            If plWaterAffidavitID <> 0 Then
                lsSQL.Append(" AND AffidavitID = ").Append(plWaterAffidavitID)
            End If

            Dim ldtbWaterAffidavit As DataTable = GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            Dim lobjWaterAffidavit As New NTOwnerPAHAffidavitWater
            lobjWaterAffidavit.ProposalID = plProposalID
            ' Only the first row is copied, and the query has no ORDER BY. With no rows the caller
            ' still gets an object carrying ProposalID and AffidavitID 0.
            If ldtbWaterAffidavit.Rows.Count <> 0 Then
                Initialise_NTWaterAffidavit(lobjWaterAffidavit, ldtbWaterAffidavit.Rows(0))
            End If
            Return lobjWaterAffidavit
        Catch lex As Exception
            ' No return value is set on this path, so the caller receives Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterAffidavit", "GetNTWaterAffidavitByID", lex.Message)
        End Try
    End Function
    ' ***************************************************************
    ' Purpose : 	To Initialise NTWaterAffidavit object with database values
    ' Parameters:	NTWaterAffidavit object
    '              DataRow
    ' Returns :		None 
    ' ***************************************************************
    Private Sub Initialise_NTWaterAffidavit(ByRef pyNTWaterAffidavit As NTOwnerPAHAffidavitWater, ByVal pdtNTWaterAffidavit As DataRow)

        With pyNTWaterAffidavit
            ' Each column value is converted from Object on assignment because Option Strict is
            ' Off. A conversion failure throws into GetNTWaterAffidavitByID's Try.
            .AffidavitID = pdtNTWaterAffidavit("AffidavitID")
            .ProposalID = pdtNTWaterAffidavit("ProposalID")
            .AffidavitDate = pdtNTWaterAffidavit("AffidavitDate")
            .OutwardNo = pdtNTWaterAffidavit("OutwardNo")
            .AffidavitRemarks = pdtNTWaterAffidavit("AffidavitRemarks")
        End With
    End Sub
    ' ***************************************************************
    ' Purpose : 	To update NTWaterAffidavit 
    ' Parameters:	None
    ' Returns :		Records affected by the update
    ' ***************************************************************
    Private Function UpdateNTWaterAffidavit()

        Dim lsSQL As New System.Text.StringBuilder
        Dim lblnTransStarted As Boolean


        Try
            ' ProposalID is rewritten along with the other fields, and the row is chosen by
            ' AffidavitID alone.
            lsSQL.Append("UPDATE NT_OwnerPAHAffdvtWater ").Append("SET ProposalID = ").Append(mlProposalID).Append(", ").Append("OutwardNo = ").Append(GetQuote(msOutwardNo)).Append(", ").Append("AffidavitDate = ").Append(GetQuote(msAffidavitDate)).Append(", ").Append("AffidavitRemarks = ").Append(GetQuote(msAffidavitRemarks)).Append(" WHERE AffidavitID  = ").Append(mlWaterAffidavitID)

            lblnTransStarted = BeginTrans("TCDataSource")
            ' UpdateData's value becomes the untyped result. An exception leaves the result
            ' unassigned, so the caller receives Nothing.
            UpdateNTWaterAffidavit = UpdateData(lsSQL.ToString, "TCDataSource")

            CommitTrans(lblnTransStarted, "TCDataSource")

        Catch lex As Exception
            RollBackTrans(lblnTransStarted, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterAffidavit", "UpdateNTWaterAffidavit", lex.Message)
        End Try
    End Function
    ' ***************************************************************
    ' Purpose : 	To insert/update NTWaterAffidavit 
    ' Parameters:	None
    ' Returns :		New AffidavitID or records affected by the update
    ' NOTE:A record will be inserted if 
    '      AffidavitID is 0 else the existing record will be updated
    ' ***************************************************************
    Public Function Save()

        ' Any key that is not positive, including negative values, takes the insert path, which
        ' returns the new key or 0. The update path returns what UpdateData gave.
        If mlWaterAffidavitID > 0 Then
            Save = UpdateNTWaterAffidavit()
        Else
            Save = CreateNTWaterAffidavit()
        End If
    End Function
End Class
