' A small replacement of the maker's data-access library RALNETEC.DataAccess, which can't be had, over SQLite.
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>
''' Runs the SQL Server statements of the library on SQLite. A data-source name is a key of the
''' program's appSettings that gives a connection string; names with the same connection string
''' share one open connection and its one transaction.
''' </summary>
Public Module clsDataAccessFunctions

    Private ReadOnly moConnections As New Dictionary(Of String, SqliteConnection)
    Private ReadOnly moTransactions As New Dictionary(Of SqliteConnection, SqliteTransaction)

    Private ReadOnly moTime As New Regex("'(\d{1,2}:\d{2}:\d{2}(?: ?[AP]M)?)'", RegexOptions.IgnoreCase)
    Private ReadOnly moDate As New Regex("'(\d{1,2})/(\d{1,2})/(\d{4})(?: (\d{1,2}):(\d{2}):(\d{2})(?: ?([AP]M))?)?'", RegexOptions.IgnoreCase)
    Private ReadOnly moConvert As New Regex("CONVERT\s*\(\s*datetime\s*,\s*([^()]*?)\s*\)", RegexOptions.IgnoreCase)
    Private ReadOnly moIsNull As New Regex("\bISNULL\s*\(", RegexOptions.IgnoreCase)
    Private ReadOnly moSet As New Regex("^\s*SET\s+(@\w+)\s*=\s*(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    Public Function GetData(ByVal psSql As String, Optional ByVal psTable As String = "", Optional ByVal poParameters As Dictionary(Of String, Object) = Nothing, Optional ByVal psDataSource As String = "DataSource") As DataSet
        Dim oDataSet As New DataSet
        Dim sTable As String = IIf(psTable = "", "Table", psTable)
        Using oCommand As SqliteCommand = MakeCommand(psSql, poParameters, psDataSource)
            Using oAdapter As New SqliteDataAdapter(oCommand)
                oAdapter.Fill(oDataSet, sTable)
            End Using
        End Using
        If oDataSet.Tables.Count = 0 Then oDataSet.Tables.Add(sTable)
        Return oDataSet
    End Function

    ''' <summary>The first column of the first row, or Nothing when there is no row.</summary>
    Public Function GetValue(ByVal psSql As String, Optional ByVal psDataSource As String = "DataSource") As Object
        Using oCommand As SqliteCommand = MakeCommand(psSql, Nothing, psDataSource)
            Return oCommand.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Runs the INSERT and returns the new row's id.</summary>
    Public Function AddData(ByVal psSql As String, Optional ByVal psTable As String = "", Optional ByVal psDataSource As String = "DataSource") As Long
        Execute(psSql, psDataSource)
        Return CLng(GetValue("SELECT last_insert_rowid()", psDataSource))
    End Function

    ''' <summary>Returns the number of rows affected.</summary>
    Public Function UpdateData(ByVal psSql As String, Optional ByVal psDataSource As String = "DataSource") As Long
        Return Execute(psSql, psDataSource)
    End Function

    ''' <summary>Returns the number of rows affected.</summary>
    Public Function DeleteData(ByVal psSql As String, Optional ByVal psDataSource As String = "DataSource") As Long
        Return Execute(psSql, psDataSource)
    End Function

    ''' <summary>True only when it began a transaction; False when one is already open.</summary>
    Public Function BeginTrans(Optional ByVal psDataSource As String = "DataSource") As Boolean
        Dim oConnection As SqliteConnection = GetConnection(psDataSource)
        If moTransactions.ContainsKey(oConnection) Then Return False
        moTransactions(oConnection) = oConnection.BeginTransaction()
        Return True
    End Function

    Public Sub CommitTrans(ByVal pbBegan As Boolean, Optional ByVal psDataSource As String = "DataSource")
        EndTrans(pbBegan, psDataSource, True)
    End Sub

    Public Sub RollBackTrans(ByVal pbBegan As Boolean, Optional ByVal psDataSource As String = "DataSource")
        EndTrans(pbBegan, psDataSource, False)
    End Sub

    Private Sub EndTrans(ByVal pbBegan As Boolean, ByVal psDataSource As String, ByVal pbCommit As Boolean)
        Dim oConnection As SqliteConnection = GetConnection(psDataSource)
        If Not pbBegan OrElse Not moTransactions.ContainsKey(oConnection) Then Exit Sub
        Dim oTransaction As SqliteTransaction = moTransactions(oConnection)
        moTransactions.Remove(oConnection)
        If pbCommit Then oTransaction.Commit() Else oTransaction.Rollback()
    End Sub

    Private Function GetConnection(ByVal psDataSource As String) As SqliteConnection
        Dim sConnection As String = ConfigurationManager.AppSettings(psDataSource)
        If Not moConnections.ContainsKey(sConnection) Then
            Dim oConnection As New SqliteConnection(sConnection)
            oConnection.Open()
            moConnections(sConnection) = oConnection
        End If
        Return moConnections(sConnection)
    End Function

    Private Function MakeCommand(ByVal psSql As String, ByVal poParameters As Dictionary(Of String, Object), ByVal psDataSource As String) As SqliteCommand
        Dim oConnection As SqliteConnection = GetConnection(psDataSource)
        Dim oCommand As New SqliteCommand(ToSqlite(psSql), oConnection)
        If moTransactions.ContainsKey(oConnection) Then oCommand.Transaction = moTransactions(oConnection)
        If poParameters IsNot Nothing Then
            For Each oPair As KeyValuePair(Of String, Object) In poParameters
                oCommand.Parameters.AddWithValue(oPair.Key, oPair.Value)
            Next
        End If
        Return oCommand
    End Function

    ''' <summary>
    ''' Runs a statement, or the DECLARE/SET batch of GetNextID statement by statement with each
    ''' @variable's value put in its place.
    ''' </summary>
    Private Function Execute(ByVal psSql As String, ByVal psDataSource As String) As Long
        If Not psSql.TrimStart().StartsWith("DECLARE", StringComparison.OrdinalIgnoreCase) Then
            Using oCommand As SqliteCommand = MakeCommand(psSql, Nothing, psDataSource)
                Return oCommand.ExecuteNonQuery()
            End Using
        End If
        Dim oValues As New Dictionary(Of String, Object)
        Dim lRows As Long
        For Each sStatement As String In psSql.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            If sStatement.TrimStart().StartsWith("DECLARE", StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim oSet As Match = moSet.Match(sStatement)
            If oSet.Success Then sStatement = oSet.Groups(2).Value
            For Each oPair As KeyValuePair(Of String, Object) In oValues
                sStatement = Regex.Replace(sStatement, oPair.Key & "\b", Convert.ToString(oPair.Value, CultureInfo.InvariantCulture))
            Next
            If oSet.Success Then
                oValues(oSet.Groups(1).Value) = GetValue("SELECT " & sStatement, psDataSource)
            Else
                lRows = Execute(sStatement, psDataSource)
            End If
        Next
        Return lRows
    End Function

    ''' <summary>
    ''' Turns the SQL Server forms the library uses into SQLite's: a quoted time alone into that time
    ''' on 1 January 1900, as SQL Server reads it; month-first quoted dates into 'yyyy-MM-dd HH:mm:ss',
    ''' CONVERT(datetime, X) into X and ISNULL( into IFNULL(.
    ''' </summary>
    Private Function ToSqlite(ByVal psSql As String) As String
        psSql = moTime.Replace(psSql, "'1/1/1900 $1'")
        psSql = moDate.Replace(psSql, AddressOf ToIsoDate)
        psSql = moConvert.Replace(psSql, "$1")
        Return moIsNull.Replace(psSql, "IFNULL(")
    End Function

    Private Function ToIsoDate(ByVal poMatch As Match) As String
        Dim iHour As Integer = Val(poMatch.Groups(4).Value)
        Dim sHalf As String = poMatch.Groups(7).Value.ToUpperInvariant()
        If sHalf = "PM" AndAlso iHour < 12 Then iHour += 12
        If sHalf = "AM" AndAlso iHour = 12 Then iHour = 0
        Dim dtDate As New Date(CInt(poMatch.Groups(3).Value), CInt(poMatch.Groups(1).Value), CInt(poMatch.Groups(2).Value), iHour, CInt(Val(poMatch.Groups(5).Value)), CInt(Val(poMatch.Groups(6).Value)))
        Return "'" & dtDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
    End Function

End Module
