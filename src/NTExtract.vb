Option Explicit On

Imports System.Text
Imports RALNETEC.DataAccess

''' <summary>
''' Holds the values of one NT_ExtractHead row in its four fields and issues SQL against the
''' "TCDataSource" source for that head and four child tables: details, ownership, attorney groups
''' and attorneys. Child inserts and updates take their ExtractID from this instance, so the head
''' must be saved or loaded first. Every write runs in its own BeginTrans/CommitTrans pair, and each
''' method logs failures through clsFunctions.ErrorLog instead of rethrowing them.
''' </summary>
Public Class NTExtract

    ''' <summary>
    ''' Proposal key written into the head row; GetNTExtractHeadByID uses the same column as its
    ''' main filter.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero means the head has not been stored yet. Save tests this value to choose between insert
    ''' and update, CreateNTExtractHead fills it from AddData, and every child insert and update
    ''' writes or filters on it.
    ''' </summary>
    Private mlExtractID As Long = 0
    ''' <summary>
    ''' Written to the UtaraCount column exactly as set; nothing in the class compares it with the
    ''' number of detail rows.
    ''' </summary>
    Private mbUtaraCount As Integer = 0
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so the head insert and update always have a
    ''' string to hand to GetQuote.
    ''' </summary>
    Private msExtractRemarks As String = ""

    ''' <summary>
    ''' Setting this to a positive key before calling Save makes Save update the row with that key
    ''' instead of inserting a new one.
    ''' </summary>
    Public Property ExtractID() As Long
        Get
            Return mlExtractID
        End Get
        Set(ByVal Value As Long)
            mlExtractID = Value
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

    Public Property UtaraCount() As Integer
        Get
            Return mbUtaraCount
        End Get
        Set(ByVal Value As Integer)
            mbUtaraCount = Value
        End Set
    End Property

    Public Property ExtractRemarks() As String
        Get
            Return msExtractRemarks
        End Get
        Set(ByVal Value As String)
            msExtractRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Inserts a head row from the current fields. ExtractID is not in the column list, so the new
    ''' key is taken from AddData's return value and stored in mlExtractID. Returns that ID, or 0
    ''' after a logged failure.
    ''' </summary>
    Private Function CreateNTExtractHead()
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean
        Dim lyResult As Object
        Try
            'ExtractID, ProposalID, UtaraCount, ExtractRemarks
            lsSQL.Append("INSERT INTO NT_ExtractHead") _
                                .Append("(ProposalID, UtaraCount, ExtractRemarks) ") _
                        .Append("VALUES (").Append(mlProposalID & ", ") _
                        .Append(mbUtaraCount & ", ") _
                        .Append(clsFunctions.GetQuote(msExtractRemarks, False) & ")")

            ' The flag returned by BeginTrans is passed to both CommitTrans and RollBackTrans. If
            ' the exception happens while the SQL is being built, the flag is still False when
            ' rollback is called.
            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' AddData's return becomes this object's ExtractID at once, so detail, ownership and
            ' attorney methods called afterwards on the same object attach to the new head.
            mlExtractID = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_ExtractHead", "TCDataSource")
            lyResult = mlExtractID
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")

        Catch lexErr As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            ' Both the result and mlExtractID are reset to 0, so a failed insert leaves the object
            ' looking unsaved and the next Save tries the insert again.
            lyResult = 0
            mlExtractID = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "CreateNTExtractHead", lexErr.Message)
        End Try

        Return lyResult
    End Function

    ''' <summary>
    ''' Builds a new NTExtract for the proposal and fills it from the first matching head row; the
    ''' object this method is called on is not changed. If no row matches, the result has ProposalID
    ''' set and ExtractID 0, so calling Save on it inserts a new head. On an exception the error is
    ''' logged and the function returns Nothing, because its result is assigned only on the success
    ''' path.
    ''' </summary>
    Public Function GetNTExtractHeadByID(ByVal plProposalID As Long, Optional ByVal plExtractID As Long = 0)
        Dim lSQLStr As New System.Text.StringBuilder
        Dim lobjNTExtractHeadTable As DataTable
        Dim lobjNTExtractHead As NTExtract

        Try
            lSQLStr.Append("SELECT ExtractID, ProposalID,") _
                    .Append("UtaraCount, ExtractRemarks ") _
                    .Append("FROM NT_ExtractHead") _
                        .Append(" WHERE ProposalID = " & plProposalID)

            ' A non-zero ExtractID narrows the query to one head, for example "WHERE ProposalID =
            ' 3 AND ExtractID = 5". With 0, every head of the proposal qualifies.
            If Not plExtractID = 0 Then lSQLStr.Append(" AND ExtractID = ").Append(plExtractID)

            ' Only the first table of GetData's result is read.
            lobjNTExtractHeadTable = clsDataAccessFunctions.GetData(lSQLStr.ToString, "", Nothing, "TCDataSource").Tables(0)

            lobjNTExtractHead = New NTExtract
            ' ProposalID is set before the row check, so the object carries the proposal even when
            ' no head exists yet.
            lobjNTExtractHead.ProposalID = plProposalID

            ' When several heads share the proposal and no ExtractID was given, only Rows(0) is
            ' used, and which row that is depends on the order the query returns.
            If lobjNTExtractHeadTable.Rows.Count <> 0 Then
                Initialise_NTExtractHead(lobjNTExtractHead, lobjNTExtractHeadTable.Rows(0))
            End If
            GetNTExtractHeadByID = lobjNTExtractHead
        Catch lexErr As Exception

            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "GetNTExtractHeadByID", lexErr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the four columns into the given object through its properties. A NULL in any column
    ''' makes CLng, CInt or CStr throw, and the caller's Catch logs the error.
    ''' </summary>
    Private Sub Initialise_NTExtractHead(ByRef pyNTExtract As NTExtract, ByVal pdtNTExtract As DataRow)
        'ExtractID, ProposalID, UtaraCount, ExtractRemarks
        With pyNTExtract
            .ExtractID = CLng(pdtNTExtract("ExtractID"))
            .ProposalID = CLng(pdtNTExtract("ProposalID"))
            .UtaraCount = CInt(pdtNTExtract("UtaraCount"))
            .ExtractRemarks = CStr(pdtNTExtract("ExtractRemarks"))
        End With
    End Sub

    ''' <summary>
    ''' Rewrites ProposalID, UtaraCount and ExtractRemarks of the head whose ExtractID equals
    ''' mlExtractID, and returns whatever UpdateData returns. After a logged failure the result is
    ''' Nothing, since the Catch does not set lyResult.
    ''' </summary>
    Private Function UpdateNTExtractHead()
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean
        Dim lyResult As Object

        Try
            lsSQL.Append("UPDATE NT_ExtractHead ") _
                       .Append("SET ProposalID = ").Append(mlProposalID & ", ") _
                       .Append("UtaraCount = ").Append(mbUtaraCount & ", ") _
                       .Append("ExtractRemarks = ").Append(clsFunctions.GetQuote(msExtractRemarks, False)) _
                    .Append(" WHERE ExtractID = " & mlExtractID)

            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lyResult = clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")
        Catch lexErr As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "UpdateNTExtractHead", lexErr.Message)
        End Try
        Return lyResult
    End Function

    ''' <summary>
    ''' Chooses the write by the key. With ExtractID 0 (a new head, or one GetNTExtractHeadByID did
    ''' not find) it inserts and stores the new ID. With ExtractID 12 it updates the row with key
    ''' 12. Negative keys also take the insert path, because the test is &gt; 0.
    ''' </summary>
    Public Function Save()
        If mlExtractID > 0 Then
            Return UpdateNTExtractHead()
        Else
            Return CreateNTExtractHead()
        End If
    End Function

    ''' <summary>
    ''' Inserts one detail row linked to this head through mlExtractID. ProposalID comes from the
    ''' argument and is not compared with the head's own ProposalID. Strings and UtaraDate go
    ''' through GetQuote, while the counts, UtaraArea and the BIChecked byte are appended as plain
    ''' values. Returns AddData's result, or 0 after a logged failure.
    ''' </summary>
    Public Function CreateNTExtractDetails(ByVal ProposalID As Long, ByVal UtaraNo As Integer, ByVal SurveyNo As String, ByVal HissaNo As String, ByVal UtaraDate As Date, ByVal PossesionCategory As String, ByVal OwnerCount As Integer, ByVal UtaraArea As Double, ByVal AreaDivision As String, ByVal PAHCount As Integer, ByVal PAHGroupCount As Integer, ByVal BIChecked As Byte)
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean
        Dim lyResult As Object
        Try
            'ExtractID, ProposalID
            'UtaraNo, SurveyNo
            'HissaNo, UtaraDate
            'PossesionCategory, OwnerCount
            'UtaraArea, AreaDivision
            'PAHCount, PAHGroupCount
            'BIChecked
            lsSQL.Append("INSERT INTO NT_ExtractDetails") _
                                .Append("(ExtractID, ProposalID,") _
                                .Append("UtaraNo, SurveyNo,") _
                                .Append("HissaNo, UtaraDate,") _
                                .Append("PossesionCategory, OwnerCount,") _
                                .Append("UtaraArea, AreaDivision,") _
                                .Append("PAHCount, PAHGroupCount,") _
                                .Append("BIChecked) ") _
                        .Append("VALUES(").Append(mlExtractID & ", ") _
                                .Append(ProposalID & ", ") _
                                .Append(UtaraNo & ", ") _
                                .Append(clsFunctions.GetQuote(SurveyNo, False) & ", ") _
                                .Append(clsFunctions.GetQuote(HissaNo, False) & ", ") _
                                .Append(clsFunctions.GetQuote(UtaraDate, False) & ", ") _
                                .Append(clsFunctions.GetQuote(PossesionCategory, False) & ", ") _
                                .Append(OwnerCount & ", ") _
                                .Append(UtaraArea & ", ") _
                                .Append(clsFunctions.GetQuote(AreaDivision, False) & ", ") _
                                .Append(PAHCount & ", ") _
                                .Append(PAHGroupCount & ", ") _
                                .Append(BIChecked & ")")

            ' This insert commits in its own transaction, so the head's earlier commit is not part
            ' of it and is not rolled back with it.
            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lyResult = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_ExtractDetails", "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")

        Catch lexErr As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            lyResult = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "CreateNTExtractDetails", lexErr.Message)
        End Try

        Return lyResult
    End Function

    ''' <summary>
    ''' Returns the detail rows for an ExtractID as the first table of GetData's result, narrowed by
    ''' ProposalID only when a non-zero value is passed. An exception is logged and the function
    ''' returns Nothing.
    ''' </summary>
    Public Function GetNTExtractDetailsByID(ByVal plExtractID As Long, Optional ByVal plProposalID As Long = 0) As DataTable
        Dim lSQLStr As New System.Text.StringBuilder
        Dim lobjNTExtractDetailsTable As DataTable

        Try
            lSQLStr.Append("SELECT ExtractID, ProposalID,") _
                    .Append("UtaraNo, SurveyNo,") _
                    .Append("HissaNo, UtaraDate,") _
                    .Append("PossesionCategory, OwnerCount,") _
                    .Append("UtaraArea, AreaDivision,") _
                    .Append("PAHCount, PAHGroupCount,") _
                    .Append("BIChecked") _
                        .Append(" FROM NT_ExtractDetails") _
                        .Append(" WHERE ExtractID = ").Append(plExtractID)

            ' Zero acts as "any proposal", so a ProposalID of 0 cannot itself be used as a filter.
            If Not plProposalID = 0 Then lSQLStr.Append(" AND ProposalID = ").Append(plProposalID)

            lobjNTExtractDetailsTable = clsDataAccessFunctions.GetData(lSQLStr.ToString, "", Nothing, "TCDataSource").Tables(0)

            GetNTExtractDetailsByID = lobjNTExtractDetailsTable
        Catch lexErr As Exception

            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "GetNTExtractDetailsByID", lexErr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Finds the detail row by the instance's mlExtractID, the ProposalID argument and UtaraNo,
    ''' then overwrites every other column from the arguments. UtaraNo and ProposalID only select
    ''' the row and are not changed. If no row has that combination, the UPDATE changes nothing.
    ''' </summary>
    Public Function UpdateNTExtractDetails(ByVal ProposalID As Long, ByVal UtaraNo As Integer, ByVal SurveyNo As String, ByVal HissaNo As String, ByVal UtaraDate As Date, ByVal PossesionCategory As String, ByVal OwnerCount As Integer, ByVal UtaraArea As Double, ByVal AreaDivision As String, ByVal PAHCount As Integer, ByVal PAHGroupCount As Integer, ByVal BIChecked As Byte)
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean
        Dim lyResult As Object

        Try
            ' The WHERE uses mlExtractID rather than a parameter, so this object must hold the
            ' intended head, either after Save or after loading, before the call.
            lsSQL.Append("UPDATE NT_ExtractDetails ") _
                       .Append("SET SurveyNo = ").Append(clsFunctions.GetQuote(SurveyNo, False) & ", ") _
                       .Append("HissaNo = ").Append(clsFunctions.GetQuote(HissaNo, False) & ", ") _
                       .Append("UtaraDate = ").Append(clsFunctions.GetQuote(UtaraDate, False) & ", ") _
                       .Append("PossesionCategory = ").Append(clsFunctions.GetQuote(PossesionCategory, False) & ", ") _
                       .Append("OwnerCount = ").Append(OwnerCount & ", ") _
                       .Append("UtaraArea = ").Append(UtaraArea & ", ") _
                       .Append("AreaDivision = ").Append(clsFunctions.GetQuote(AreaDivision, False) & ", ") _
                       .Append("PAHCount = ").Append(PAHCount & ", ") _
                       .Append("PAHGroupCount = ").Append(PAHGroupCount & ", ") _
                       .Append("BIChecked = ").Append(BIChecked) _
                    .Append(" WHERE ExtractID = ").Append(mlExtractID) _
                    .Append(" AND ProposalID = ").Append(ProposalID) _
                    .Append(" AND UtaraNo = ").Append(UtaraNo)

            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")
        Catch lexErr As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "UpdateNTExtractDetails", lexErr.Message)
        End Try
        Return lyResult
    End Function
    ''' <summary>
    ''' Inserts one owner row under the current head. OwnerName, OwnerGroupNo, OwnerGroupStatus and
    ''' Encumbrances go through GetQuote, while IsProposer, IndivisualArea and BIChecked are
    ''' appended as plain values. Returns AddData's result, or 0 after a logged failure.
    ''' </summary>
    Public Function CreateNTExtractOwnershipDetails(ByVal ProposalID As Long, ByVal OwnerName As String, ByVal IsProposer As Byte, ByVal IndivisualArea As Double, ByVal OwnerGroupNo As String, ByVal OwnerGroupStatus As String, ByVal Encumbrances As String, ByVal BIChecked As Byte)
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean
        Dim lyResult As Object
        Try
            'ExtractID, ProposalID
            'OwnerName, IsProposer
            'IndivisualArea, OwnerGroupNo
            'OwnerGroupStatus,Encumbrances
            'BIChecked
            lsSQL.Append("INSERT INTO NT_ExtractOwnershipDetails") _
                                .Append("(ExtractID, ProposalID,") _
                                .Append("OwnerName, IsProposer,") _
                                .Append("IndivisualArea, OwnerGroupNo,") _
                                .Append("OwnerGroupStatus,Encumbrances,") _
                                .Append("BIChecked) ") _
                        .Append("VALUES(").Append(mlExtractID & ", ") _
                                .Append(ProposalID & ", ") _
                                .Append(clsFunctions.GetQuote(OwnerName, False) & ", ") _
                                .Append(IsProposer & ", ") _
                                .Append(IndivisualArea & ", ") _
                                .Append(clsFunctions.GetQuote(OwnerGroupNo, False) & ", ") _
                                .Append(clsFunctions.GetQuote(OwnerGroupStatus, False) & ", ") _
                                .Append(clsFunctions.GetQuote(Encumbrances, False) & ", ") _
                                .Append(BIChecked & ")")

            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lyResult = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_ExtractOwnershipDetails", "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")

        Catch lexErr As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            lyResult = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "CreateNTExtractOwnershipDetails", lexErr.Message)
        End Try

        Return lyResult
    End Function
    ''' <summary>
    ''' Returns the owner rows of one extract using the same filter rule as the detail lookup:
    ''' ExtractID always, ProposalID only when non-zero. An exception is logged and yields Nothing.
    ''' </summary>
    Public Function GetNTExtractOwnershipDetailsByID(ByVal plExtractID As Long, Optional ByVal plProposalID As Long = 0) As DataTable
        Dim lSQLStr As New System.Text.StringBuilder
        Dim lobjNTExtractOwnershipDetailsTable As DataTable

        Try
            lSQLStr.Append("SELECT ExtractID, ProposalID,") _
                    .Append("OwnerName, IsProposer,") _
                    .Append("IndivisualArea, OwnerGroupNo,") _
                    .Append("OwnerGroupStatus,Encumbrances,") _
                    .Append("BIChecked") _
                        .Append(" FROM NT_ExtractOwnershipDetails") _
                        .Append(" WHERE ExtractID = ").Append(plExtractID)

            If Not plProposalID = 0 Then lSQLStr.Append(" AND ProposalID = ").Append(plProposalID)

            lobjNTExtractOwnershipDetailsTable = clsDataAccessFunctions.GetData(lSQLStr.ToString, "", Nothing, "TCDataSource").Tables(0)

            GetNTExtractOwnershipDetailsByID = lobjNTExtractOwnershipDetailsTable
        Catch lexErr As Exception

            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "GetNTExtractOwnershipDetailsByID", lexErr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Matches the owner row on ExtractID, ProposalID and OwnerName, and writes the same OwnerName
    ''' back, so this method cannot rename an owner. Passing a different name targets rows that
    ''' already carry that name. All other owner columns are overwritten from the arguments.
    ''' </summary>
    Public Function UpdateNTExtractOwnershipDetails(ByVal ProposalID As Long, ByVal OwnerName As String, ByVal IsProposer As Byte, ByVal IndivisualArea As Double, ByVal OwnerGroupNo As String, ByVal OwnerGroupStatus As String, ByVal Encumbrances As String, ByVal BIChecked As Byte)
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean
        Dim lyResult As Object

        Try
            lsSQL.Append("UPDATE NT_ExtractOwnershipDetails ") _
                       .Append("SET OwnerName = ").Append(clsFunctions.GetQuote(OwnerName, False) & ", ") _
                       .Append("IsProposer = ").Append(IsProposer & ", ") _
                       .Append("IndivisualArea = ").Append(IndivisualArea & ", ") _
                       .Append("OwnerGroupNo = ").Append(clsFunctions.GetQuote(OwnerGroupNo, False) & ", ") _
                       .Append("OwnerGroupStatus = ").Append(clsFunctions.GetQuote(OwnerGroupStatus, False) & ", ") _
                       .Append("Encumbrances = ").Append(clsFunctions.GetQuote(Encumbrances, False) & ", ") _
                       .Append("BIChecked = ").Append(BIChecked) _
                    .Append(" WHERE ExtractID = ").Append(mlExtractID) _
                    .Append(" AND ProposalID = ").Append(ProposalID) _
                    .Append(" AND OwnerName = ").Append(clsFunctions.GetQuote(OwnerName, False))


            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")
        Catch lexErr As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "UpdateNTExtractOwnershipDetails", lexErr.Message)
        End Try
        Return lyResult
    End Function
    ''' <summary>
    ''' Inserts one attorney-group row for the current head. HolderName and GroupNo are quoted
    ''' through GetQuote, and the PAHSigned and BIChecked bytes are appended as plain values.
    ''' Returns AddData's result, or 0 after a logged failure.
    ''' </summary>
    Public Function CreateNTExtractAttornyGroupDetails(ByVal ProposalID As Long, ByVal HolderName As String, ByVal GroupNo As String, ByVal PAHSigned As Byte, ByVal BIChecked As Byte)
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean
        Dim lyResult As Object
        Try
            'ExtractID, ProposalID
            'HolderName, GroupNo
            'PAHSigned, BIChecked

            lsSQL.Append("INSERT INTO NT_ExtractAttornyGroupDetails") _
                                .Append("(ExtractID, ProposalID,") _
                                .Append("HolderName, GroupNo,") _
                                .Append("PAHSigned, BIChecked) ") _
                        .Append("VALUES(").Append(mlExtractID & ", ") _
                                .Append(ProposalID & ", ") _
                                .Append(clsFunctions.GetQuote(HolderName, False) & ", ") _
                                .Append(clsFunctions.GetQuote(GroupNo, False) & ", ") _
                                .Append(PAHSigned & ", ") _
                                .Append(BIChecked & ")")

            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lyResult = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_ExtractAttornyGroupDetails", "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")

        Catch lexErr As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            lyResult = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "CreateNTExtractAttornyGroupDetails", lexErr.Message)
        End Try

        Return lyResult
    End Function
    ''' <summary>
    ''' Returns the attorney-group rows for an ExtractID, narrowed by ProposalID when it is
    ''' non-zero. An exception is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetNTExtractAttornyGroupDetailsByID(ByVal plExtractID As Long, Optional ByVal plProposalID As Long = 0) As DataTable
        Dim lSQLStr As New System.Text.StringBuilder
        Dim lobjNTExtractAttornyGroupDetailsTable As DataTable

        Try
            lSQLStr.Append("SELECT ExtractID, ProposalID,") _
                    .Append("HolderName, GroupNo,") _
                    .Append("PAHSigned, BIChecked ") _
                        .Append("FROM NT_ExtractAttornyGroupDetails") _
                        .Append(" WHERE ExtractID = ").Append(plExtractID)

            If Not plProposalID = 0 Then lSQLStr.Append(" AND ProposalID = ").Append(plProposalID)

            lobjNTExtractAttornyGroupDetailsTable = clsDataAccessFunctions.GetData(lSQLStr.ToString, "", Nothing, "TCDataSource").Tables(0)

            GetNTExtractAttornyGroupDetailsByID = lobjNTExtractAttornyGroupDetailsTable
        Catch lexErr As Exception

            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "GetNTExtractAttornyGroupDetailsByID", lexErr.Message)
        End Try
    End Function


    ''' <summary>
    ''' Finds rows by ExtractID, ProposalID and HolderName, and writes HolderName back unchanged, so
    ''' only GroupNo, PAHSigned and BIChecked take new values. If one holder appears in two groups
    ''' of the same extract and proposal, both rows receive the same new GroupNo.
    ''' </summary>
    Public Function UpdateNTExtractAttornyGroupDetails(ByVal ProposalID As Long, ByVal HolderName As String, ByVal GroupNo As String, ByVal PAHSigned As Byte, ByVal BIChecked As Byte)
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean
        Dim lyResult As Object

        Try
            lsSQL.Append("UPDATE NT_ExtractAttornyGroupDetails ") _
                       .Append("SET HolderName = ").Append(clsFunctions.GetQuote(HolderName, False) & ", ") _
                       .Append("GroupNo = ").Append(clsFunctions.GetQuote(GroupNo, False) & ", ") _
                       .Append("PAHSigned = ").Append(PAHSigned & ", ") _
                       .Append("BIChecked = ").Append(BIChecked) _
                    .Append(" WHERE ExtractID = ").Append(mlExtractID) _
                    .Append(" AND ProposalID = ").Append(ProposalID) _
                    .Append(" AND HolderName = ").Append(clsFunctions.GetQuote(HolderName, False))

            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")
        Catch lexErr As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "UpdateNTExtractAttornyGroupDetails", lexErr.Message)
        End Try
        Return lyResult
    End Function
    ''' <summary>
    ''' Inserts one attorney row pairing HolderName with GivenByName for the current head. Area is
    ''' appended as a number, while the two names and RegNo go through GetQuote. Returns AddData's
    ''' result, or 0 after a logged failure.
    ''' </summary>
    Public Function CreateNTExtractAttornyDetails(ByVal ProposalID As Long, ByVal HolderName As String, ByVal GivenByName As String, ByVal Area As Double, ByVal RegNo As String, ByVal BIChecked As Byte)
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean
        Dim lyResult As Object
        Try
            'ExtractID, ProposalID
            'HolderName,GivenByName
            'Area, RegNo
            'BIChecked
            lsSQL.Append("INSERT INTO NT_ExtractAttornyDetails") _
                                .Append("(ExtractID, ProposalID,") _
                                .Append("HolderName,GivenByName,") _
                                .Append("Area, RegNo,") _
                                .Append("BIChecked) ") _
                        .Append("VALUES(").Append(mlExtractID & ", ") _
                                .Append(ProposalID & ", ") _
                                .Append(clsFunctions.GetQuote(HolderName, False) & ", ") _
                                .Append(clsFunctions.GetQuote(GivenByName, False) & ", ") _
                                .Append(Area & ", ") _
                                .Append(clsFunctions.GetQuote(RegNo, False) & ", ") _
                                .Append(BIChecked & ")")

            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lyResult = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_ExtractAttornyDetails", "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")

        Catch lexErr As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            lyResult = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "CreateNTExtractAttornyDetails", lexErr.Message)
        End Try

        Return lyResult
    End Function
    ''' <summary>
    ''' Returns the attorney rows for an ExtractID, applying the optional ProposalID filter only
    ''' when it is non-zero. An exception is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetNTExtractAttornyDetailsByID(ByVal plExtractID As Long, Optional ByVal plProposalID As Long = 0) As DataTable
        Dim lSQLStr As New System.Text.StringBuilder
        Dim lobjNTExtractAttornyDetailsTable As DataTable

        Try
            lSQLStr.Append("SELECT ExtractID, ProposalID,") _
                    .Append("HolderName,GivenByName,") _
                    .Append("Area, RegNo,") _
                    .Append("BIChecked") _
                        .Append(" FROM NT_ExtractAttornyDetails") _
                        .Append(" WHERE ExtractID = ").Append(plExtractID)

            If Not plProposalID = 0 Then lSQLStr.Append(" AND ProposalID = ").Append(plProposalID)

            lobjNTExtractAttornyDetailsTable = clsDataAccessFunctions.GetData(lSQLStr.ToString, "", Nothing, "TCDataSource").Tables(0)

            GetNTExtractAttornyDetailsByID = lobjNTExtractAttornyDetailsTable
        Catch lexErr As Exception

            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "GetNTExtractAttornyDetailsByID", lexErr.Message)
        End Try
    End Function
    ''' <summary>
    ''' Matches on ExtractID, ProposalID, HolderName and GivenByName, and writes both names back
    ''' unchanged, so only Area, RegNo and BIChecked change. For example, a call for holder A given
    ''' by B under extract 7 updates every row of extract 7 and that proposal with exactly that name
    ''' pair. Rows that differ in either name are left untouched.
    ''' </summary>
    Public Function UpdateNTExtractAttornyDetails(ByVal ProposalID As Long, ByVal HolderName As String, ByVal GivenByName As String, ByVal Area As Double, ByVal RegNo As String, ByVal BIChecked As Byte)
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbTransBegun As Boolean
        Dim lyResult As Object

        Try
            lsSQL.Append("UPDATE NT_ExtractAttornyDetails ") _
                       .Append("SET HolderName = ").Append(clsFunctions.GetQuote(HolderName, False) & ", ") _
                       .Append("GivenByName = ").Append(clsFunctions.GetQuote(GivenByName, False) & ", ") _
                       .Append("Area = ").Append(Area & ", ") _
                       .Append("RegNo = ").Append(clsFunctions.GetQuote(RegNo, False) & ", ") _
                       .Append("BIChecked = ").Append(BIChecked) _
                    .Append(" WHERE ExtractID = ").Append(mlExtractID) _
                    .Append(" AND ProposalID = ").Append(ProposalID) _
                    .Append(" AND HolderName = ").Append(clsFunctions.GetQuote(HolderName, False)) _
                    .Append(" AND GivenByName = ").Append(clsFunctions.GetQuote(GivenByName, False))


            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")
        Catch lexErr As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "UpdateNTExtractAttornyDetails", lexErr.Message)
        End Try
        Return lyResult
    End Function


End Class
