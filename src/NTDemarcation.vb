Option Explicit On

Imports RALNETEC.DataAccess

''' <summary>
''' Holds one NT_DemarcationHead row and writes the NT_DemarcationDetails rows tied to it, all
''' through the "TCDataSource" connection name. The head's DemarcationID is the key that every
''' detail insert and update uses. It is set by saving the head, by loading it, or by setting the
''' property directly.
''' </summary>
Public Class NTDemarcation

    ''' <summary>
    ''' Foreign key written by the head insert and update. The head select filters on it and presets
    ''' it on the returned object, so the object keeps it even when no row is found.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero marks an unsaved head: Save inserts until this is positive. The detail insert and
    ''' update read it directly, so the head must be saved or given its ID first. Otherwise detail
    ''' rows are written or matched with DemarcationID 0.
    ''' </summary>
    Private mlDemarcationID As Long = 0
    ''' <summary>
    ''' Stored exactly as the caller sets it. Nothing in this class ties it to the number of detail
    ''' rows.
    ''' </summary>
    Private mlNoOfDemarcations As Long = 0
    Private msDemarcationRemarks As String = ""
    ''' <summary>
    ''' Stays at 1/1/1900 unless set, and that value is then written by both the insert and the
    ''' update.
    ''' </summary>
    Private mdSubmissionDate As Date = #1/1/1900#

#Region " Constructor(s) "
    '-------------------------------------------------------------------
    Public Sub New()
        '-------------------------------------------------------------------
    End Sub
#End Region

#Region " Properties of DemarcationHead "
    '-------------------------------------------------------------------
    Public Property DemarcationID() As Long
        '-------------------------------------------------------------------
        Get
            Return mlDemarcationID
        End Get
        Set(ByVal Value As Long)
            mlDemarcationID = Value
        End Set
    End Property

    '-------------------------------------------------------------------
    Public Property ProposalID() As Long
        '-------------------------------------------------------------------
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    '-------------------------------------------------------------------
    Public Property NoOfDemarcations() As Long
        '-------------------------------------------------------------------
        Get
            Return mlNoOfDemarcations
        End Get
        Set(ByVal Value As Long)
            mlNoOfDemarcations = Value
        End Set
    End Property

    '-------------------------------------------------------------------
    Public Property SubmissionDate() As Date
        '-------------------------------------------------------------------
        Get
            Return mdSubmissionDate
        End Get
        Set(ByVal Value As Date)
            mdSubmissionDate = Value
        End Set
    End Property

    '-------------------------------------------------------------------
    Public Property DemarcationRemarks() As String
        '-------------------------------------------------------------------
        Get
            Return msDemarcationRemarks
        End Get
        Set(ByVal Value As String)
            msDemarcationRemarks = Value
        End Set
    End Property
#End Region

#Region " DemarcationHead Insert Methods "
    '-------------------------------------------------------------------
    Private Function CreateNTDemarcationHead() As Long
        '-------------------------------------------------------------------
        Dim lsSql As New Text.StringBuilder
        ' Starts as False, so RollBackTrans in the Catch always receives a defined flag, even when
        ' BeginTrans itself fails.
        Dim lbTransaction As Boolean
        Try

            ' Literal INSERT without DemarcationID, so the database supplies the key. Date and
            ' remarks go through clsFunctions.GetQuote, and the two numbers are appended as
            ' decimal text.
            lsSql.Append("INSERT INTO NT_DemarcationHead") _
                .Append("(ProposalID, NoofDemarcations, SubmissionDate,") _
                .Append("DemarcationRemarks) ") _
                .Append("VALUES (") _
                .Append(mlProposalID).Append(", ") _
                .Append(mlNoOfDemarcations).Append(", ") _
                .Append(clsFunctions.GetQuote(mdSubmissionDate, False)).Append(", ") _
                .Append(clsFunctions.GetQuote(msDemarcationRemarks, False)).Append(")")

            lbTransaction = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' The new key is kept on the object before the commit. This lets detail rows be added
            ' for it, and makes a second Save update this row instead of inserting a copy.
            mlDemarcationID = clsDataAccessFunctions.AddData(lsSql.ToString _
                        , "NT_DemarcationHead", "TCDataSource")
            CreateNTDemarcationHead = mlDemarcationID
            clsDataAccessFunctions.CommitTrans(lbTransaction, "TCDataSource")

        Catch lex As Exception
            ' Rolls back, returns 0 and clears the ID, so the next Save inserts again and the
            ' detail methods do not use a key that was never committed.
            clsDataAccessFunctions.RollBackTrans(lbTransaction, "TCDataSource")
            CreateNTDemarcationHead = 0
            mlDemarcationID = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDemarcation" _
                    , "CreateNTDemarcationHead", lex.Message)
        End Try
    End Function
#End Region

#Region " DemarcationHead Select Methods "
    '-------------------------------------------------------------------
    Public Function GetNTDemarcationHeadByID(ByVal plProposalID As Long _
            , Optional ByVal plDemarcationID As Long = 0) As Object
        '-------------------------------------------------------------------
        Dim lsSql As New Text.StringBuilder
        Dim lNTDemarcationHead As NTDemarcation
        Dim ldtData As DataTable

        Try
            ' The proposal filter always applies. A non-zero DemarcationID narrows it further, for
            ' example (42, 5) gives WHERE ProposalID = 42 AND DemarcationID = 5.
            lsSql.Append("SELECT DemarcationID, ProposalID,") _
                .Append("NoOfDemarcations, SubmissionDate,") _
                .Append("DemarcationRemarks ") _
                .Append("FROM NT_DemarcationHead ") _
                .Append("WHERE ProposalID = ").Append(plProposalID)

            If Not plDemarcationID = 0 Then
                lsSql.Append(" AND DemarcationID = ").Append(plDemarcationID)
            End If

            ' Only the first table of the returned set is read.
            ldtData = clsDataAccessFunctions _
                    .GetData(lsSql.ToString, "", Nothing, "TCDataSource").Tables(0)

            ' A separate object is returned, and Me is not filled. With no matching row, the
            ' result has only ProposalID set and ID 0, so Save on it inserts.
            lNTDemarcationHead = New NTDemarcation
            lNTDemarcationHead.ProposalID = plProposalID

            ' Only the first matching row is used. Without an ORDER BY, the database decides which
            ' row that is.
            If ldtData.Rows.Count <> 0 Then
                Call Initialise_NTDemarcationHead(lNTDemarcationHead _
                        , ldtData.Rows(0))
            End If

            Return lNTDemarcationHead

        Catch lex As Exception
            ' Errors, including conversion failures in Initialise_NTDemarcationHead, are logged.
            ' The function then returns Nothing as an Object.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates" _
                    , "NTDemarcation", "GetNTDemarcationHeadByID", lex.Message)
        End Try
    End Function
#End Region

#Region " DemarcationHead Initialise Methods "
    '-------------------------------------------------------------------
    Private Sub Initialise_NTDemarcationHead(ByRef pyNTDemarcation As NTDemarcation _
            , ByVal pdtNTDemarcation As DataRow)
        '-------------------------------------------------------------------
        With pyNTDemarcation
            ' Values are converted implicitly from the DataRow's Objects. A database null that
            ' cannot convert throws, and the exception ends up in the caller's Catch.
            .DemarcationID = pdtNTDemarcation("DemarcationID")
            .ProposalID = pdtNTDemarcation("ProposalID")
            .SubmissionDate = pdtNTDemarcation("SubmissionDate")
            .NoOfDemarcations = pdtNTDemarcation("NoOfDemarcations")
            .DemarcationRemarks = pdtNTDemarcation("DemarcationRemarks")
        End With
    End Sub
#End Region

#Region " DemarcationHead Update Methods "
    '-------------------------------------------------------------------
    Private Function UpdateNTDemarcationHead()
        '-------------------------------------------------------------------
        Dim lsSql As New Text.StringBuilder
        Dim lbTransaction As Boolean

        Try
            ' Rewrites all four columns for the row with the current DemarcationID. The numbers
            ' are appended with Append rather than &, which gives the same decimal text.
            lsSql.Append("UPDATE NT_DemarcationHead ") _
                .Append("SET ProposalID = ").Append(mlProposalID).Append(", ") _
                .Append("SubmissionDate = ").Append(clsFunctions.GetQuote(mdSubmissionDate, False)).Append(", ") _
                .Append("NoOfDemarcations = ").Append(mlNoOfDemarcations).Append(", ") _
                .Append("DemarcationRemarks = ").Append(clsFunctions.GetQuote(msDemarcationRemarks, False)) _
                .Append(" WHERE DemarcationID = ").Append(mlDemarcationID)

            lbTransaction = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' With no declared type, this returns UpdateData's result as an Object, or Nothing
            ' after a logged error.
            UpdateNTDemarcationHead = clsDataAccessFunctions.UpdateData(lsSql.ToString _
                    , "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransaction, "TCDataSource")
        Catch lex As Exception
            ' Rolls back and logs the error while keeping the ID, so the next Save retries the
            ' update.
            clsDataAccessFunctions.RollBackTrans(lbTransaction, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates" _
                    , "NTDemarcation", "UpdateNTDemarcationHead", lex.Message)
        End Try
    End Function
#End Region

#Region " DemarcationHead Save Method "
    '-------------------------------------------------------------------
    Public Function Save()
        '-------------------------------------------------------------------
        If Me.mlDemarcationID > 0 Then
            ' Update Method shall be called if the object is already populated
            Return UpdateNTDemarcationHead()
        Else
            ' Insert Method shall be called if the object is empty
            Return CreateNTDemarcationHead()
        End If
    End Function
#End Region

#Region " DemarcationDetails Insert Methods "
    '-------------------------------------------------------------------
    Public Function CreateNTDemarcationDetails(ByVal MeasurementRegNo As String _
            , ByVal MeasurementDate As Date)
        '-------------------------------------------------------------------
        Dim lsSql As New Text.StringBuilder
        Dim lbTransaction As Boolean
        Try
            ' The parent key comes from the field, not from a parameter. Every detail row inserted
            ' through this instance is therefore tied to its current head.
            lsSql.Append("INSERT INTO NT_DemarcationDetails") _
                .Append("(DemarcationID, MeasurementRegNo, MeasurementDate) ") _
                .Append("VALUES (") _
                .Append(mlDemarcationID).Append(", ") _
                .Append(clsFunctions.GetQuote(MeasurementRegNo, False)).Append(", ") _
                .Append(clsFunctions.GetQuote(MeasurementDate, False)).Append(")")

            lbTransaction = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' Returns AddData's result as an Object, or 0 when the insert fails. Unlike the head
            ' insert, nothing on the object changes here.
            CreateNTDemarcationDetails = clsDataAccessFunctions.AddData(lsSql.ToString _
                        , "NT_DemarcationDetails", "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransaction, "TCDataSource")

        Catch lex As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransaction, "TCDataSource")
            CreateNTDemarcationDetails = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDemarcation" _
                    , "CreateNTDemarcationDetails", lex.Message)
        End Try
    End Function
#End Region

#Region " DemarcationDetails Select Methods "
    '-------------------------------------------------------------------
    Public Function GetNTDemarcationDetailsByID(ByVal plDemarcationID As Long) As DataTable
        '-------------------------------------------------------------------
        Dim lsSql As New Text.StringBuilder
        Dim ldtData As DataTable

        Try
            ' Returns every detail row of one demarcation, unsorted. The ID is a parameter here,
            ' so it need not match the instance's own DemarcationID.
            lsSql.Append("SELECT DemarcationID, MeasurementRegNo, MeasurementDate ") _
                .Append("FROM NT_DemarcationDetails ") _
                .Append("WHERE DemarcationID = ").Append(plDemarcationID)

            ldtData = clsDataAccessFunctions _
                    .GetData(lsSql.ToString, "", Nothing, "TCDataSource").Tables(0)

            ' The table is empty when there are no rows. After a logged error the function ends
            ' without a Return and gives Nothing.
            Return ldtData

        Catch lex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates" _
                    , "NTDemarcation", "GetNTDemarcationDetailsByID", lex.Message)
        End Try
    End Function
#End Region

#Region " DemarcationDetails Update Methods "
    '-------------------------------------------------------------------
    Public Function UpdateNTDemarcationDetails(ByVal MeasurementRegNo As String _
            , ByVal MeasurementDate As Date)
        '-------------------------------------------------------------------
        Dim lsSql As New Text.StringBuilder
        Dim lbTransaction As Boolean

        Try
            ' The row is found by DemarcationID plus the same MeasurementRegNo that is being set,
            ' so in practice only MeasurementDate can change. A registration number that matches
            ' no row leaves the table unchanged.
            lsSql.Append("UPDATE NT_DemarcationDetails ") _
                .Append("SET MeasurementRegNo = ").Append(clsFunctions.GetQuote(MeasurementRegNo, False)).Append(", ") _
                .Append("MeasurementDate = ").Append(clsFunctions.GetQuote(MeasurementDate, False)) _
                .Append(" WHERE DemarcationID = ").Append(mlDemarcationID) _
                .Append(" AND MeasurementRegNo = ").Append(clsFunctions.GetQuote(MeasurementRegNo, False))

            lbTransaction = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' The count or result from UpdateData is not kept, and the function's own return value
            ' is never assigned, so callers receive Nothing.
            clsDataAccessFunctions.UpdateData(lsSql.ToString _
                    , "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransaction, "TCDataSource")
        Catch lex As Exception
            ' Rolls back and logs the error. The exception is not passed on to the caller.
            clsDataAccessFunctions.RollBackTrans(lbTransaction, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates" _
                    , "NTDemarcation", "UpdateNTDemarcationDetails", lex.Message)
        End Try
    End Function
#End Region


    End Class
