' Maps one row of BPPMC_ChallanBudgetDetails onto four fields and reads or writes it on the
' "DataSource" connection through the shared data-access helpers, pasting the field values into
' SQL text. GetBudgetChallanDetails fills the fields through Ini_BudgetChallanDetails, and
' UpdateBudgetChallanDetails then finds the row again by ValueID and ChallanID, so those two must
' be loaded or set before an update. Insert and update each run in a transaction that is rolled
' back if any step throws.
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess

Public Class LORRETORBudgetChallanDetails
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
    ''' Writes all four fields, ValueID included, as one new row. Returns the ChallanID the caller
    ''' set rather than anything produced by the insert, and 0 after a rollback, with no error
    ''' logged. ValueID 5, ChallanID 12, BudgetID 3 and Amount 250 give VALUES(5, 12,3,250).
    ''' </summary>
    Public Function CreateBudgetChallanDetails() As Int64

        Dim lbTransBegun As Boolean
        Dim lstrSQL As String
        Try
            lbTransBegun = BeginTrans("DataSource")
            lstrSQL = " Insert Into BPPMC_ChallanBudgetDetails (ValueID, ChallanID ,BudgetID,Amount "
            lstrSQL = lstrSQL & ")" & vbCrLf & "VALUES(" & Me.mlValueID & ", " & Me.mlChallanID & "," & _
            Me.mlBudgetID & "," & Me.mdAmount
            lstrSQL = lstrSQL & ")" & vbCrLf

            ' The value AddData returns is not kept.
            AddData(lstrSQL, "BPPMC_IdentityTable", "DataSource")

            CommitTrans(lbTransBegun, "DataSource")
            CreateBudgetChallanDetails = Me.mlChallanID
        Catch ex As Exception
            RollBackTrans(lbTransBegun, "DataSource")
            CreateBudgetChallanDetails = 0
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Loads the first matching row into this object and returns this object. piValueID comes
    ''' back as the ValueID of the row found. If no row matches, Rows(0) throws, the error is
    ''' logged, piValueID comes back 0 and the fields keep their earlier values.
    ''' </summary>
    Public Function GetBudgetChallanDetails(ByVal plFlag As Long, ByRef piValueID As Integer, ByVal ParamArray pvFlagValue() As Object) As LORRETORBudgetChallanDetails
        Dim lstrSQL As String
        Dim lDataSet As DataSet
        ' Both are set before the Try, so every exit path, including a failure while building the
        ' condition, leaves a result in place.
        piValueID = 0
        GetBudgetChallanDetails = Me
        Try
            lstrSQL = " SELECT ValueID, ChallanID, BudgetID, Amount "
            ' A flag other than 1 gets Nothing from the condition helper, which leaves the WHERE
            ' clause empty.
            lstrSQL = lstrSQL & " From BPPMC_ChallanBudgetDetails WHERE " & _
                      GetBudgetChallanDetailsSQLCondition(plFlag, pvFlagValue)
            lDataSet = GetData(lstrSQL, "", Nothing, "DataSource")
            Ini_BudgetChallanDetails(lDataSet.Tables(0).Rows(0))
            piValueID = Me.mlValueID
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORBudgetChallanDetails", "GetBudgetChallanDetails", ex.Message)
        Finally
            ' lDataSet stays Nothing when the condition helper or GetData throws, hence the check
            ' before Dispose.
            If Not lDataSet Is Nothing Then
                lDataSet.Dispose()
            End If
            lDataSet = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Flag 1 reads ValueID and ChallanID from the first two values, in that order. Only
    ''' flag 1 is handled, and any other flag returns Nothing.
    ''' </summary>
    Private Function GetBudgetChallanDetailsSQLCondition(ByVal plFlag As Long, ByVal pvFlagValue As Object) As String

        ' Flag 1 with values 7 and 12 gives " ValueID  = 7 AND ChallanID = 12". CLng throws on a
        ' value it cannot convert, and indexing throws when fewer than two values are passed; both
        ' surface in the caller's Try and are logged there.
        Select Case plFlag
            Case 1
                GetBudgetChallanDetailsSQLCondition = _
                " ValueID  = " & CLng(pvFlagValue(0)) & _
                    " AND ChallanID = " & CLng(pvFlagValue(1))
        End Select
    End Function


    ''' <summary>
    ''' Only BudgetID and Amount are written, because ValueID and ChallanID form the WHERE key and
    ''' cannot be changed here. No result is assigned, so it returns Nothing; errors are logged
    ''' under the name UpdateBudgetDetails.
    ''' </summary>
    Public Function UpdateBudgetChallanDetails()
        Dim lbTransBegun As Boolean
        Dim lstrSQL As String
        Try
            lbTransBegun = BeginTrans("DataSource")
            lstrSQL = "UPDATE BPPMC_ChallanBudgetDetails SET "
            lstrSQL = lstrSQL & " BudgetID = " & _
                                Me.mlBudgetID & _
                            ", Amount = " & Me.mdAmount
            lstrSQL = lstrSQL & " WHERE ValueID = " & Me.mlValueID & _
                                 " AND ChallanID = " & Me.mlChallanID
            UpdateData(lstrSQL, "DataSource")
            CommitTrans(lbTransBegun, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbTransBegun, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORBudgetChallanDetails", "UpdateBudgetDetails", ex.Message)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Fields are assigned one at a time, so a null or unconvertible column throws partway through
    ''' and the fields already copied keep their new values.
    ''' </summary>
    Friend Sub Ini_BudgetChallanDetails(ByVal pyDataRow As DataRow)

        Me.mlValueID = pyDataRow("ValueID")
        Me.mlBudgetID = pyDataRow("BudgetID")
        Me.mlChallanID = pyDataRow("ChallanID")
        Me.mdAmount = pyDataRow("Amount")

    End Sub
End Class
