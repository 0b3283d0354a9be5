' Holds one BPPMC_PlotDetails row for a proposal and moves it to and from the "DataSource"
' connection. Callers set the properties and call CreatePlotDetails or UpdatePlotDetails, which
' write every field with SQL text built by concatenation inside a transaction. They can also call
' GetPlotDetailsRecord, which reads one row and copies it back into the same properties through
' Ini_LORRETORPlotDetails. Option Strict Off allows the Object-to-typed assignments in that copy
' step and the untyped function return values.
Option Strict Off
Option Explicit On
Imports System.Data

Public Class LORRETORPlotDetails


    ''' <summary>
    ''' The key that ties this row to its proposal. It is the only value used in the WHERE clauses
    ''' for reading and updating, and it is what CreatePlotDetails returns on success.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' String fields start as Nothing until set or loaded, so they reach GetQuote as Nothing unless
    ''' the caller assigns them first.
    ''' </summary>
    Private msAreaZone As String
    Private msGenerating_TDR_Zone As String
    Private msReceiving_TDR_Zone As String
    Private msProposalCategory As String
    ''' <summary>
    ''' Written into the SQL as a bare number, without GetQuote, in both the insert and the update.
    ''' </summary>
    Private mlNoOfRccColumn As Long = 0
    Private msLocationType As String
    Private msNorth As String
    Private msNorth_Value As String
    Private msSouth As String
    Private msSouth_Value As String
    Private msWest As String
    Private msWest_Value As String
    Private msEast As String
    Private msEast_Value As String
    ''' <summary>
    ''' Both doubles are concatenated straight into the SQL text, so they are formatted by the
    ''' default string conversion of Double.
    ''' </summary>
    Private mdIndexValue As Double = 0
    Private mdReadyRecValue As Double = 0

    Public Property ProposalID() As Long
        Get
            ProposalID = mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property AreaZone() As String
        Get
            AreaZone = msAreaZone
        End Get
        Set(ByVal Value As String)
            msAreaZone = Value
        End Set
    End Property

    Public Property Generating_TDR_Zone() As String
        Get
            Generating_TDR_Zone = msGenerating_TDR_Zone
        End Get
        Set(ByVal Value As String)
            msGenerating_TDR_Zone = Value
        End Set
    End Property

    Public Property Receiving_TDR_Zone() As String
        Get
            Receiving_TDR_Zone = msReceiving_TDR_Zone
        End Get
        Set(ByVal Value As String)
            msReceiving_TDR_Zone = Value
        End Set
    End Property

    Public Property ProposalCategory() As String
        Get
            ProposalCategory = msProposalCategory
        End Get
        Set(ByVal Value As String)
            msProposalCategory = Value
        End Set
    End Property

    Public Property NoOfRccColumn() As Long
        Get
            NoOfRccColumn = mlNoOfRccColumn
        End Get
        Set(ByVal Value As Long)
            mlNoOfRccColumn = Value
        End Set
    End Property

    Public Property LocationType() As String
        Get
            LocationType = msLocationType
        End Get
        Set(ByVal Value As String)
            msLocationType = Value
        End Set
    End Property

    Public Property North() As String
        Get
            North = msNorth
        End Get
        Set(ByVal Value As String)
            msNorth = Value
        End Set
    End Property

    Public Property North_Value() As String
        Get
            North_Value = msNorth_Value
        End Get
        Set(ByVal Value As String)
            msNorth_Value = Value
        End Set
    End Property

    Public Property South() As String
        Get
            South = msSouth
        End Get
        Set(ByVal Value As String)
            msSouth = Value
        End Set
    End Property

    Public Property South_Value() As String
        Get
            South_Value = msSouth_Value
        End Get
        Set(ByVal Value As String)
            msSouth_Value = Value
        End Set
    End Property

    Public Property West() As String
        Get
            West = msWest
        End Get
        Set(ByVal Value As String)
            msWest = Value
        End Set
    End Property

    Public Property West_Value() As String
        Get
            West_Value = msWest_Value
        End Get
        Set(ByVal Value As String)
            msWest_Value = Value
        End Set
    End Property

    Public Property East() As String
        Get
            East = msEast
        End Get
        Set(ByVal Value As String)
            msEast = Value
        End Set
    End Property

    Public Property East_Value() As String
        Get
            East_Value = msEast_Value
        End Get
        Set(ByVal Value As String)
            msEast_Value = Value
        End Set
    End Property

    Public Property IndexValue() As Double
        Get
            IndexValue = mdIndexValue
        End Get
        Set(ByVal Value As Double)
            mdIndexValue = Value
        End Set
    End Property

    Public Property ReadyRecValue() As Double
        Get
            ReadyRecValue = mdReadyRecValue
        End Get
        Set(ByVal Value As Double)
            mdReadyRecValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Inserts the current field values as a new row and returns mlProposalID, or 0 if any step
    ''' throws. The return type is left undeclared, so the result comes back as Object.
    ''' </summary>
    Public Function CreatePlotDetails()
        Dim lblnFlag As Boolean
        Dim lsSQL As String
        Try
            ' The value from BeginTrans is kept and handed back to CommitTrans or RollBackTrans,
            ' so both calls refer to the transaction opened here.
            lblnFlag = DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")

            ' The column list and the VALUES list must keep the same order. For example,
            ' NoOfRccColumn comes fifth and ProposalCategory sixth in both lists, and LocationType
            ' sits between East_Value and IndexValue in both.
            lsSQL = "INSERT INTO BPPMC_PlotDetails( ProposalID , AreaZone, Generating_TDR_Zone, Receiving_TDR_Zone, " & vbNewLine
            lsSQL = lsSQL & " NoOfRccColumn, ProposalCategory, North, North_Value, South, South_Value, " & vbNewLine
            lsSQL = lsSQL & " West, West_Value, East, East_Value , LocationType , IndexValue, ReadyRecValue  "
            lsSQL = lsSQL & ")" & vbNewLine & "VALUES("


            ' ProposalID is not generated here; the caller must set it first, and the same number
            ' is written as the key.
            lsSQL = lsSQL & mlProposalID & ", "


            ' Text fields pass through GetQuote with False, while the long and the doubles are
            ' appended as they are, so the quoting is chosen field by field.
            lsSQL = lsSQL & _
            DataAccess.clsFunctions.GetQuote(msAreaZone, False) & "," & DataAccess.clsFunctions.GetQuote(msGenerating_TDR_Zone, False) & "," & vbNewLine & _
            DataAccess.clsFunctions.GetQuote(msReceiving_TDR_Zone, False) & "," & mlNoOfRccColumn & "," & vbNewLine & _
            DataAccess.clsFunctions.GetQuote(msProposalCategory, False) & "," & DataAccess.clsFunctions.GetQuote(msNorth, False) & "," & vbNewLine & _
            DataAccess.clsFunctions.GetQuote(msNorth_Value, False) & "," & DataAccess.clsFunctions.GetQuote(msSouth, False) & "," & vbNewLine & _
            DataAccess.clsFunctions.GetQuote(msSouth_Value, False) & "," & DataAccess.clsFunctions.GetQuote(msWest, False) & "," & vbNewLine & _
            DataAccess.clsFunctions.GetQuote(msWest_Value, False) & "," & DataAccess.clsFunctions.GetQuote(msEast, False) & "," & vbNewLine & _
            DataAccess.clsFunctions.GetQuote(msEast_Value, False) & "," & DataAccess.clsFunctions.GetQuote(msLocationType, False) & "," & vbNewLine & _
            mdIndexValue & "," & mdReadyRecValue
            lsSQL = lsSQL & ")" & vbNewLine

            DataAccess.clsDataAccessFunctions.AddData(lsSQL, "BPPMC_PlotDetails", "DataSource")

            DataAccess.clsDataAccessFunctions.CommitTrans(lblnFlag, "DataSource")

            ' On success the caller gets back the key it supplied, for example 42 when ProposalID
            ' was set to 42.
            CreatePlotDetails = mlProposalID

        Catch ex As Exception
            ' On failure the transaction is rolled back and 0 is returned, but nothing is written
            ' to the error log, unlike the other methods.
            DataAccess.clsDataAccessFunctions.RollBackTrans(lblnFlag, "DataSource")
            CreatePlotDetails = 0
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Loads one row into this object. The caller reads the results from the properties, because no
    ''' return value is assigned. For example, GetPlotDetailsRecord(1, 42) selects the row with
    ''' ProposalID = 42.
    ''' </summary>
    Public Function GetPlotDetailsRecord(ByVal plFlag As Long, ByVal ParamArray pvFlagValue() As Object) As Object
        Dim lsSQL As String
        Dim lpDataSet As DataSet
        Try
            lsSQL = "SELECT   ProposalID , AreaZone, Generating_TDR_Zone, Receiving_TDR_Zone, " & vbNewLine
            lsSQL = lsSQL & " NoOfRccColumn, ProposalCategory, LocationType, North, North_Value, South, South_Value, " & vbNewLine
            lsSQL = lsSQL & " West, West_Value, East, East_Value , IndexValue, ReadyRecValue"
            ' The WHERE text comes entirely from GetPlotDetailsSQLCondition, and the ParamArray is
            ' passed on as one array.
            lsSQL = lsSQL & " FROM BPPMC_PlotDetails WHERE " & Me.GetPlotDetailsSQLCondition(plFlag, pvFlagValue)
            lpDataSet = DataAccess.clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "DataSource")
            ' Only the first returned row is used. If no row matches, Rows.Item(0) throws, the
            ' error is logged, and the properties keep their earlier values.
            Ini_LORRETORPlotDetails(lpDataSet.Tables(0).Rows.Item(0))
        Catch ex As Exception
            ' Errors are logged and not rethrown, so a failed load is silent to the caller.
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORPlotDetails", "GetPlotDetailsRecord", ex.Message)
        Finally
            ' The Finally block runs after both success and failure. The Nothing check covers the
            ' case where the query failed before lpDataSet was assigned.
            If Not lpDataSet Is Nothing Then
                lpDataSet.Dispose()
            End If
            lpDataSet = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Turns a flag and its values into a WHERE condition. Only flag 1 is handled, and it reads the
    ''' first value as the proposal key. For any other flag no case matches, so the function returns
    ''' Nothing, which concatenates as an empty string.
    ''' </summary>
    Private Function GetPlotDetailsSQLCondition(ByVal plFlag As Long, ByVal pvFlagValue As Object) As String
        Select Case plFlag
            Case 1
                ' The value is late-bound through Option Strict Off and passed through CLng, so 42
                ' or "42" both give "ProposalID = 42". A value that cannot convert throws, and the
                ' error ends up in the caller's Catch.
                GetPlotDetailsSQLCondition = "ProposalID = " & CLng(pvFlagValue(0))
        End Select
    End Function

    ''' <summary>
    ''' Copies each column of the row into the matching property by name. It is Friend, so other
    ''' code in the same assembly can fill an instance from a row it already holds. Each assignment
    ''' converts from Object to the property's type.
    ''' </summary>
    Friend Sub Ini_LORRETORPlotDetails(ByVal pyDataRow As DataRow)
        Me.ProposalID = pyDataRow.Item("ProposalID")
        Me.AreaZone = pyDataRow.Item("AreaZone")
        Me.Generating_TDR_Zone = pyDataRow.Item("Generating_TDR_Zone")
        Me.Receiving_TDR_Zone = pyDataRow.Item("Receiving_TDR_Zone")
        ' NoOfRccColumn converts to Long and, further down, IndexValue and ReadyRecValue convert
        ' to Double. A column value that cannot convert throws out of this method.
        Me.NoOfRccColumn = pyDataRow.Item("NoOfRccColumn")
        Me.ProposalCategory = pyDataRow.Item("ProposalCategory")
        Me.LocationType = pyDataRow.Item("LocationType")
        Me.North = pyDataRow.Item("North")
        Me.North_Value = pyDataRow.Item("North_Value")
        Me.South = pyDataRow.Item("South")
        Me.South_Value = pyDataRow.Item("South_Value")
        Me.West = pyDataRow.Item("West")
        Me.West_Value = pyDataRow.Item("West_Value")
        Me.East = pyDataRow.Item("East")
        Me.East_Value = pyDataRow.Item("East_Value")
        Me.IndexValue = pyDataRow.Item("IndexValue")
        Me.ReadyRecValue = pyDataRow.Item("ReadyRecValue")
    End Sub

    ''' <summary>
    ''' Rewrites every column of the row whose ProposalID equals the current mlProposalID. Errors
    ''' are rolled back and logged, and no result is assigned.
    ''' </summary>
    Public Function UpdatePlotDetails()
        Dim lblnFlag As Boolean

        Try
            lblnFlag = DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")


            Dim lsSQL As String
            lsSQL = "UPDATE BPPMC_PlotDetails SET "
            ' ProposalID is also set, to the same value used in the WHERE clause, so the key of
            ' the row stays unchanged.
            lsSQL = lsSQL & " ProposalID  =  " & mlProposalID & "," & vbNewLine & _
            " AreaZone =  " & DataAccess.clsFunctions.GetQuote(msAreaZone, False) & "," & vbNewLine & _
            " Generating_TDR_Zone =  " & DataAccess.clsFunctions.GetQuote(msGenerating_TDR_Zone, False) & "," & vbNewLine & _
            " Receiving_TDR_Zone =  " & DataAccess.clsFunctions.GetQuote(msReceiving_TDR_Zone, False) & "," & vbNewLine & _
            " NoOfRccColumn =  " & mlNoOfRccColumn & "," & vbNewLine & _
            " ProposalCategory =  " & DataAccess.clsFunctions.GetQuote(msProposalCategory, False) & "," & vbNewLine & _
            " LocationType = " & DataAccess.clsFunctions.GetQuote(msLocationType, False) & "," & vbNewLine & _
            " North =  " & DataAccess.clsFunctions.GetQuote(msNorth, False) & "," & vbNewLine & _
            " North_Value =  " & DataAccess.clsFunctions.GetQuote(msNorth_Value, False) & "," & vbNewLine & _
            " South =  " & DataAccess.clsFunctions.GetQuote(msSouth, False) & "," & vbNewLine & _
            " South_Value =  " & DataAccess.clsFunctions.GetQuote(msSouth_Value, False) & "," & vbNewLine & _
            " West =  " & DataAccess.clsFunctions.GetQuote(msWest, False) & "," & vbNewLine & _
            " West_Value =  " & DataAccess.clsFunctions.GetQuote(msWest_Value, False) & "," & vbNewLine & _
            " East =  " & DataAccess.clsFunctions.GetQuote(msEast, False) & "," & vbNewLine & _
            " East_Value =  " & DataAccess.clsFunctions.GetQuote(msEast_Value, False) & "," & vbNewLine & _
            " IndexValue = " & mdIndexValue & "," & vbNewLine & _
            " ReadyRecValue = " & mdReadyRecValue

            ' The row is chosen by the in-memory key. If ProposalID was never set it stays 0, and
            ' the statement targets ProposalID = 0.
            lsSQL = lsSQL & " WHERE ProposalID  = " & mlProposalID


            DataAccess.clsDataAccessFunctions.UpdateData(lsSQL, "DataSource")

            ' The commit happens only when UpdateData returns without throwing.
            DataAccess.clsDataAccessFunctions.CommitTrans(lblnFlag, "DataSource")

        Catch ex As Exception
            ' The rollback uses the same flag from BeginTrans. If BeginTrans itself threw, the
            ' flag is still False when it reaches RollBackTrans.
            DataAccess.clsDataAccessFunctions.RollBackTrans(lblnFlag, "DataSource")
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORPlotDetails", "UpdatePlotDetails", ex.Message)
        Finally

        End Try
    End Function

End Class
