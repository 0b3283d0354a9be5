Option Explicit On

Imports RALNETEC.DataAccess

''' <summary>
''' Holds one NT_CharityRegistration row in memory and moves it to and from the "TCDataSource"
''' connection. Callers set the properties and call Save. Any instance can call
''' GetNTCharityRegistrationByID to get a separate, filled instance back.
''' </summary>
Public Class NTCharityRegistration

    ''' <summary>
    ''' Foreign key written by every insert and update. The select filters on it, so a loaded object
    ''' keeps the value it was queried with even when no row matches.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero marks a row that has not been stored yet: Save inserts while this is 0 or negative and
    ''' updates once it is positive. CreateNTCharityRegistration fills it from the new row's key and
    ''' puts it back to 0 when the insert fails.
    ''' </summary>
    Private mlCharityRegistrationID As Long = 0
    Private msTrustRegistrationNo As String = ""
    Private msRegisteredUnder As String = ""
    Private msCharityRegistrationRemarks As String = ""
    ''' <summary>
    ''' The Byte flags are appended to the SQL as plain decimal numbers, so a value of 1 becomes the
    ''' literal 1 in the statement. Any Byte from 0 to 255 is accepted without a check.
    ''' </summary>
    Private mbExtraFSIDemand As Byte = 0
    ''' <summary>
    ''' The registration date field below keeps its 1/1/1900 default unless a caller sets it, and
    ''' that default is then written by an insert or update.
    ''' </summary>
    Private mbNOCAttached As Byte = 0
    '' Begin TrackingID# 020626-07
    Private mbAimsObjectAttached As Byte = 0
    '' End TrackingID# 020626-07
    Private mdCharityRegistrationDate As Date = #1/1/1900#

#Region " Constructor(s) "
    '-------------------------------------------------------------------
    Public Sub New()
        '-------------------------------------------------------------------
    End Sub
#End Region

#Region " Properties of CharityRegistration "
    '-------------------------------------------------------------------
    Public Property CharityRegistrationID() As Long
        '-------------------------------------------------------------------
        Get
            Return mlCharityRegistrationID
        End Get
        Set(ByVal Value As Long)
            mlCharityRegistrationID = Value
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
    Public Property TrustRegistrationNo() As String
        '-------------------------------------------------------------------
        Get
            Return msTrustRegistrationNo
        End Get
        Set(ByVal Value As String)
            msTrustRegistrationNo = Value
        End Set
    End Property

    '-------------------------------------------------------------------
    Public Property RegisteredUnder() As String
        '-------------------------------------------------------------------
        Get
            Return msRegisteredUnder
        End Get
        Set(ByVal Value As String)
            msRegisteredUnder = Value
        End Set
    End Property

    '-------------------------------------------------------------------
    Public Property CharityRegistrationDate() As Date
        '-------------------------------------------------------------------
        Get
            Return mdCharityRegistrationDate
        End Get
        Set(ByVal Value As Date)
            mdCharityRegistrationDate = Value
        End Set
    End Property

    '-------------------------------------------------------------------
    Public Property ExtraFSIDemand() As Byte
        '-------------------------------------------------------------------
        Get
            Return mbExtraFSIDemand
        End Get
        Set(ByVal Value As Byte)
            mbExtraFSIDemand = Value
        End Set
    End Property

    '-------------------------------------------------------------------
    Public Property NOCAttached() As Byte
        '-------------------------------------------------------------------
        Get
            Return mbNOCAttached
        End Get
        Set(ByVal Value As Byte)
            mbNOCAttached = Value
        End Set
    End Property

    '-------------------------------------------------------------------
    Public Property AimsObjectAttached() As Byte
        '-------------------------------------------------------------------
        '' Begin TrackingID# 020626-07
        Get
            Return mbAimsObjectAttached
        End Get
        Set(ByVal Value As Byte)
            mbAimsObjectAttached = Value
        End Set
        '' End TrackingID# 020626-07
        '-------------------------------------------------------------------
    End Property

    '-------------------------------------------------------------------
    Public Property CharityRegistrationRemarks() As String
        '-------------------------------------------------------------------
        Get
            Return msCharityRegistrationRemarks
        End Get
        Set(ByVal Value As String)
            msCharityRegistrationRemarks = Value
        End Set
    End Property
#End Region

#Region " CharityRegistration Insert Methods "
    '-------------------------------------------------------------------
    Private Function CreateNTCharityRegistration() As Long
        '-------------------------------------------------------------------
        Dim lsSql As New Text.StringBuilder
        ' Starts as False, so the Catch can always hand it to RollBackTrans, even when the failure
        ' happens before or inside BeginTrans.
        Dim lbTransaction As Boolean
        Try

            ' Builds one literal INSERT. Text and date values go through clsFunctions.GetQuote,
            ' and numbers are appended as they are. CharityRegID is left out, so the database
            ' supplies the key. Example with ProposalID 42 and flags 1, 0, 0: VALUES (42, quoted
            ' number, quoted date, quoted text, 1, 0, 0, quoted remarks).
            lsSql.Append("INSERT INTO NT_CharityRegistration") _
                .Append("(ProposalID, TrustRegNo, RegDate,") _
                .Append("RegUnder, ExtraFSIDemand, NOCAttached,") _
                .Append("AimsObjectAttached, CharityRegRemarks) ") _
                .Append("VALUES (") _
                .Append(mlProposalID).Append(", ") _
                .Append(clsFunctions.GetQuote(msTrustRegistrationNo, False)).Append(", ") _
                .Append(clsFunctions.GetQuote(mdCharityRegistrationDate, False)).Append(", ") _
                .Append(clsFunctions.GetQuote(msRegisteredUnder, False)).Append(", ") _
                .Append(mbExtraFSIDemand).Append(", ") _
                .Append(mbNOCAttached).Append(", ") _
                .Append(mbAimsObjectAttached).Append(", ") _
                .Append(clsFunctions.GetQuote(msCharityRegistrationRemarks, False)).Append(")")

            ' The flag returned here is what CommitTrans and RollBackTrans are given for the same
            ' "TCDataSource" name.
            lbTransaction = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' The key returned by AddData is kept on the object before the commit. This is why a
            ' later Save on the same instance updates this row instead of inserting it again.
            mlCharityRegistrationID = clsDataAccessFunctions.AddData(lsSql.ToString _
                        , "NT_CharityRegistration", "TCDataSource")
            CreateNTCharityRegistration = mlCharityRegistrationID
            ' If the commit throws, the Catch below still clears the ID that was just stored.
            clsDataAccessFunctions.CommitTrans(lbTransaction, "TCDataSource")

        Catch lex As Exception
            ' Failure path: roll back, return 0 and clear the ID so the next Save tries an insert
            ' again. The exception is only logged and is not rethrown.
            clsDataAccessFunctions.RollBackTrans(lbTransaction, "TCDataSource")
            CreateNTCharityRegistration = 0
            mlCharityRegistrationID = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTCharityRegistration" _
                    , "CreateNTCharityRegistration", lex.Message)
        End Try
    End Function
#End Region

#Region " CharityRegistration Select Methods "
    '-------------------------------------------------------------------
    Public Function GetNTCharityRegistrationByID(ByVal plProposalID As Long _
            , Optional ByVal plCharityRegistrationID As Long = 0) As Object
        '-------------------------------------------------------------------
        Dim lsSql As New Text.StringBuilder
        Dim lNTCharityRegistration As NTCharityRegistration
        Dim ldtData As DataTable

        Try
            ' The proposal filter always applies. The registration ID is added as a second filter
            ' only when it is non-zero.
            lsSql.Append("SELECT CharityRegID, ProposalID, TrustRegNo,") _
                .Append("RegDate, RegUnder, ExtraFSIDemand,") _
                .Append("NOCAttached, AimsObjectAttached, CharityRegRemarks ") _
                .Append("FROM NT_CharityRegistration ") _
                .Append("WHERE ProposalID = ").Append(plProposalID)

            ' Example: (42) gives WHERE ProposalID = 42, and (42, 7) adds AND CharityRegID = 7.
            If Not plCharityRegistrationID = 0 Then
                lsSql.Append(" AND CharityRegID = ").Append(plCharityRegistrationID)
            End If

            ' Only the first table of the returned set is read.
            ldtData = clsDataAccessFunctions _
                    .GetData(lsSql.ToString, "", Nothing, "TCDataSource").Tables(0)

            ' A new object is built and returned rather than filling Me, so the instance used to
            ' make the call is left unchanged.
            lNTCharityRegistration = New NTCharityRegistration
            ' Set in advance so that when no row matches, the result still carries the proposal
            ' while its ID stays 0. Calling Save on that object then inserts a new row.
            lNTCharityRegistration.ProposalID = plProposalID

            ' When several rows match, only the first is used. The query has no ORDER BY, so the
            ' database decides which row comes first.
            If ldtData.Rows.Count <> 0 Then
                Call Initialise_NTCharityRegistration(lNTCharityRegistration _
                        , ldtData.Rows(0))
            End If

            ' The declared type is Object, so callers must cast the result to
            ' NTCharityRegistration to reach its properties.
            Return lNTCharityRegistration

        Catch lex As Exception
            ' Any error is logged, including a failed column conversion in
            ' Initialise_NTCharityRegistration. The function then ends without a Return, so the
            ' caller receives Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates" _
                    , "NTCharityRegistration", "GetNTCharityRegistrationByID", lex.Message)
        End Try
    End Function
#End Region

#Region " CharityRegistration Initialise Methods "
    '-------------------------------------------------------------------
    Private Sub Initialise_NTCharityRegistration(ByRef pyNTCharityRegistration As NTCharityRegistration _
            , ByVal pdtNTCharityRegistration As DataRow)
        '-------------------------------------------------------------------
        With pyNTCharityRegistration
            ' Each DataRow value is an Object converted implicitly to the property's type. A
            ' column holding a database null that cannot convert throws here, and the exception
            ' reaches the Catch in GetNTCharityRegistrationByID.
            .CharityRegistrationID = pdtNTCharityRegistration("CharityRegID")
            .ProposalID = pdtNTCharityRegistration("ProposalID")
            .TrustRegistrationNo = pdtNTCharityRegistration("TrustRegNo")
            .CharityRegistrationDate = pdtNTCharityRegistration("RegDate")
            .RegisteredUnder = pdtNTCharityRegistration("RegUnder")
            .ExtraFSIDemand = pdtNTCharityRegistration("ExtraFSIDemand")
            .NOCAttached = pdtNTCharityRegistration("NOCAttached")
            '' Begin TrackingID# 020626-07
            .AimsObjectAttached = pdtNTCharityRegistration("AimsObjectAttached")
            '' End TrackingID# 020626-07
            .CharityRegistrationRemarks = pdtNTCharityRegistration("CharityRegRemarks")
        End With
    End Sub
#End Region

#Region " CharityRegistration Update Methods "
    '-------------------------------------------------------------------
    Private Function UpdateNTCharityRegistration()
        '-------------------------------------------------------------------
        Dim lsSql As New Text.StringBuilder
        Dim lbTransaction As Boolean

        Try
            ' Rewrites every column, ProposalID included, from the current fields. The WHERE
            ' matches only CharityRegID. The & operator turns each number into text before it is
            ' appended, so a Byte of 1 becomes "1, ".
            lsSql.Append("UPDATE NT_CharityRegistration ") _
                .Append("SET ProposalID = ").Append(mlProposalID & ", ") _
                .Append("TrustRegNo = ").Append(clsFunctions.GetQuote(msTrustRegistrationNo, False) & ", ") _
                .Append("RegDate = ").Append(clsFunctions.GetQuote(mdCharityRegistrationDate, False) & ", ") _
                .Append("RegUnder = ").Append(clsFunctions.GetQuote(msRegisteredUnder, False) & ", ") _
                .Append("ExtraFSIDemand = ").Append(mbExtraFSIDemand & ", ") _
                .Append("NOCAttached = ").Append(mbNOCAttached & ", ") _
                .Append("AimsObjectAttached = ").Append(mbAimsObjectAttached & ", ") _
                .Append("CharityRegRemarks = ").Append(clsFunctions.GetQuote(msCharityRegistrationRemarks, False)) _
                .Append(" WHERE CharityRegID  = ").Append(mlCharityRegistrationID)

            ' Same connection name and begin/commit/rollback sequence as the insert.
            lbTransaction = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' The function has no declared type, so it returns whatever UpdateData yields, as an
            ' Object. After an exception nothing is assigned, and the caller gets Nothing.
            UpdateNTCharityRegistration = clsDataAccessFunctions.UpdateData(lsSql.ToString _
                    , "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransaction, "TCDataSource")
        Catch lex As Exception
            ' Rolls back and logs the error. Unlike the insert path, the ID is kept, so the next
            ' Save attempts the update again.
            clsDataAccessFunctions.RollBackTrans(lbTransaction, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates" _
                    , "NTCharityRegistration", "UpdateNTCharityRegistration", lex.Message)
        End Try
    End Function
#End Region

#Region " CharityRegistration Save Method "
    '-------------------------------------------------------------------
    Public Function Save()
        '-------------------------------------------------------------------
        If Me.mlCharityRegistrationID > 0 Then
            ' Update Method shall be called if the object is already populated
            Return UpdateNTCharityRegistration()
        Else
            ' Insert Method shall be called if the object is empty
            Return CreateNTCharityRegistration()
        End If
    End Function
#End Region
End Class
