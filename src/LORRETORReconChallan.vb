' Holds one row of BPPMC_ReconciliationChallan in private fields and moves it between those fields
' and the database through SQL strings built by concatenation. CreateReconciliationChallan and
' UpdateReconciliationChallan read the fields and run one statement inside a transaction on the
' DataSource connection. Both log any error instead of throwing it. GetReconciliationChallan fills
' this instance from the first matching row, while GetReconciliationChallanRecord builds new
' instances and leaves this one alone. The record lookup and the update share
' GetReconcilitionChallanSQLCondition, so each flag number selects the same rows in both.
Imports System.Data
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess

Public Class LORRETORReconChallan
    ''' <summary>
    ''' ChallanId is supplied by the caller and is not generated anywhere in this class, so set it
    ''' before calling CreateReconciliationChallan.
    ''' </summary>
    Private mlChallanId As Long = 0
    Private mlProposalID As Long = 0
    Private msChallanNo As String = Nothing
    Private msPaymentMode As String = Nothing
    Private msDraftChqNo As String = Nothing
    Private msBankName As String = Nothing
    Private msBranchName As String = Nothing
    Private msDeptType As String = Nothing
    Private mdChallanAmount As Double = 0
    ''' <summary>
    ''' Both dates start at a fixed early value rather than Date's default, and that value is what
    ''' gets written if the caller never sets them.
    ''' </summary>
    Private mdtPaymentDate As Date = New Date(1900, 1, 1)
    Private mdtReconcileDate As Date = New Date(1900, 1, 1)

    Public Property ChallanId() As Long
        Get
            Return mlChallanId
        End Get
        Set(ByVal Value As Long)
            mlChallanId = Value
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

    Public Property ChallanNo() As String
        Get
            Return msChallanNo
        End Get
        Set(ByVal Value As String)
            msChallanNo = Value
        End Set
    End Property

    Public Property PaymentMode() As String
        Get
            Return msPaymentMode
        End Get
        Set(ByVal Value As String)
            msPaymentMode = Value
        End Set
    End Property

    Public Property DraftChqNo() As String
        Get
            Return msDraftChqNo
        End Get
        Set(ByVal Value As String)
            msDraftChqNo = Value
        End Set
    End Property

    Public Property BankName() As String
        Get
            Return msBankName
        End Get
        Set(ByVal Value As String)
            msBankName = Value
        End Set
    End Property
    Public Property BranchName() As String
        Get
            Return msBranchName
        End Get
        Set(ByVal Value As String)
            msBranchName = Value
        End Set
    End Property

    Public Property ChallanAmount() As Double
        Get
            Return mdChallanAmount
        End Get
        Set(ByVal Value As Double)
            mdChallanAmount = Value
        End Set
    End Property

    Public Property PaymentDate() As Date
        Get
            Return mdtPaymentDate
        End Get
        Set(ByVal Value As Date)
            mdtPaymentDate = Value
        End Set
    End Property

    Public Property ReconcileDate() As Date
        Get
            Return mdtReconcileDate
        End Get
        Set(ByVal Value As Date)
            mdtReconcileDate = Value
        End Set
    End Property
    Public Property DeptType() As String
        Get
            Return msDeptType
        End Get
        Set(ByVal Value As String)
            msDeptType = Value
        End Set
    End Property
    ''' <summary>
    ''' Inserts the current field values as one new row inside a transaction. It returns ChallanId
    ''' as the caller set it, or 0 when anything throws; the failure is rolled back and logged, not
    ''' rethrown.
    ''' </summary>
    Public Function CreateReconciliationChallan()
        Dim lbTransBegun As Boolean
        Dim lsSql As String
        Dim llSrNo As Long
        Try
            ' The flag returned by BeginTrans is passed on to CommitTrans and RollBackTrans, so
            ' both ends refer to the same transaction attempt.
            lbTransBegun = BeginTrans("DataSource")
            lsSql = "INSERT INTO BPPMC_ReconciliationChallan( [Sr.No], ChallanId, ProposalID, ChallanNo, PaymentMode, " & _
                        vbCrLf & " DraftChqNo, BankName, BranchName, ChallanAmount, PaymentDate, " & _
                        vbCrLf & " ReconcileDate, DeptType"
            ' The values must follow the column list above one for one. Strings and dates go
            ' through GetQuote, while the ids and the amount are concatenated as bare numbers.
            lsSql = lsSql & ")" & vbCrLf & _
                    "VALUES(" & llSrNo & "," & mlChallanId & "," & mlProposalID & "," & _
                    vbCrLf & GetQuote(msChallanNo, False) & "," & vbCrLf & GetQuote(msPaymentMode, False) & "," & GetQuote(msDraftChqNo, False) & "," & vbCrLf & _
                            GetQuote(msBankName, False) & "," & GetQuote(msBranchName, False) & "," & vbCrLf & mdChallanAmount & "," & _
                            GetQuote(mdtPaymentDate, False) & "," & vbCrLf & _
                            GetQuote(mdtReconcileDate, False) & "," & GetQuote(msDeptType, False)
            lsSql = lsSql & ")" & vbCrLf
            ' BPPMC_IdentityTable is passed to AddData with the statement, but its result is not
            ' used; the return value still comes from mlChallanId.
            AddData(lsSql, "BPPMC_IdentityTable", "DataSource")
            CommitTrans(lbTransBegun, "DataSource")
            Return mlChallanId
        Catch ex As Exception
            Call RollBackTrans(lbTransBegun, "DataSource")
            ' Assigning the function name makes the return value 0, which callers can tell apart
            ' from a real id as long as real ids are non-zero.
            CreateReconciliationChallan = 0
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORReconciliationChallan ", "CreateReconiliationChallan", ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Loads the first row for the given proposal into this instance and returns Nothing. SortOrder
    ''' gives the ORDER BY column list, and Orderby gives its direction.
    ''' </summary>
    Public Function GetReconciliationChallan(ByVal mliProposalID As Long, _
                                    Optional ByVal SortOrder As String = "", _
                                    Optional ByVal Orderby As SortOrderEnum = SortOrderEnum.ASCENDING)
        Dim lsSQL As String
        lsSQL = "SELECT  [Sr.No], ChallanId, ProposalID, ChallanNo, PaymentMode, " & vbCrLf & " DraftChqNo, BankName, BranchName, ChallanAmount, PaymentDate, " & vbCrLf & " ReconcileDate, DeptType"
        lsSQL = lsSQL & " FROM BPPMC_ReconciliationChallan WHERE ProposalID = " & mliProposalID
        ' SortOrder is used only when it is non-blank and contains nothing but word characters,
        ' spaces, square brackets, dots and commas. For example, "ChallanNo, [Sr.No]" is accepted,
        ' while "ChallanNo;x" fails the pattern and the query falls back to ordering by ChallanId.
        ' An Orderby outside the two enum values adds no ORDER BY at all.
        If Len(Trim(SortOrder)) <> 0 AndAlso Regex.IsMatch(SortOrder, "^[\w\s\[\].,]+$") Then
            If Orderby = SortOrderEnum.ASCENDING Then
                lsSQL = lsSQL & " order by " & SortOrder & " ASC"
            ElseIf Orderby = SortOrderEnum.DESCENDING Then
                lsSQL = lsSQL & " order by " & SortOrder & " DESC"
            End If
        Else
            If Orderby = SortOrderEnum.ASCENDING Then
                lsSQL = lsSQL & " order by ChallanId ASC"
            ElseIf Orderby = SortOrderEnum.DESCENDING Then
                lsSQL = lsSQL & " order by ChallanId DESC"
            End If
        End If

        ' Any exception, including a proposal with no rows, is caught and ignored. The fields keep
        ' their earlier values, apart from any that Ini_ReconciliationChallan had already assigned
        ' before a failing column.
        Try
            Dim lyDataset As DataSet = GetData(lsSQL, "", Nothing, "DataSource")
            ' Only the first row after sorting is used, so the sort order decides which challan
            ' this instance ends up holding.
            Call Ini_ReconciliationChallan(lyDataset.Tables(0).Rows(0))
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Returns an array of new instances when the condition matches more than one row and a single
    ''' instance otherwise, so callers must check which type came back. With no rows, Rows(0) throws
    ''' and nothing here catches it.
    ''' </summary>
    Public Function GetReconciliationChallanRecord(ByVal plFlag As Long, ByVal ParamArray pvFlagValue() As Object)
        Dim i As Long
        Dim lsSQL As String
        Dim lyDataRow As DataRow
        lsSQL = "SELECT  [Sr.No], ChallanId, ProposalID, ChallanNo, PaymentMode, " & vbCrLf & " DraftChqNo, BankName, BranchName, ChallanAmount, PaymentDate, " & vbCrLf & " ReconcileDate, DeptType"
        ' pvFlagValue is passed on as one array; GetReconcilitionChallanSQLCondition decides how
        ' many values each flag reads from it.
        lsSQL &= " FROM BPPMC_ReconciliationChallan WHERE " & GetReconcilitionChallanSQLCondition(plFlag, pvFlagValue)
        Dim lyDataset As DataSet = GetData(lsSQL, "", Nothing, "DataSource")

        If lyDataset.Tables(0).Rows.Count > 1 Then
            Dim lyReconChallans() As LORRETORReconChallan
            i = 0
            For Each lyDataRow In lyDataset.Tables(0).Rows
                ' ReDim Preserve grows the array by one slot per row and keeps the instances
                ' already built, so three rows end with indexes 0 to 2.
                ReDim Preserve lyReconChallans(i)
                lyReconChallans(i) = New LORRETORReconChallan()
                With lyReconChallans(i)
                    ' The row is indexed as ChallanID while the query selects ChallanId.
                    ' DataColumnCollection falls back to a case-insensitive match, so both name
                    ' the same column.
                    .ChallanId = lyDataRow("ChallanID")
                    .ProposalID = lyDataRow("ProposalID")
                    .ChallanNo = lyDataRow("ChallanNo")
                    .PaymentMode = lyDataRow("PaymentMode")
                    .DraftChqNo = lyDataRow("DraftChqNo")
                    .BankName = lyDataRow("BankName")
                    .BranchName = lyDataRow("BranchName")
                    .DeptType = lyDataRow("DeptType")
                    .ChallanAmount = lyDataRow("ChallanAmount")
                    .PaymentDate = lyDataRow("PaymentDate")
                    .ReconcileDate = lyDataRow("ReconcileDate")
                End With
                i = i + 1
            Next
            lyDataRow = Nothing
            Return lyReconChallans
        Else
            Dim lyReconChallan As New LORRETORReconChallan()
            lyDataRow = lyDataset.Tables(0).Rows(0)
            With lyReconChallan
                .ChallanId = lyDataRow("ChallanID")
                .ProposalID = lyDataRow("ProposalID")
                .ChallanNo = lyDataRow("ChallanNo")
                .PaymentMode = lyDataRow("PaymentMode")
                .DraftChqNo = lyDataRow("DraftChqNo")
                .BankName = lyDataRow("BankName")
                .BranchName = lyDataRow("BranchName")
                .DeptType = lyDataRow("DeptType")
                .ChallanAmount = lyDataRow("ChallanAmount")
                .PaymentDate = lyDataRow("PaymentDate")
                .ReconcileDate = lyDataRow("ReconcileDate")
            End With
            Return lyReconChallan
        End If
    End Function


    ''' <summary>
    ''' Copies one DataRow straight into the fields in the order listed. Every selected column must
    ''' be present and convertible to its field's type.
    ''' </summary>
    Friend Sub Ini_ReconciliationChallan(ByVal ayDataRow As DataRow)
        mlChallanId = ayDataRow("ChallanID")
        mlProposalID = ayDataRow("ProposalID")
        msChallanNo = ayDataRow("ChallanNo")
        msPaymentMode = ayDataRow("PaymentMode")
        msDraftChqNo = ayDataRow("DraftChqNo")
        msBankName = ayDataRow("BankName")
        msBranchName = ayDataRow("BranchName")
        msDeptType = ayDataRow("DeptType")
        mdChallanAmount = ayDataRow("ChallanAmount")
        mdtPaymentDate = ayDataRow("PaymentDate")
        mdtReconcileDate = ayDataRow("ReconcileDate")
    End Sub
    ''' <summary>
    ''' Overwrites every column, including ChallanId and ProposalID, in all rows matched by the flag
    ''' condition. Flag 1 targets one challan. Flag 2 matches every challan of the proposal, so each
    ''' of them receives identical values. Errors are rolled back and logged, not thrown.
    ''' </summary>
    Public Function UpdateReconciliationChallan(ByVal plFlag As Long, ByVal ParamArray pvFlagValue() As Object)

        Dim lsSql As String
        Dim lbTransBegun As Boolean
        Try
            lbTransBegun = BeginTrans("DataSource")
            lsSql = "UPDATE BPPMC_ReconciliationChallan SET "
            lsSql = lsSql & " ChallanId = " & mlChallanId & "," & vbCrLf & " ProposalID = " & mlProposalID & "," & vbCrLf & " ChallanNo = " & GetQuote(msChallanNo, False) & "," & vbCrLf & " PaymentMode = " & GetQuote(msPaymentMode, False) & "," & vbCrLf & " DraftChqNo = " & GetQuote(msDraftChqNo, False) & "," & vbCrLf & " BankName = " & GetQuote(msBankName, False) & "," & vbCrLf & " BranchName = " & GetQuote(msBranchName, False) & "," & vbCrLf & " ChallanAmount = " & mdChallanAmount & "," & vbCrLf & " PaymentDate = " & GetQuote(mdtPaymentDate, False) & "," & vbCrLf & " ReconcileDate = " & GetQuote(mdtReconcileDate, False) & "," & vbCrLf & " DeptType = " & GetQuote(msDeptType, False)
            lsSql = lsSql & " WHERE " & GetReconcilitionChallanSQLCondition(plFlag, pvFlagValue)
            UpdateData(lsSql, "DataSource")
            CommitTrans(lbTransBegun, "DataSource")
        Catch ex As Exception
            Call RollBackTrans(lbTransBegun, "DataSource")
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORReconciliationChallan ", "UpdateReconiliationChallan", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns a flag and its values into a WHERE condition. Flag 1 with (12, 5) gives "ProposalID =
    ''' 12 AND ChallanID = 5", and flag 2 with (12) gives "ProposalID = 12". CLng converts each
    ''' value, so a non-numeric value throws before any SQL runs; any other flag returns Nothing.
    ''' </summary>
    Private Function GetReconcilitionChallanSQLCondition(ByVal plFlag As Long, ByVal pvFlagValue As Object) As String
        Select Case plFlag
            Case 1
                GetReconcilitionChallanSQLCondition = "ProposalID = " & CLng(pvFlagValue(0))
                GetReconcilitionChallanSQLCondition = GetReconcilitionChallanSQLCondition & " AND ChallanID = " & CLng(pvFlagValue(1))
            Case 2
                GetReconcilitionChallanSQLCondition = "ProposalID = " & CLng(pvFlagValue(0))
        End Select
    End Function

End Class
