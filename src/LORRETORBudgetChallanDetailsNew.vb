' Reads and writes challan budget rows on the "DataSource" connection, and lists rows from
' CALRERA_BudgetMaster and BPPMC_ChallanBudgetDetails. The single-row methods pass state through
' the fields: GetBudgetDetails fills them from the first match, UpdateBudgetDetails writes Amount
' back under the same BudgetID and ChallanID, and CreateBudgetDetails inserts them. Both list
' methods share one pattern: -1 or "ALL" turns a filter off, and a caller's sort column is used
' only after IsValidSortOrder accepts it, with the SortOrd value choosing the direction.
Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

''' <summary>
''' Uses the same table as LORRETORBudgetChallanDetails, but rows are identified by BudgetID and
''' ChallanID. ValueID is not written on insert.
''' </summary>
Public Class LORRETORBudgetChallanDetailsNew
    ''' <summary>
    ''' No method here reads or sets mlValueID; only the ValueID property touches it, and
    ''' GetBudgetDetails does not select that column.
    ''' </summary>
    Private mlValueID As Int64
    Private mlChallanID As Int64 = 0
    Private mlBudgetID As Int64 = 0
    Private mdAmount As Double = 0
#Region "Property Values"

    Public Property ValueID() As Int64
        Get
            Return Me.mlValueID
        End Get
        Set(ByVal Value As Int64)
            Me.mlValueID = Value
        End Set
    End Property


    Public Property ChallanID() As Int64
        Get
            Return Me.mlChallanID
        End Get
        Set(ByVal Value As Int64)
            Me.mlChallanID = Value
        End Set
    End Property
    Public Property BudgetID() As Int64
        Get
            Return Me.mlBudgetID
        End Get
        Set(ByVal Value As Int64)
            Me.mlBudgetID = Value
        End Set
    End Property
    Public Property Amount() As Double
        Get
            Return Me.mdAmount
        End Get
        Set(ByVal Value As Double)
            Me.mdAmount = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' A zero Amount skips the insert and returns 0 without touching the database, the same value a
    ''' failure returns. Otherwise the row is added outside any transaction and the caller's
    ''' ChallanID comes back; ChallanID 12, BudgetID 3 and Amount 100 give VALUES(12,3,100). With no
    ''' As clause the result is Object.
    ''' </summary>
    Public Function CreateBudgetDetails()

        Dim lstrSQL As String
        Try
            If Me.mdAmount <> 0 Then
                lstrSQL = " Insert Into BPPMC_ChallanBudgetDetails (ChallanID ,BudgetID,Amount "
                lstrSQL = lstrSQL & ")" & vbCrLf & "VALUES(" & Me.mlChallanID & "," & _
                Me.mlBudgetID & "," & Me.mdAmount
                lstrSQL = lstrSQL & ")" & vbCrLf
                AddData(lstrSQL, "", "DataSource")
                CreateBudgetDetails = Me.mlChallanID
            Else
                CreateBudgetDetails = 0
            End If

        Catch ex As Exception
            CreateBudgetDetails = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORBudgetChallanDetailsNew", "CreateBudgetDetails", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Loads the first row matching the flag condition into this object, and returns the matching
    ''' rows with their count in pvCNT. If no row matches, Rows(0) throws and the error is logged.
    ''' </summary>
    Public Function GetBudgetDetails(ByVal plFlag As Long, ByRef pvCNT As Integer, ByVal ParamArray pvFlagValue() As Object) As DataTable
        Dim lstrSQL As String
        Dim lDataSet As DataSet
        Try
            lstrSQL = " SELECT ChallanID, BudgetID, Amount   "
            lstrSQL = lstrSQL & " From BPPMC_ChallanBudgetDetails WHERE " & _
                      GetBudgetDetailsSQLCondition(plFlag, pvFlagValue)
            lDataSet = GetData(lstrSQL, "", Nothing, "DataSource")
            ' Count and result are set before Rows(0) is read, so on an empty match the caller
            ' still gets the empty table and a count of 0 before the error is logged.
            pvCNT = lDataSet.Tables(0).Rows.Count
            GetBudgetDetails = lDataSet.Tables(0)
            Ini_LORRETORBudgetChallanDetails(lDataSet.Tables(0).Rows(0))
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORBudgetChallanDetailsNew", "GetBudgetDetails", ex.Message)
        Finally
            If Not lDataSet Is Nothing Then
                lDataSet.Dispose()
            End If
            lDataSet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' DataRow lookup by name falls back to a case-insensitive match, so "ChallanId" finds the
    ''' ChallanID column. ValueID is left as it was.
    ''' </summary>
    Friend Sub Ini_LORRETORBudgetChallanDetails(ByVal pyDataRow As DataRow)
        Me.ChallanID = pyDataRow("ChallanId")
        Me.BudgetID = pyDataRow("BudgetID")
        Me.Amount = pyDataRow("Amount")
    End Sub
    Private Function GetBudgetDetailsSQLCondition(ByVal plFlag As Long, ByVal pvFlagValue As Object) As String

        ' Flag 1 with values 3 and 12 gives " BudgetID  = 3 AND ChallanID = 12"; any other flag
        ' leaves the result Nothing.
        Select Case plFlag
            Case 1
                GetBudgetDetailsSQLCondition = _
                " BudgetID  = " & CLng(pvFlagValue(0)) & _
                    " AND ChallanID = " & CLng(pvFlagValue(1))
        End Select
    End Function

    ''' <summary>
    ''' Only Amount changes, keyed by BudgetID and ChallanID, and unlike CreateBudgetDetails a zero
    ''' Amount is written. No result is assigned, so it returns Nothing.
    ''' </summary>
    Public Function UpdateBudgetDetails()
        Dim lbTransBegun As Boolean
        Dim lstrSQL As String
        Try
            lbTransBegun = BeginTrans("DataSource")
            lstrSQL = "UPDATE BPPMC_ChallanBudgetDetails SET "
            lstrSQL = lstrSQL & " Amount  =  " & Me.mdAmount

            lstrSQL = lstrSQL & " WHERE BudgetID = " & Me.BudgetID & " AND ChallanID = " & Me.mlChallanID
            UpdateData(lstrSQL, "DataSource")
            CommitTrans(lbTransBegun, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbTransBegun, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORBudgetChallanDetailsNew", "UpdateBudgetDetails", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' A filter left at its default, -1 for numbers or "ALL" in any letter case for text, adds no
    ''' condition. Text filters are quoted with embedded single quotes doubled, so a Type of Rent's
    ''' becomes 'Rent''s'. With only psType "Revenue" set, the query ends WHERE 1=1 AND Type =
    ''' 'Revenue' order by ID ASC, and pvCount is the number of rows returned.
    ''' </summary>
    Public Function GetBudgetMaster(ByVal plStartNo As Long, ByVal plNoElements As Long, ByRef pvCount As Long, Optional ByVal plID As Long = -1, Optional ByVal psBudgetHead As String = "ALL", Optional ByVal plBudgetCode As Long = -1, Optional ByVal psType As String = "ALL", Optional ByVal psDescription As String = "ALL", Optional ByVal plParentID As Long = -1, Optional ByVal SortOrder As String = "", Optional ByVal Orderby As SortOrd = SortOrd.ASCENDING) As DataTable
        Dim lstrSQL As String = ""
        Try
            lstrSQL = "SELECT   ID, BudgetHead, BudgetCode, Type, Description, ParentID "
            ' 1=1 lets every optional filter begin with AND whether or not an earlier one was
            ' added.
            lstrSQL = lstrSQL & " FROM CALRERA_BudgetMaster WHERE  1=1 "

            If Not plID = -1 Then
                lstrSQL = lstrSQL & " AND ID = " & plID
            End If
            If Not (UCase(psBudgetHead) = "ALL") Then
                lstrSQL = lstrSQL & " AND BudgetHead = '" & Replace(psBudgetHead, "'", "''") & "' "
            End If
            If Not plBudgetCode = -1 Then
                lstrSQL = lstrSQL & " AND BudgetCode = " & plBudgetCode
            End If

            If Not (UCase(psType) = "ALL") Then
                lstrSQL = lstrSQL & " AND Type = '" & Replace(psType, "'", "''") & "' "
            End If

            If Not (UCase(psDescription) = "ALL") Then
                lstrSQL = lstrSQL & " AND Description = '" & Replace(psDescription, "'", "''") & "' "
            End If
            If Not plParentID = -1 Then
                lstrSQL = lstrSQL & " AND ParentID = " & plParentID
            End If
            ' A blank sort column, or one the pattern rejects, falls back to ID, and the direction
            ' still follows Orderby. SortOrder "BudgetCode" with DESCENDING gives order by
            ' BudgetCode DESC.
            If Len(Trim(SortOrder)) > 0 AndAlso IsValidSortOrder(SortOrder) Then
                If Orderby = SortOrd.ASCENDING Then
                    lstrSQL = lstrSQL & " order by " & SortOrder & " ASC "
                Else
                    lstrSQL = lstrSQL & " order by " & SortOrder & " DESC "
                End If
            Else
                If Orderby = SortOrd.ASCENDING Then
                    lstrSQL = lstrSQL & " order by ID ASC"
                Else
                    lstrSQL = lstrSQL & " order by ID DESC"
                End If
            End If

            ' If any step throws, the error is logged, the result is Nothing and pvCount keeps the
            ' caller's value.
            Dim ldtData As DataTable = GetData(lstrSQL, "", Nothing, "DataSource").Tables(0)
            pvCount = ldtData.Rows.Count()
            GetBudgetMaster = ldtData
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORBudgetChallanDetailsNew", "GetBudgetMaster", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Follows GetBudgetMaster with two numeric filters and BudgetID as the fallback order. With no
    ''' As clause it returns Object, and its errors are logged under the name GetBudgetMaster.
    ''' </summary>
    Public Function GetChallanBudget(ByVal plStartNo As Long, ByVal plNoElements As Long, ByRef pvCount As Long, Optional ByVal plChallanID As Long = -1, Optional ByVal plBudgetID As Long = -1, Optional ByVal SortOrder As String = "", Optional ByVal Orderby As SortOrd = SortOrd.ASCENDING)
        Dim lstrSQL As String = ""
        Try
            lstrSQL = "SELECT   ChallanID, BudgetID, Amount    "
            lstrSQL = lstrSQL & " FROM BPPMC_ChallanBudgetDetails WHERE  1=1 "

            If Not plChallanID = -1 Then
                lstrSQL = lstrSQL & " AND ChallanID = " & plChallanID
            End If
            If Not plBudgetID = -1 Then
                lstrSQL = lstrSQL & " AND BudgetID= " & plBudgetID
            End If

            If Len(Trim(SortOrder)) > 0 AndAlso IsValidSortOrder(SortOrder) Then
                If Orderby = SortOrd.ASCENDING Then
                    lstrSQL = lstrSQL & " order by " & SortOrder & " ASC "
                Else
                    lstrSQL = lstrSQL & " order by " & SortOrder & " DESC "
                End If
            Else
                If Orderby = SortOrd.ASCENDING Then
                    lstrSQL = lstrSQL & " order by BudgetID ASC"
                Else
                    lstrSQL = lstrSQL & " order by BudgetID  DESC"
                End If
            End If

            Dim ldtData As DataTable = GetData(lstrSQL, "", Nothing, "DataSource").Tables(0)
            pvCount = ldtData.Rows.Count()
            GetChallanBudget = ldtData
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORBudgetChallanDetailsNew", "GetBudgetMaster", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Accepts one or more letters, digits, underscores, spaces, commas, periods and square
    ''' brackets, so a list such as "BudgetID, Amount" passes. The direction is appended once at the
    ''' end, so with DESCENDING that list sorts BudgetID ascending, the SQL default, and Amount
    ''' descending.
    ''' </summary>
    Private Function IsValidSortOrder(ByVal psSortOrder As String) As Boolean
        Return System.Text.RegularExpressions.Regex.IsMatch(psSortOrder, "^[A-Za-z0-9_ ,.\[\]]+$")
    End Function

    ''' <summary>
    ''' Only ASCENDING is tested for; any other value produces DESC.
    ''' </summary>
    Enum SortOrd
        ASCENDING = 0
        DESCENDING = 1
    End Enum
End Class
