Imports RALNETEC.DataAccess

''' <summary>
''' Holds one plot amalgamation record for a proposal, backed by the NT_PlotAmalgamation table. Save
''' chooses between insert and update from PlotAmalgamationID. GetNTPlotAmalgamationByID does not
''' fill the instance it is called on; it builds and returns a new one.
''' </summary>
Public Class NTPlotAmalgamation
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero means the record has not been stored. Save sends any value above zero to an update. A
    ''' failed insert resets this to 0, so the next Save tries the insert again.
    ''' </summary>
    Private mlPlotAmalgamationID As Long = 0
    Private mdPlotArea As Double = 0 ' In Sq M.
    Private msOutwardNo As String = ""
    Private msPlotAmalgamationRemarks As String = ""
    ''' <summary>
    ''' This is the date written to the row when the caller never sets PlotAmalgamationDate.
    ''' </summary>
    Private mdPlotAmalgamationDate As Date = #1/1/1900#

    Property PlotAmalgamationID() As Long
        Get
            Return mlPlotAmalgamationID
        End Get
        Set(ByVal value As Long)
            mlPlotAmalgamationID = value
        End Set
    End Property

    Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal value As Long)
            mlProposalID = value
        End Set
    End Property

    Property PlotArea() As Double
        Get
            Return mdPlotArea
        End Get
        Set(ByVal value As Double)
            mdPlotArea = value
        End Set
    End Property

    Property OutwardNo() As String
        Get
            Return msOutwardNo
        End Get
        Set(ByVal value As String)
            msOutwardNo = value
        End Set
    End Property

    Property PlotAmalgamationDate() As Date
        Get
            Return mdPlotAmalgamationDate
        End Get
        Set(ByVal value As Date)
            mdPlotAmalgamationDate = value
        End Set
    End Property

    Property PlotAmalgamationRemarks() As String
        Get
            Return msPlotAmalgamationRemarks
        End Get
        Set(ByVal value As String)
            msPlotAmalgamationRemarks = value
        End Set
    End Property

    ''' <summary>
    ''' Builds an INSERT that leaves PlotAmalgamationID out, then runs it in a transaction on
    ''' TCDataSource. The ID returned by AddData is both stored and returned. On any exception the
    ''' transaction is rolled back, the error is logged, and the function returns 0 with the ID
    ''' reset to 0. The return type is Object because there is no As clause.
    ''' </summary>
    Private Function CreateNTPlotAmalgamation()
        Dim lsSQL As New Text.StringBuilder
        Dim lbTransBegun As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_PlotAmalgamation").Append("(ProposalID, OutwardNo,").Append("PlotArea, PlotAmalgamationDate,").Append("PlotAmalgamationRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(clsFunctions.GetQuote(msOutwardNo) & ", ").Append(mdPlotArea & ", ").Append(clsFunctions.GetQuote(mdPlotAmalgamationDate) & ", ").Append(clsFunctions.GetQuote(msPlotAmalgamationRemarks) & ")")
            ' The SQL is built before BeginTrans. An exception while building it reaches the Catch
            ' with lbTransBegun still False, and that flag is what RollBackTrans receives.
            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' Keeping the new ID on the instance makes a later Save on the same object go to
            ' UpdateNTPlotAmalgamation.
            mlPlotAmalgamationID = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_PlotAmalgamation", "TCDataSource")
            CreateNTPlotAmalgamation = mlPlotAmalgamationID
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            CreateNTPlotAmalgamation = 0
            mlPlotAmalgamationID = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPlotAmalgamation", "CreateNTPlotAmalgamation", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Selects rows by proposal, narrowed to one amalgamation only when plPlotAmalgamationID is
    ''' nonzero. The result is a fresh instance. With no matching row, only ProposalID is set and
    ''' the ID stays 0, so calling Save on that instance inserts. On an exception the error is
    ''' logged and Nothing is returned, because the return value was never assigned.
    ''' </summary>
    Public Function GetNTPlotAmalgamationByID(ByVal plProposalID As Long, Optional ByVal plPlotAmalgamationID As Long = 0)
        Dim lsSQL As New Text.StringBuilder
        Dim ldt As DataTable
        Try
            lsSQL.Append("SELECT PlotAmalgamationID, ProposalID,").Append("OutwardNo, PlotArea,").Append("PlotAmalgamationDate, PlotAmalgamationRemarks").Append(" FROM NT_PlotAmalgamation").Append(" WHERE ProposalID = ").Append(plProposalID)
            ' Example: (15) matches every amalgamation of proposal 15, while (15, 7) adds "AND
            ' PlotAmalgamationID = 7".
            If plPlotAmalgamationID <> 0 Then lsSQL.Append(" AND PlotAmalgamationID = ").Append(plPlotAmalgamationID)
            ldt = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            Dim lNTPlotAmalgamation As New NTPlotAmalgamation
            lNTPlotAmalgamation.ProposalID = plProposalID
            ' Only the first row returned is used, and the query has no ORDER BY.
            If ldt.Rows.Count <> 0 Then
                Initialise_NTPlotAmalgamation(lNTPlotAmalgamation, ldt.Rows(0))
            End If
            GetNTPlotAmalgamationByID = lNTPlotAmalgamation
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPlotAmalgamation", "GetNTPlotAmalgamationByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies each column into the matching property through implicit conversion. A DBNull or
    ''' unconvertible value raises here, and the Catch in GetNTPlotAmalgamationByID handles it.
    ''' </summary>
    Private Sub Initialise_NTPlotAmalgamation(ByRef pyNTPlotAmalgamation As NTPlotAmalgamation, ByVal pdtNTPlotAmalgamation As DataRow)
        With pyNTPlotAmalgamation
            .PlotAmalgamationID = pdtNTPlotAmalgamation.Item("PlotAmalgamationID")
            .ProposalID = pdtNTPlotAmalgamation.Item("ProposalID")
            .PlotArea = pdtNTPlotAmalgamation.Item("PlotArea")
            .PlotAmalgamationDate = pdtNTPlotAmalgamation.Item("PlotAmalgamationDate")
            .OutwardNo = pdtNTPlotAmalgamation.Item("OutwardNo")
            .PlotAmalgamationRemarks = pdtNTPlotAmalgamation.Item("PlotAmalgamationRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Rewrites all five data columns of the row whose PlotAmalgamationID matches this instance,
    ''' inside a transaction. It returns whatever UpdateData returns. On an exception it rolls back,
    ''' logs, and returns Nothing.
    ''' </summary>
    Private Function UpdateNTPlotAmalgamation()
        Dim lsSQL As New Text.StringBuilder
        Dim lbTransBegun As Boolean
        Try
            lsSQL.Append("UPDATE NT_PlotAmalgamation ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("OutwardNo = ").Append(clsFunctions.GetQuote(msOutwardNo) & ", ").Append("PlotArea = ").Append(mdPlotArea & ", ").Append("PlotAmalgamationDate = ").Append(clsFunctions.GetQuote(mdPlotAmalgamationDate) & ", ").Append("PlotAmalgamationRemarks = ").Append(clsFunctions.GetQuote(msPlotAmalgamationRemarks)).Append(" WHERE PlotAmalgamationID  = ").Append(mlPlotAmalgamationID)
            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            UpdateNTPlotAmalgamation = clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPlotAmalgamation", "UpdateNTPlotAmalgamation", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only entry point for persisting. With ID 0, e.g. a new object or one read with no matching
    ''' row, it inserts and returns the new ID or 0. With ID 5 it updates row 5 and returns
    ''' UpdateData's result.
    ''' </summary>
    Public Function Save()
        If (mlPlotAmalgamationID > 0) Then
            Save = UpdateNTPlotAmalgamation()
        Else
            Save = CreateNTPlotAmalgamation()
        End If

    End Function
End Class

''' <summary>
''' Same shape as NTPlotAmalgamation, applied to the NT_PlotSubdivision table and keyed by
''' PlotSubdivisionID.
''' </summary>
Public Class NTPlotSubdivision
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero marks an unsaved record. Save updates only when this is above zero, and a failed insert
    ''' sets it back to 0.
    ''' </summary>
    Private mlPlotSubdivisionID As Long = 0
    Private mdPlotArea As Double = 0 ' In Sq M.
    Private msOutwardNo As String = ""
    Private msPlotSubdivisionRemarks As String = ""
    ''' <summary>
    ''' Written to the row unless PlotSubdivisionDate is set first.
    ''' </summary>
    Private mdPlotSubdivisionDate As Date = #1/1/1900#

    Property PlotSubdivisionID() As Long
        Get
            Return mlPlotSubdivisionID
        End Get
        Set(ByVal value As Long)
            mlPlotSubdivisionID = value
        End Set
    End Property

    Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal value As Long)
            mlProposalID = value
        End Set
    End Property

    Property PlotArea() As Double
        Get
            Return mdPlotArea
        End Get
        Set(ByVal value As Double)
            mdPlotArea = value
        End Set
    End Property

    Property OutwardNo() As String
        Get
            Return msOutwardNo
        End Get
        Set(ByVal value As String)
            msOutwardNo = value
        End Set
    End Property

    Property PlotSubdivisionDate() As Date
        Get
            Return mdPlotSubdivisionDate
        End Get
        Set(ByVal value As Date)
            mdPlotSubdivisionDate = value
        End Set
    End Property

    Property PlotSubdivisionRemarks() As String
        Get
            Return msPlotSubdivisionRemarks
        End Get
        Set(ByVal value As String)
            msPlotSubdivisionRemarks = value
        End Set
    End Property

    ''' <summary>
    ''' Inserts the five data columns in a transaction and keeps the ID from AddData, so a later
    ''' Save updates. On failure it rolls back, logs, and returns 0 with the ID cleared.
    ''' </summary>
    Private Function CreateNTPlotSubdivision()
        Dim lsSQL As New Text.StringBuilder
        Dim lbTransBegun As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_PlotSubdivision").Append("(ProposalID, OutwardNo,").Append("PlotArea, PlotSubdivisionDate,").Append("PlotSubdivisionRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(clsFunctions.GetQuote(msOutwardNo) & ", ").Append(mdPlotArea & ", ").Append(clsFunctions.GetQuote(mdPlotSubdivisionDate) & ", ").Append(clsFunctions.GetQuote(msPlotSubdivisionRemarks) & ")")
            ' lbTransBegun stays False if the exception comes before this line, and RollBackTrans
            ' is given that flag.
            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            mlPlotSubdivisionID = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_PlotSubdivision", "TCDataSource")
            CreateNTPlotSubdivision = mlPlotSubdivisionID
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            CreateNTPlotSubdivision = 0
            mlPlotSubdivisionID = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPlotSubdivision", "CreateNTPlotSubdivision", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Filters on plProposalID, and on plPlotSubdivisionID only when it is nonzero. It returns a
    ''' new instance: filled from the first row, or with only ProposalID set when no row matches. It
    ''' returns Nothing after a logged exception.
    ''' </summary>
    Public Function GetNTPlotSubdivisionByID(ByVal plProposalID As Long, Optional ByVal plPlotSubdivisionID As Long = 0)
        Dim lsSQL As New Text.StringBuilder
        Dim ldt As DataTable
        Try
            lsSQL.Append("SELECT PlotSubdivisionID, ProposalID,").Append("OutwardNo, PlotArea,").Append("PlotSubdivisionDate, PlotSubdivisionRemarks").Append(" FROM NT_PlotSubdivision").Append(" WHERE ProposalID = ").Append(plProposalID)
            If plPlotSubdivisionID <> 0 Then lsSQL.Append(" AND PlotSubdivisionID = ").Append(plPlotSubdivisionID)
            ldt = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            Dim lNTPlotSubdivision As New NTPlotSubdivision
            lNTPlotSubdivision.ProposalID = plProposalID
            ' With several rows, e.g. (15) for a proposal with three subdivisions, only Rows(0) is
            ' loaded.
            If ldt.Rows.Count <> 0 Then
                Initialise_NTPlotSubdivision(lNTPlotSubdivision, ldt.Rows(0))
            End If
            GetNTPlotSubdivisionByID = lNTPlotSubdivision
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPlotSubdivision", "GetNTPlotSubdivisionByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Assigns each column through implicit conversion. A DBNull or unconvertible value throws, and
    ''' GetNTPlotSubdivisionByID catches and logs it.
    ''' </summary>
    Private Sub Initialise_NTPlotSubdivision(ByRef pyNTPlotSubdivision As NTPlotSubdivision, ByVal pdtNTPlotSubdivision As DataRow)
        With pyNTPlotSubdivision
            .PlotSubdivisionID = pdtNTPlotSubdivision.Item("PlotSubdivisionID")
            .ProposalID = pdtNTPlotSubdivision.Item("ProposalID")
            .PlotArea = pdtNTPlotSubdivision.Item("PlotArea")
            .PlotSubdivisionDate = pdtNTPlotSubdivision.Item("PlotSubdivisionDate")
            .OutwardNo = pdtNTPlotSubdivision.Item("OutwardNo")
            .PlotSubdivisionRemarks = pdtNTPlotSubdivision.Item("PlotSubdivisionRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Overwrites ProposalID, OutwardNo, PlotArea, date and remarks for the row matching
    ''' mlPlotSubdivisionID, within a transaction. After a rolled-back exception it returns Nothing.
    ''' </summary>
    Private Function UpdateNTPlotSubdivision()
        Dim lsSQL As New Text.StringBuilder
        Dim lbTransBegun As Boolean
        Try
            lsSQL.Append("UPDATE NT_PlotSubdivision ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("OutwardNo = ").Append(clsFunctions.GetQuote(msOutwardNo) & ", ").Append("PlotArea = ").Append(mdPlotArea & ", ").Append("PlotSubdivisionDate = ").Append(clsFunctions.GetQuote(mdPlotSubdivisionDate) & ", ").Append("PlotSubdivisionRemarks = ").Append(clsFunctions.GetQuote(msPlotSubdivisionRemarks)).Append(" WHERE PlotSubdivisionID  = ").Append(mlPlotSubdivisionID)
            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            UpdateNTPlotSubdivision = clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPlotSubdivision", "UpdateNTPlotSubdivision", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes by ID: above zero updates, otherwise inserts and returns the new ID, or 0 on failure.
    ''' </summary>
    Public Function Save()
        If (mlPlotSubdivisionID > 0) Then
            Save = UpdateNTPlotSubdivision()
        Else
            Save = CreateNTPlotSubdivision()
        End If

    End Function
End Class
