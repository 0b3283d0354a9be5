Option Explicit On 

Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Public Class NTFerfar
    ''' <summary>
    ''' Every field starts at zero or an empty string, so a new instance has FerfarID 0, and Save
    ''' will insert a new head row rather than update one.
    ''' </summary>
    Dim mlProposalID As Long = 0
    Dim mlFerfarID As Long = 0
    Dim mlNoOfFerfar As Long = 0
    Dim msFerfarRemarks As String = ""

    Public Property FerfarID() As Long
        Get
            Return mlFerfarID
        End Get
        Set(ByVal Value As Long)
            mlFerfarID = Value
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

    Public Property NoOfFerfar() As Long
        Get
            Return mlNoOfFerfar
        End Get
        Set(ByVal Value As Long)
            mlNoOfFerfar = Value
        End Set
    End Property

    Public Property FerfarRemarks() As String
        Get
            Return msFerfarRemarks
        End Get
        Set(ByVal Value As String)
            msFerfarRemarks = Value
        End Set
    End Property

#Region "NT_FerfarHead"

    ''' <summary>
    ''' Inserts one NT_FerfarHead row from the current fields inside a transaction on TCDataSource.
    ''' The ID that AddData returns is stored in mlFerfarID, so a later Save takes the update path
    ''' and CreateNTFerfarDetails links to this head. On any exception the transaction is rolled
    ''' back, the error is logged, and both the result and mlFerfarID are reset to 0, so the next
    ''' Save tries the insert again.
    ''' </summary>
    Private Function CreateNTFerfarHead()
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbBeginTrans As Boolean
        Try
            'Insert data into NT_Ferfar Head
            lsSQL.Append("INSERT INTO NT_FerfarHead").Append("(ProposalID, NoOfFerfar,").Append("FerfarRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(mlNoOfFerfar & ", ").Append(GetQuote(msFerfarRemarks, False) & ")")

            ' The flag returned here is passed to both CommitTrans and RollBackTrans. If an
            ' exception is raised before this line, the flag is still False when RollBackTrans
            ' runs.
            lbBeginTrans = BeginTrans("TCDataSource")

            mlFerfarID = AddData(lsSQL.ToString, "NT_FerfarHead", "TCDataSource")
            CreateNTFerfarHead = mlFerfarID

            CommitTrans(lbBeginTrans, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(lbBeginTrans, "TCDataSource")
            CreateNTFerfarHead = 0
            mlFerfarID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTFerfar", "CreateNTFerfarHead", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads the head row for a proposal; when plFerfarID is not 0 it also filters on that ID. For
    ''' example, proposal 15 with no ID gives the filter WHERE ProposalID = 15. If more than one row
    ''' matches, only the first is used. If no row matches, the caller still gets a new NTFerfar
    ''' carrying only the ProposalID, with FerfarID 0, so Save on it inserts. On an exception the
    ''' error is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetNTFerfarHeadByID(ByVal plProposalID As Long, Optional ByVal plFerfarID As Long = 0)
        Dim lsSQL As New System.Text.StringBuilder
        Dim ldtNTFerfar As DataTable
        Dim lyNTFerfar As NTFerfar

        Try
            lsSQL.Append("SELECT FerfarID, ProposalID,").Append("NoOfFerfar, FerfarRemarks").Append(" FROM NT_FerfarHead").Append(" WHERE ProposalID = ").Append(plProposalID)

            If plFerfarID <> 0 Then lsSQL.Append(" AND FerfarID = ").Append(plFerfarID)

            ldtNTFerfar = GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)

            ' A separate instance is filled and returned, so the instance this method is called on
            ' keeps its own fields.
            lyNTFerfar = New NTFerfar
            lyNTFerfar.ProposalID = plProposalID

            If ldtNTFerfar.Rows.Count <> 0 Then Initialise_NTFerfarHead(lyNTFerfar, ldtNTFerfar.Rows(0))

            GetNTFerfarHeadByID = lyNTFerfar
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTFerfar", "GetNTFerfarHeadByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the four columns into the properties through implicit conversion. A column value that
    ''' cannot convert, such as DBNull going into a Long, throws. That exception is caught by
    ''' GetNTFerfarHeadByID, which logs it and returns Nothing.
    ''' </summary>
    Private Sub Initialise_NTFerfarHead(ByRef pyNTFerfar As NTFerfar, ByVal pdtNTFerfar As DataRow)
        With pyNTFerfar
            .FerfarID = pdtNTFerfar("FerfarID")
            .ProposalID = pdtNTFerfar("ProposalID")
            .NoOfFerfar = pdtNTFerfar("NoOfFerfar")
            .FerfarRemarks = pdtNTFerfar("FerfarRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Rewrites the proposal, count and remarks of the row whose key equals mlFerfarID, inside its
    ''' own transaction. It returns whatever UpdateData returns. After a rollback, no result is
    ''' assigned, so the caller receives Nothing.
    ''' </summary>
    Private Function UpdateNTFerfarHead()
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbBeginTrans As Boolean
        Try
            'Update data in NT_FerfarHead
            lsSQL.Append("UPDATE NT_FerfarHead ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("NoOfFerfar = ").Append(mlNoOfFerfar & ", ").Append("FerfarRemarks = ").Append(GetQuote(msFerfarRemarks, False)).Append(" WHERE FerfarID = ").Append(mlFerfarID)

            lbBeginTrans = BeginTrans("TCDataSource")

            UpdateNTFerfarHead = UpdateData(lsSQL.ToString, "TCDataSource")

            CommitTrans(lbBeginTrans, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(lbBeginTrans, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTFerfar", "UpdateNTFerfarHead", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between update and insert by the stored ID. An ID of 12 updates row 12; an ID of 0
    ''' or any negative value inserts a new row and captures its ID.
    ''' </summary>
    Public Function Save()
        If mlFerfarID > 0 Then
            Save = UpdateNTFerfarHead()
        Else
            Save = CreateNTFerfarHead()
        End If
    End Function

#End Region

#Region "NT_FerfarDetails"

    ''' <summary>
    ''' Adds one detail row linked to the current mlFerfarID, so the head must first be saved or
    ''' loaded to get a real ID. It returns the ID from AddData, or 0 after a failure and rollback.
    ''' Unlike the head insert, it leaves mlFerfarID unchanged.
    ''' </summary>
    Public Function CreateNTFerfarDetails(ByVal FerfarDetails As String)
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbBeginTrans As Boolean
        Try
            ' Insert data into NT_Ferfar Details
            lsSQL.Append("INSERT INTO NT_FerfarDetails").Append("(FerfarID, FerfarDetails) ").Append("VALUES (").Append(mlFerfarID & ", ").Append(GetQuote(FerfarDetails, False) & ")")

            lbBeginTrans = BeginTrans("TCDataSource")

            CreateNTFerfarDetails = AddData(lsSQL.ToString, "NT_FerfarDetails", "TCDataSource")

            CommitTrans(lbBeginTrans, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(lbBeginTrans, "TCDataSource")
            CreateNTFerfarDetails = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTFerfar", "CreateNTFerfarDetails", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns every detail row for the given head ID, with no ordering applied. The table is empty
    ''' when none exist. If the query fails, the error is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetNTFerfarDetailsByID(ByVal plFerfarID As Long) As DataTable
        Dim lsSQL As New System.Text.StringBuilder
        Dim ldtNTFerfar As DataTable
        Try
            lsSQL.Append("SELECT FerfarID, FerfarDetails ").Append("FROM NT_FerfarDetails").Append(" WHERE FerfarID = ").Append(plFerfarID)

            ldtNTFerfar = GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            Return ldtNTFerfar
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTFerfar", "GetNTFerfarDetailsByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The filter is only on FerfarID, so every detail row under the current head receives the same
    ''' text. The UpdateData result is not kept, so the function returns Nothing whether it succeeds
    ''' or fails.
    ''' </summary>
    Public Function UpdateNTFerfarDetails(ByVal FerfarDetails As String)
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbBeginTrans As Boolean
        Try
            ' Update data in NT_Ferfar Details
            lsSQL.Append("UPDATE NT_FerfarDetails ").Append("SET FerfarDetails = ").Append(GetQuote(FerfarDetails, False)).Append(" WHERE FerfarID = ").Append(mlFerfarID)

            lbBeginTrans = BeginTrans("TCDataSource")
            UpdateData(lsSQL.ToString, "TCDataSource")
            CommitTrans(lbBeginTrans, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(lbBeginTrans, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTFerfar", "UpdateNTFerfarDetails", ex.Message)
        End Try
    End Function

#End Region

End Class '---------------------------------- End of Class NTFerfar

''' <summary>
''' Follows the same load, save and transaction pattern as NTFerfar, but for a single NT_FireNOC row
''' per call, with an outward number, date and remarks.
''' </summary>
Public Class NTFireNOC
    Dim mlProposalID As Long = 0
    Dim mlFireNOCID As Long = 0
    Dim msOutwardNo As String = ""
    Dim msFireNOCRemarks As String = ""
    ''' <summary>
    ''' A record saved without ever setting FireNOCDate sends this 1900 date to the database through
    ''' GetQuote, in both the insert and the update.
    ''' </summary>
    Dim mdFireNOCDate As Date = #1/1/1900#

    Public Property FireNOCID() As Long
        Get
            Return mlFireNOCID
        End Get
        Set(ByVal Value As Long)
            mlFireNOCID = Value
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

    Public Property FireNOCDate() As Date
        Get
            Return mdFireNOCDate
        End Get
        Set(ByVal Value As Date)
            mdFireNOCDate = Value
        End Set
    End Property

    Public Property FireNOCRemarks() As String
        Get
            Return msFireNOCRemarks
        End Get
        Set(ByVal Value As String)
            msFireNOCRemarks = Value
        End Set
    End Property

#Region "NT_FireNOC"

    ''' <summary>
    ''' Builds the insert with the date passed through GetQuote like the text fields, then stores
    ''' the new ID in mlFireNOCID for later Save calls. On failure it rolls back, logs the error,
    ''' and returns 0 with the ID reset to 0.
    ''' </summary>
    Private Function CreateNTFireNOC()
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbBeginTrans As Boolean
        Try
            'Insert data into NT_FireNOC 
            lsSQL.Append("INSERT INTO NT_FireNOC").Append("(ProposalID, OutwardNo,").Append("FireNOCDate, FireNOCRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(GetQuote(msOutwardNo, False) & ", ").Append(GetQuote(mdFireNOCDate, False) & ", ").Append(GetQuote(msFireNOCRemarks, False) & ")")

            lbBeginTrans = BeginTrans("TCDataSource")

            mlFireNOCID = AddData(lsSQL.ToString, "NT_FireNOC", "TCDataSource")
            CreateNTFireNOC = mlFireNOCID

            CommitTrans(lbBeginTrans, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(lbBeginTrans, "TCDataSource")
            CreateNTFireNOC = 0
            mlFireNOCID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTFireNOC", "CreateNTFireNOC", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Filters on ProposalID, and also on FireNOCID when that is not 0. Only the first matching row
    ''' is copied. When nothing matches, the result is a blank NTFireNOC holding just the
    ''' ProposalID, so saving it creates a row. On an exception the error is logged and the function
    ''' returns Nothing.
    ''' </summary>
    Public Function GetNTFireNOCByID(ByVal plProposalID As Long, Optional ByVal plFireNOCID As Long = 0)
        Dim lsSQL As New System.Text.StringBuilder
        Dim ldtNTFireNOC As DataTable
        Dim lyNTFireNOC As NTFireNOC
        Try
            lsSQL.Append("SELECT FireNOCID, ProposalID,").Append("OutwardNo, FireNOCDate,").Append("FireNOCRemarks").Append(" FROM NT_FireNOC").Append(" WHERE ProposalID = ").Append(plProposalID)

            If plFireNOCID <> 0 Then lsSQL.Append(" AND FireNOCID = ").Append(plFireNOCID)

            ldtNTFireNOC = GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)

            lyNTFireNOC = New NTFireNOC
            lyNTFireNOC.ProposalID = plProposalID

            If ldtNTFireNOC.Rows.Count <> 0 Then Initialise_NTFireNOC(lyNTFireNOC, ldtNTFireNOC.Rows(0))

            GetNTFireNOCByID = lyNTFireNOC
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTFireNOC", "GetNTFireNOCByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A DBNull in any column, including FireNOCDate, fails the conversion and surfaces as an
    ''' exception that the caller's handler logs.
    ''' </summary>
    Private Sub Initialise_NTFireNOC(ByRef pyNTFireNOC As NTFireNOC, ByVal pdtNTFireNOC As DataRow)
        With pyNTFireNOC
            .FireNOCID = pdtNTFireNOC("FireNOCID")
            .ProposalID = pdtNTFireNOC("ProposalID")
            .FireNOCDate = pdtNTFireNOC("FireNOCDate")
            .OutwardNo = pdtNTFireNOC("OutwardNo")
            .FireNOCRemarks = pdtNTFireNOC("FireNOCRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Rewrites all four data columns of the row keyed by mlFireNOCID and returns the UpdateData
    ''' result. A failure rolls back and leaves the result as Nothing.
    ''' </summary>
    Private Function UpdateNTFireNOC()
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbBeginTrans As Boolean
        Try
            'Update data in NT_FireNOC
            lsSQL.Append("UPDATE NT_FireNOC ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("OutwardNo = ").Append(GetQuote(msOutwardNo, False) & ", ").Append("FireNOCDate = ").Append(GetQuote(mdFireNOCDate, False) & ", ").Append("FireNOCRemarks = ").Append(GetQuote(msFireNOCRemarks, False)).Append(" WHERE FireNOCID  = ").Append(mlFireNOCID)

            lbBeginTrans = BeginTrans("TCDataSource")
            UpdateNTFireNOC = UpdateData(lsSQL.ToString, "TCDataSource")
            CommitTrans(lbBeginTrans, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(lbBeginTrans, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTFireNOC", "UpdateNTFireNOC", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' An ID above 0 means the row already exists and is updated. An ID of 0 or less inserts a new
    ''' row, and on success the ID is updated to the value AddData returned.
    ''' </summary>
    Public Function Save()
        If mlFireNOCID > 0 Then
            Save = UpdateNTFireNOC()
        Else
            Save = CreateNTFireNOC()
        End If
    End Function

#End Region

End Class '---------------------------------- End of Class NTFireNOC
