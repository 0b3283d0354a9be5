'********************************************
'Class             :  NTSEAppointment
'Description       :  This class handles all the properties and methods required for handling SE Appointment In Form 4C_2009
'Created Date      :  26 April 2011
'********************************************
Imports System.Text
Imports RALNETEC.DataAccess.ClsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Public Class NTSEAppointment
#Region " Variables "
    ''' <summary>
    ''' Zero means no row has been stored yet. Save updates only when this value is above zero.
    ''' CreateNTSEAppointment overwrites it with the key that AddData returns.
    ''' </summary>
    Private mlSEAppointmentID As Long = 0
    Private mlProposalID As Long = 0
    Private mlSiteEngrID As Long = 0
    ''' <summary>
    ''' Defaults to 2. It is written into the IsSiteAddressMentioned column as a bare number in both
    ''' the INSERT and the UPDATE text.
    ''' </summary>
    Private miIsSiteAddressMentioned As Int32 = 2
    Private msSEAppointmentRemarks As String = ""
    ''' <summary>
    ''' Holds 1 January 1900 until a caller sets a date, and that is the value saved when no date is
    ''' set.
    ''' </summary>
    Private mdSEAppointmentDate As Date = New Date(1900, 1, 1)
#End Region

#Region " Properties"
    Public Property SEAppointmentID() As Long
        Get
            SEAppointmentID = mlSEAppointmentID
        End Get
        Set(ByVal Value As Long)
            mlSEAppointmentID = Value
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

    Public Property SiteEngineerID() As Long
        Get
            SiteEngineerID = mlSiteEngrID
        End Get
        Set(ByVal Value As Long)
            mlSiteEngrID = Value
        End Set
    End Property

    Public Property IsSiteAddressMentioned() As Int32
        Get
            IsSiteAddressMentioned = miIsSiteAddressMentioned
        End Get
        Set(ByVal Value As Int32)
            miIsSiteAddressMentioned = Value
        End Set
    End Property

    Public Property SEAppointmentDate() As Date
        Get
            SEAppointmentDate = mdSEAppointmentDate
        End Get
        Set(ByVal Value As Date)
            mdSEAppointmentDate = Value
        End Set
    End Property

    Public Property SEAppointmentRemarks() As String
        Get
            SEAppointmentRemarks = msSEAppointmentRemarks
        End Get
        Set(ByVal Value As String)
            msSEAppointmentRemarks = Value
        End Set
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' Create new record in the NT_SEAppointLetter table
    ''' </summary>
    ''' <remarks>Added on 26 April 2011</remarks>
    Private Function CreateNTSEAppointment()
        Dim strSQLQuery As New StringBuilder
        Dim tnTransaction As Boolean
        Try
            ' The column list and the VALUES list must stay in the same order. The three numeric
            ' fields are concatenated directly, while the date and remarks pass through GetQuote.
            ' For ProposalID 42, site engineer 5 and the default flag 2, the values part begins
            ' "VALUES (42, 5, 2, ".
            strSQLQuery.Append("INSERT INTO NT_SEAppointLetter").Append("(ProposalID, SEID,").Append("IsSiteAddressMentioned, SEAppointmentDate,").Append("SEAppointmentRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(mlSiteEngrID & ", ").Append(miIsSiteAddressMentioned & ", ").Append(GetQuote(mdSEAppointmentDate, False) & ", ").Append(GetQuote(msSEAppointmentRemarks, False) & ")")


            ' The flag returned here is passed back to CommitTrans or RollBackTrans with the same
            ' data source name. If building the query throws first, the flag is still False when
            ' the Catch block passes it on.
            tnTransaction = BeginTrans("TCDataSource")
            ' The value AddData returns becomes both the object's ID and this function's result,
            ' so a second Save on the same object takes the update path.
            mlSEAppointmentID = AddData(strSQLQuery.ToString, "NT_SEAppointLetter", "TCDataSource")

            CreateNTSEAppointment = mlSEAppointmentID
            CommitTrans(tnTransaction, "TCDataSource")
        Catch ex As Exception
            ' The failure is logged, not rethrown, so callers must check for a result of 0. The ID
            ' is also reset to zero, so the object stays unsaved and the next Save tries an insert
            ' again.
            RollBackTrans(tnTransaction, "TCDataSource")
            CreateNTSEAppointment = 0
            mlSEAppointmentID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTSEAppointment", "CreateNTSEAppointment", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Get the NT_SEAppointLetter data
    ''' </summary>
    ''' <remarks>Created on 26 April 2011
    ''' </remarks>
    Public Function GetNTSEAppointmentByID(ByVal plProposalID As Long, Optional ByVal plSEAppointmentID As Long = 0)
        ' Returns a new object rather than filling the one this method is called on, so the
        ' caller's own instance keeps its values.
        Dim strSQLQuery As New Text.StringBuilder
        Dim dtNTSEAppointment As New DataTable
        Try
            ' Filters only on the proposal and has no ORDER BY. When several rows match and no
            ' appointment ID is given, the row loaded is whichever the database returns first.
            ' Proposal 42 gives "... WHERE ProposalID = 42".
            strSQLQuery.Append("SELECT SEAppointmentID, ProposalID,").Append("SEID, IsSiteAddressMentioned,").Append("SEAppointmentDate, SEAppointmentRemarks").Append(" FROM NT_SEAppointLetter").Append(" WHERE ProposalID = ").Append(plProposalID)
            ' The default ID of 0 means any appointment of the proposal. Any other value narrows
            ' the query, for example 7 appends " AND SEAppointmentID = 7".
            If plSEAppointmentID <> 0 Then
                strSQLQuery.Append(" AND SEAppointmentID = ").Append(plSEAppointmentID)
            End If
            dtNTSEAppointment = GetData(strSQLQuery.ToString, "", Nothing, "TCDataSource").Tables(0)

            Dim yNTSEAppointment As New NTSEAppointment
            ' ProposalID is set even when nothing is found, so saving an empty result inserts a
            ' row tied to that proposal.
            yNTSEAppointment.ProposalID = plProposalID
            ' With no matching row, every other property keeps its default, including an ID of 0
            ' that sends Save to the insert path.
            If dtNTSEAppointment.Rows.Count <> 0 Then
                Call Initialise_NTSEAppointment(yNTSEAppointment, dtNTSEAppointment.Rows(0))
            End If

            GetNTSEAppointmentByID = yNTSEAppointment
        Catch ex As Exception
            ' The error is swallowed. Because the return value was never assigned, the caller
            ' receives Nothing instead of an object.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTSEAppointment", "GetNTSEAppointmentByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Initialise the class NTSEAppointment
    ''' </summary>
    ''' <remarks>Added on 26 April 2011</remarks>
    Private Sub Initialise_NTSEAppointment(ByRef pyNTSEAppointment As NTSEAppointment, ByVal pdtNTSEAppointment As DataRow)
        ' Each column value is converted implicitly to its property's type, and the SEID column
        ' fills SiteEngineerID. A DBNull in any column, or a number outside Int32 for
        ' IsSiteAddressMentioned, throws here. GetNTSEAppointmentByID then catches the exception
        ' and returns Nothing.
        With pyNTSEAppointment
            .SEAppointmentID = pdtNTSEAppointment.Item("SEAppointmentID")
            .ProposalID = pdtNTSEAppointment.Item("ProposalID")
            .SiteEngineerID = pdtNTSEAppointment.Item("SEID")
            .IsSiteAddressMentioned = pdtNTSEAppointment.Item("IsSiteAddressMentioned")
            .SEAppointmentDate = pdtNTSEAppointment.Item("SEAppointmentDate")
            .SEAppointmentRemarks = pdtNTSEAppointment.Item("SEAppointmentRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Update the record in the NT_SEAppointLetter table
    ''' </summary>
    ''' <remarks>Created on 26 April 2011</remarks>
    Private Function UpdateNTSEAppointment()
        Dim strSQLQuery As New StringBuilder
        Dim tnTransaction As Boolean
        Try
            ' Every column, ProposalID included, is rewritten from the current fields. The WHERE
            ' clause matches only on mlSEAppointmentID, so exactly the row with that key changes,
            ' and none changes if no such row exists.
            strSQLQuery.Append("UPDATE NT_SEAppointLetter ").Append("SET ProposalID = ").Append(mlProposalID & ", ") _
                 .Append("SEID = ").Append(mlSiteEngrID & ", ") _
                 .Append("IsSiteAddressMentioned = ").Append(miIsSiteAddressMentioned & ", ") _
                 .Append("SEAppointmentDate = ").Append(GetQuote(mdSEAppointmentDate, False) & ", ") _
                 .Append("SEAppointmentRemarks = ").Append(GetQuote(msSEAppointmentRemarks, False)) _
                 .Append(" WHERE SEAppointmentID = ").Append(mlSEAppointmentID)
            tnTransaction = BeginTrans("TCDataSource")

            ' Returns whatever UpdateData returns. On an exception nothing is assigned, so the
            ' result is Nothing, and unlike the insert path the ID is left as it was.
            UpdateNTSEAppointment = UpdateData(strSQLQuery.ToString, "TCDataSource")

            CommitTrans(tnTransaction, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(tnTransaction, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTSEAppointment", "UpdateNTSEAppointment", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Saved the data into the NTSEAppointment table
    ''' </summary>
    ''' <remarks>Created on 26 April 2011</remarks>
    Public Function Save()
        ' Chooses the path by the ID alone: a value above zero updates that row, while zero or a
        ' negative value inserts a new one. After an insert, Save returns the new ID; after an
        ' update, it returns UpdateData's result.
        If mlSEAppointmentID > 0 Then
            Save = UpdateNTSEAppointment()
        Else
            Save = CreateNTSEAppointment()
        End If
    End Function
#End Region

End Class
