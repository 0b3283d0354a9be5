'********************************************
'Class             :  NTSocietyNOC
'Description       :  This class handles all the properties and methods required for handling noc states in 4B Form
'Created Date      :  06 April 2011
'********************************************
Imports System.Text
Imports RALNETEC.DataAccess.ClsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.DateFunctions
Public Class NTSocietyNOC

#Region " Variables "
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero marks an object with no stored row. Save compares this field against zero to choose
    ''' between insert and update, and a successful insert replaces it with the key from AddData.
    ''' </summary>
    Private mlSocietyNOCID As Long = 0
    ''' <summary>
    ''' All text fields start as empty strings, so an object saved without setting them writes empty
    ''' values through GetQuote rather than leaving the columns out.
    ''' </summary>
    Private msSocietyName As String = ""
    Private msAddressInNOC As String = ""
    Private msAreaInNOC As String = ""
    Private msNOCGivenTo As String = ""
    Private msConditionsInNOC As String = ""
    Private msSocietyNOCRemarks As String = ""
    ''' <summary>
    ''' Defaults to 1 January 1900, and that date is saved into SocietyNOCDate whenever no other
    ''' date has been assigned.
    ''' </summary>
    Private mdSocietyNOCDate As Date = New Date(1900, 1, 1)
#End Region

#Region " Properties"
    Public Property SocietyNOCID() As Long
        Get
            SocietyNOCID = mlSocietyNOCID
        End Get
        Set(ByVal Value As Long)
            mlSocietyNOCID = Value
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

    Public Property SocietyName() As String
        Get
            SocietyName = msSocietyName
        End Get
        Set(ByVal Value As String)
            msSocietyName = Value
        End Set
    End Property

    Public Property AddressInNOC() As String
        Get
            AddressInNOC = msAddressInNOC
        End Get
        Set(ByVal Value As String)
            msAddressInNOC = Value
        End Set
    End Property

    Public Property AreaInNOC() As String
        Get
            AreaInNOC = msAreaInNOC
        End Get
        Set(ByVal Value As String)
            msAreaInNOC = Value
        End Set
    End Property

    Public Property NOCGivenTo() As String
        Get
            NOCGivenTo = msNOCGivenTo
        End Get
        Set(ByVal Value As String)
            msNOCGivenTo = Value
        End Set
    End Property

    Public Property ConditionsInNOC() As String
        Get
            ConditionsInNOC = msConditionsInNOC
        End Get
        Set(ByVal Value As String)
            msConditionsInNOC = Value
        End Set
    End Property

    Public Property SocietyNOCDate() As Date
        Get
            SocietyNOCDate = mdSocietyNOCDate
        End Get
        Set(ByVal Value As Date)
            mdSocietyNOCDate = Value
        End Set
    End Property

    Public Property SocietyNOCRemarks() As String
        Get
            SocietyNOCRemarks = msSocietyNOCRemarks
        End Get
        Set(ByVal Value As String)
            msSocietyNOCRemarks = Value
        End Set
    End Property

#End Region

#Region " Methods "
    Private Function CreateNTSocietyNOC()
        Dim strSQLQuery As New StringBuilder
        Dim tnTransaction As Boolean
        Try
            ' Several property names differ from their columns: SocietyName fills NameOfSociety
            ' and NOCGivenTo fills ToWhomNOCGiven. The column list and VALUES list must keep the
            ' same order. Only ProposalID is appended as a bare number; the seven other values all
            ' pass through GetQuote.
            strSQLQuery.Append("INSERT INTO NT_SocietyNOC").Append("(ProposalID, NameOfSociety,").Append("SocietyNOCDate, AddressInNOC,").Append("AreaInNOC, ToWhomNOCGiven,").Append("ConditionsInNOC, SocietyNOCRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(GetQuote(msSocietyName, False) & ", ").Append(GetQuote(mdSocietyNOCDate, False) & ", ").Append(GetQuote(msAddressInNOC, False) & ", ").Append(GetQuote(msAreaInNOC, False) & ", ").Append(GetQuote(msNOCGivenTo, False) & ", ").Append(GetQuote(msConditionsInNOC, False) & ", ").Append(GetQuote(msSocietyNOCRemarks, False) & ")")

            ' The Boolean from BeginTrans is the handle both CommitTrans and RollBackTrans
            ' receive. If the query building above throws, it stays False when handed to
            ' RollBackTrans.
            tnTransaction = BeginTrans("TCDataSource")
            ' AddData's return value is stored as the object's key and returned, so later calls to
            ' Save on this object update rather than insert.
            mlSocietyNOCID = AddData(strSQLQuery.ToString, "NT_SocietyNOC", "TCDataSource")

            CreateNTSocietyNOC = mlSocietyNOCID
            CommitTrans(tnTransaction, "TCDataSource")
        Catch ex As Exception
            ' Failures are logged and not rethrown; the caller gets 0. The key is reset so the
            ' object remains in the unsaved state and a retry inserts again.
            RollBackTrans(tnTransaction, "TCDataSource")
            CreateNTSocietyNOC = 0
            mlSocietyNOCID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTSocietyNOC", "CreateNTSocietyNOC", ex.Message)
        End Try
    End Function

    Public Function GetNTSocietyNOCByID(ByVal plProposalID As Long, Optional ByVal plSocietyNOCID As Long = 0)
        ' Builds a separate NTSocietyNOC from the database and leaves the instance it was called
        ' on untouched.
        Dim strSQLQuery As New StringBuilder
        Dim dtNTSocietyNOC As New DataTable
        Try
            ' Selection is by proposal only, without an ORDER BY. If a proposal has several NOC
            ' rows and no NOC ID is passed, the first row the database yields is the one loaded.
            ' Proposal 42 gives "... WHERE ProposalID = 42".
            strSQLQuery.Append("SELECT SocietyNOCID, ProposalID,").Append("NameOfSociety, SocietyNOCDate,").Append("AddressInNOC, AreaInNOC,").Append("ToWhomNOCGiven, ConditionsInNOC,").Append("SocietyNOCRemarks").Append(" FROM NT_SocietyNOC").Append(" WHERE ProposalID = ").Append(plProposalID)
            ' A zero NOC ID, the default, leaves the proposal filter alone. A value such as 9 adds
            ' " AND SocietyNOCID = 9".
            If plSocietyNOCID <> 0 Then
                strSQLQuery.Append(" AND SocietyNOCID = ").Append(plSocietyNOCID)
            End If
            dtNTSocietyNOC = GetData(strSQLQuery.ToString, "", Nothing, "TCDataSource").Tables(0)

            Dim yNTSocietyNOC As New NTSocietyNOC
            ' The proposal is copied in before the lookup. An empty result therefore still belongs
            ' to the requested proposal, and saving it inserts a NOC row for that proposal.
            yNTSocietyNOC.ProposalID = plProposalID
            ' When nothing matches, the returned object keeps all its defaults, including a zero
            ' key that makes Save insert.
            If dtNTSocietyNOC.Rows.Count <> 0 Then
                Call Initialise_NTSocietyNOC(yNTSocietyNOC, dtNTSocietyNOC.Rows(0))
            End If

            GetNTSocietyNOCByID = yNTSocietyNOC
        Catch ex As Exception
            ' After a logged error, the return value was never set, so callers get Nothing and
            ' must handle it separately from an empty result.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTSocietyNOC", "GetNTSocietyNOCByID", ex.Message)
        End Try
    End Function

    Private Sub Initialise_NTSocietyNOC(ByRef pyNTSocietyNOC As NTSocietyNOC, ByVal pdtNTSocietyNOC As DataRow)
        ' Column values are assigned to typed properties by implicit conversion, so a DBNull in
        ' any of these columns throws here. GetNTSocietyNOCByID catches that and returns Nothing.
        With pyNTSocietyNOC
            .SocietyNOCID = pdtNTSocietyNOC.Item("SocietyNOCID")
            .ProposalID = pdtNTSocietyNOC.Item("ProposalID")
            .SocietyName = pdtNTSocietyNOC.Item("NameOfSociety")
            .SocietyNOCDate = pdtNTSocietyNOC.Item("SocietyNOCDate")
            .AddressInNOC = pdtNTSocietyNOC.Item("AddressInNOC")
            .AreaInNOC = pdtNTSocietyNOC.Item("AreaInNOC")
            .NOCGivenTo = pdtNTSocietyNOC.Item("ToWhomNOCGiven")
            .ConditionsInNOC = pdtNTSocietyNOC.Item("ConditionsInNOC")
            .SocietyNOCRemarks = pdtNTSocietyNOC.Item("SocietyNOCRemarks")
        End With
    End Sub

    Private Function UpdateNTSocietyNOC()
        Dim strSQLQuery As New StringBuilder
        Dim tnTransaction As Boolean
        Try
            ' All eight data columns are overwritten from the current fields, including
            ' ProposalID. The row is matched by mlSocietyNOCID alone.
            strSQLQuery.Append("UPDATE NT_SocietyNOC ").Append("SET ProposalID = ").Append(mlProposalID & ", ") _
                 .Append("NameOfSociety = ").Append(GetQuote(msSocietyName, False) & ", ") _
                 .Append("SocietyNOCDate = ").Append(GetQuote(mdSocietyNOCDate, False) & ", ") _
                 .Append("AddressInNOC = ").Append(GetQuote(msAddressInNOC, False) & ", ") _
                 .Append("AreaInNOC = ").Append(GetQuote(msAreaInNOC, False) & ", ") _
                 .Append("ToWhomNOCGiven = ").Append(GetQuote(msNOCGivenTo, False) & ", ") _
                 .Append("ConditionsInNOC = ").Append(GetQuote(msConditionsInNOC, False) & ", ") _
                 .Append("SocietyNOCRemarks = ").Append(GetQuote(msSocietyNOCRemarks, False)) _
                 .Append(" WHERE SocietyNOCID  = ").Append(mlSocietyNOCID)
            tnTransaction = BeginTrans("TCDataSource")

            ' The result is whatever UpdateData returns. If an exception occurs, it stays Nothing,
            ' and the key is not reset, unlike the insert path.
            UpdateNTSocietyNOC = UpdateData(strSQLQuery.ToString, "TCDataSource")

            CommitTrans(tnTransaction, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(tnTransaction, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTSocietyNOC", "UpdateNTSocietyNOC", ex.Message)
        End Try
    End Function

    Public Function Save()
        ' A key above zero means the row exists and is updated; zero or a negative key leads to an
        ' insert. After an insert, the new key is returned; after an update, UpdateData's result
        ' is returned.
        If mlSocietyNOCID > 0 Then
            Save = UpdateNTSocietyNOC()
        Else
            Save = CreateNTSocietyNOC()
        End If
    End Function
#End Region

End Class
