' Maps one row of BPPMC_TemplateChallan onto private fields and back. CreateLORRETORChallan
' inserts a header under a newly drawn ID. UpdateLORRETORChallan rewrites an existing header.
' GetLORRETORChallan builds a filtered, sorted SELECT and loads the first row it returns through
' Ini_GetPMChallan. All four work on the same fields behind the properties, so callers set
' properties before Create or Update and read them after Get. Both write methods derive a budget
' head type from ChallanType, hand it and the challan ID to the details object, and commit or roll
' back on the "DataSource" connection.
Option Strict Off
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
''' <summary>
''' One fee slip header for a building-plan proposal, with its detail lines held in
''' moLORRETORChallanDetails and saved together with it.
''' </summary>
Public Class LORRETORChallan

    '-----------------------------------------------
    Private moLORRETORChallanDetails As New LORRETORChallanDetails
    '-----------------------------------------------

    Private msBCP_No As String = Nothing
    Private msArea As String = Nothing
    Private msOwner_Name As String = Nothing
    Private msArchitect_Name As String = Nothing
    Private msAddress As String = Nothing
    ''' <summary>
    ''' Defaults to the date the object is constructed, so a new slip carries today's date unless
    ''' the caller sets ChallanDate.
    ''' </summary>
    Private mdtChallanDate As Date = Today
    Private msDeptType As String = Nothing
    Private msPaymentMode As String = Nothing
    Private msChqDDNo As String = Nothing
    Private msBranchName As String = Nothing
    Private msBankName As String = Nothing
    Private msChallanType As String = Nothing
    Private msChallanNo As String = Nothing

    Private miCreatorClsId As Integer = 0
    ''' <summary>
    ''' Stays 0 until Create assigns an ID from GetNextID or Ini_GetPMChallan loads one. Update
    ''' skips the detail lines while it is 0.
    ''' </summary>
    Private mlChallanID As Long = 0
    Private mlProposalID As Long = 0
    Private mlCreatorID As Long = 0
    ''' <summary>
    ''' CreatedOn and LastModified both start as today. Update writes them back unchanged unless the
    ''' caller sets them, so LastModified is only as current as the caller makes it.
    ''' </summary>
    Private mdtCreatedOn As Date = Today
    Private mdtLastModified As Date = Today
    ''' <summary>
    ''' Unless set, PaymentDate is saved as 01/01/1900, which the query counts as unpaid.
    ''' </summary>
    Private mdtPaymentDate As Date = #1/1/1900#
    ''' <summary>
    ''' Both totals are concatenated into the SQL as bare numbers, with no quoting, in Create and
    ''' Update alike.
    ''' </summary>
    Private mdTotalChallanAmount As Double = 0
    Private mdTotalRadaRodaCharges As Double = 0
    Public Property TotalRadaRodaCharges() As Double
        Get
            Return mdTotalRadaRodaCharges
        End Get
        Set(ByVal Value As Double)
            mdTotalRadaRodaCharges = Value
        End Set
    End Property
    Public Property TotalChallanAmount() As Double
        Get
            Return mdTotalChallanAmount
        End Get
        Set(ByVal Value As Double)
            mdTotalChallanAmount = Value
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
    Public Property LastModifiedDate() As Date
        Get
            Return mdtLastModified
        End Get
        Set(ByVal Value As Date)
            mdtLastModified = Value
        End Set
    End Property
    Public Property CreatedOnDate() As Date
        Get
            Return mdtCreatedOn
        End Get
        Set(ByVal Value As Date)
            mdtCreatedOn = Value
        End Set
    End Property
    Public Property ChallanDate() As Date
        Get
            Return mdtChallanDate
        End Get
        Set(ByVal Value As Date)
            mdtChallanDate = Value
        End Set
    End Property
    Public Property CreatorID() As Long
        Get
            Return mlCreatorID
        End Get
        Set(ByVal Value As Long)
            mlCreatorID = Value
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
    Public Property ChallanID() As Long
        Get
            Return mlChallanID
        End Get
        Set(ByVal Value As Long)
            mlChallanID = Value
        End Set
    End Property

    Public Property CreatorClassID() As Integer
        Get
            Return miCreatorClsId
        End Get
        Set(ByVal Value As Integer)
            miCreatorClsId = Value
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
    Public Property ChallanType() As String
        Get
            Return msChallanType
        End Get
        Set(ByVal Value As String)
            msChallanType = Value
        End Set
    End Property
    Public Property ChequeOrDDNo() As String
        Get
            Return msChqDDNo
        End Get
        Set(ByVal Value As String)
            msChqDDNo = Value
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

    Public Property PaymentMode() As String
        Get
            Return msPaymentMode
        End Get
        Set(ByVal Value As String)
            msPaymentMode = Value
        End Set
    End Property
    Public Property BPCNo() As String
        Get
            Return msBCP_No
        End Get
        Set(ByVal Value As String)
            msBCP_No = Value
        End Set
    End Property
    Public Property Area() As String
        Get
            Return msArea
        End Get
        Set(ByVal Value As String)
            msArea = Value
        End Set
    End Property
    Public Property Owner() As String
        Get
            Return msOwner_Name
        End Get
        Set(ByVal Value As String)
            msOwner_Name = Value
        End Set
    End Property
    Public Property Architech() As String
        Get
            Return msArchitect_Name
        End Get
        Set(ByVal Value As String)
            msArchitect_Name = Value
        End Set
    End Property
    Public Property Address() As String
        Get
            Return msAddress
        End Get
        Set(ByVal Value As String)
            msAddress = Value
        End Set
    End Property
    Public Property DepartmentType() As String
        Get
            Return msDeptType
        End Get
        Set(ByVal Value As String)
            msDeptType = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts as a new empty details object. Assigning a different one replaces what Create and
    ''' Update will save, because both act on whatever object this field holds at call time.
    ''' </summary>
    Public Property ChallanDetails() As LORRETORChallanDetails
        Get
            Return moLORRETORChallanDetails
        End Get
        Set(ByVal Value As LORRETORChallanDetails)
            moLORRETORChallanDetails = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the new ChallanId, or 0 when any step throws. The ID is drawn first and given to
    ''' both the details object and this header before anything is written, so details and header
    ''' share it.
    ''' </summary>
    Public Function CreateLORRETORChallan()
        Dim bIsBeginTrans As Boolean
        Dim llNewId As Long
        Dim lsSql As String

        Try
            ' Every write below happens between this BeginTrans and the CommitTrans. The Catch
            ' rolls back the same "DataSource" connection, so a failure in either the detail save
            ' or the header insert undoes the work done so far.
            bIsBeginTrans = BeginTrans("DataSource")
            ' Get The ID
            llNewId = GetNextID("BPPMC_TemplateChallan", "")

            ' The details object needs the ID before CreateChallanDetails runs, because the
            ' details are saved ahead of the header row.
            moLORRETORChallanDetails.ChallanID = llNewId

            ChallanID = llNewId

            ' The 22 column names here must stay in the same order as the 22 values appended
            ' below. Adding or moving a column means changing both lists in step.
            lsSql = "INSERT INTO BPPMC_TemplateChallan( BCP_No, Area, Owner_Name, Architect_Name, Address, DeptType, " & vbCrLf & _
            " ChallanId, ProposalID, CreatedOn, LastModified, CreatorClsId, " & vbCrLf & _
            " CreatorId, ChallanNo, Challandate, ChallanType, TotalChallanAmount, TotalRadaRodaCharges ," & vbCrLf & _
            " PaymentMode, ChqDDNo, BranchName, BankName, PaymentDate"

            ' Text and date values go through GetQuote. IDs, CreatorClsId and the two totals are
            ' appended unquoted.
            lsSql = lsSql + ")" & vbCrLf & "VALUES(" & GetQuote(msBCP_No, False) & "," & GetQuote(msArea, False)
            lsSql = lsSql + "," & vbCrLf & GetQuote(msOwner_Name, False) & "," & GetQuote(msArchitect_Name, False)
            lsSql = lsSql + "," & vbCrLf & GetQuote(msAddress, False) & "," & GetQuote(msDeptType, False) & ","

            lsSql = lsSql & mlChallanID & "," & mlProposalID & "," _
                            & GetQuote(mdtCreatedOn, False)
            lsSql = lsSql & "," & vbCrLf & GetQuote(mdtLastModified, False) & "," & miCreatorClsId & "," _
                            & mlCreatorID
            lsSql = lsSql & "," & vbCrLf & GetQuote(msChallanNo, False) & "," & GetQuote(mdtChallanDate, False) & "," & GetQuote(msChallanType, False)
            lsSql = lsSql & "," & vbCrLf & mdTotalChallanAmount & "," & mdTotalRadaRodaCharges & "," & GetQuote(msPaymentMode, False) & "," & GetQuote(msChqDDNo, False)
            lsSql = lsSql & "," & vbCrLf & GetQuote(msBranchName, False) & "," & GetQuote(msBankName, False) & "," & GetQuote(mdtPaymentDate, False)
            lsSql = lsSql & ")" & vbCrLf
            ' ChallanType is trimmed and upper-cased first. For example, " gnc" becomes "GNC" and
            ' selects head type "G", while "rc" becomes "RC" and selects "R". Any other non-blank
            ' value matches no case and leaves BudgetHeadType as the details object already held
            ' it.
            Select Case Trim(UCase(ChallanType))
                Case "NC", "RC", "NA", "AN"
                    moLORRETORChallanDetails.BudgetHeadType = "R"
                Case "GNC", "GRC", "GNA", "GAN"
                    moLORRETORChallanDetails.BudgetHeadType = "G"
                ' A Nothing or blank ChallanType trims to an empty string. VB string comparison
                ' treats that as equal to Nothing, so an unset type falls back to head type "R".
                Case Nothing
                    moLORRETORChallanDetails.BudgetHeadType = "R"
            End Select
            moLORRETORChallanDetails.ChallanID = ChallanID
            ' The details are written before the header insert on the next statement. Both run
            ' inside the open transaction, so an error in either reaches the same rollback.
            moLORRETORChallanDetails.CreateChallanDetails()

            AddData(lsSql, "BPPMC_IdentityTable", "DataSource")

            CommitTrans(True, "DataSource")

            ' mlChallanID was set from llNewId through the ChallanID property, so this returns the
            ' ID just inserted.
            CreateLORRETORChallan = mlChallanID

        Catch ex As Exception
            ' On any exception, the transaction is rolled back and the message is logged under
            ' this method's name. Returning 0 is the only failure signal the caller gets, since
            ' the exception is not rethrown.
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORChallan", "CreateLORRETORChallan", ex.Message)
            CreateLORRETORChallan = 0
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Rewrites every header column of the row matching ChallanId, then updates the detail lines,
    ''' all in one transaction that is rolled back on any error. Returns True, or False after a
    ''' rollback.
    ''' </summary>
    Public Function UpdateLORRETORChallan()
        ' Every column is overwritten from the current fields, including CreatedOn, PaymentDate
        ' and the text fields. A caller should therefore load the full record first, for example
        ' with GetLORRETORChallan. Otherwise unset fields store their defaults (today, 01/01/1900
        ' or Nothing) over the saved values.
        Dim bIsBeginTrans As Boolean
        Dim lsSql As String
        Try
            bIsBeginTrans = BeginTrans("DataSource")

            lsSql = "UPDATE BPPMC_TemplateChallan SET "

            ' ChallanId is set to the same value the WHERE clause matches on, so the row's key is
            ' left as it was.
            lsSql = lsSql & " ChallanId = " & mlChallanID & "," & vbCrLf & " ProposalID = " & mlProposalID & "," & vbCrLf & " CreatedOn = " & GetQuote(mdtCreatedOn, False)
            lsSql = lsSql & "," & vbCrLf & " LastModified = " & GetQuote(mdtLastModified, False) & "," & vbCrLf & " CreatorClsId = " & miCreatorClsId & "," & vbCrLf & " CreatorId = " & mlCreatorID
            lsSql = lsSql & "," & vbCrLf & " ChallanNo = " & GetQuote(msChallanNo, False) & "," & vbCrLf & " Challandate = " & GetQuote(mdtChallanDate, False) & "," & vbCrLf & " ChallanType = " & GetQuote(msChallanType, False)
            lsSql = lsSql & "," & vbCrLf & " TotalChallanAmount = " & mdTotalChallanAmount & "," & vbCrLf & " TotalRadaRodaCharges = " & mdTotalRadaRodaCharges & "," & vbCrLf & " PaymentMode = " & GetQuote(msPaymentMode, False)
            lsSql = lsSql & "," & vbCrLf & " ChqDDNo = " & GetQuote(msChqDDNo, False) & "," & vbCrLf & " BranchName = " & GetQuote(msBranchName, False) & "," & vbCrLf & " BankName = " & GetQuote(msBankName, False)
            ' Writing 01/01/1900 here marks the slip unpaid again for GetLORRETORChallan's payment
            ' filters.
            lsSql = lsSql & "," & vbCrLf & " PaymentDate = " & GetQuote(mdtPaymentDate, False)
            lsSql = lsSql & "," & vbCrLf & " BCP_No = " & GetQuote(msBCP_No, False) & "," & vbCrLf & " Area = " & GetQuote(msArea, False) & "," & vbCrLf & " Owner_Name = " & GetQuote(msOwner_Name, False)
            lsSql = lsSql & "," & vbCrLf & " Architect_Name = " & GetQuote(msArchitect_Name, False) & "," & vbCrLf & " Address = " & GetQuote(msAddress, False) & "," & vbCrLf & " DeptType = " & GetQuote(msDeptType, False)

            ' Only the row whose ChallanId equals the current field is changed. The header
            ' statement carries no check on how many rows it touched.
            lsSql = lsSql + " WHERE ChallanId = " & mlChallanID
            ' UPDATE Line 
            UpdateData(lsSql, "DataSource")
            ' Unlike Create, a blank or unknown ChallanType has no fallback here, so
            ' BudgetHeadType keeps whatever value the details object already held.
            Select Case Trim(UCase(ChallanType))
                Case "NC", "RC", "NA", "AN"
                    moLORRETORChallanDetails.BudgetHeadType = "R"
                Case "GNC", "GRC", "GNA", "GAN"
                    moLORRETORChallanDetails.BudgetHeadType = "G"
            End Select
            UpdateData(lsSql, "DataSource")

            ' With ChallanID 0 the detail lines are left untouched, while the header statement
            ' still runs with ChallanId = 0.
            If (ChallanID <> 0) Then
                moLORRETORChallanDetails.ChallanID = ChallanID
                moLORRETORChallanDetails.UpdateChallanDetails(1, mlChallanID)
            End If

            CommitTrans(True, "DataSource")
            ' True is returned only after the commit, and False is returned after a rollback.
            UpdateLORRETORChallan = True

        Catch ex As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORChallan", "UpdateLORRETORChallan", ex.Message)
            UpdateLORRETORChallan = False
        Finally

        End Try
    End Function
    ''' <summary>
    ''' The mlProposalID parameter hides the field of the same name inside this method, so every
    ''' filter uses the argument. pvCount is ByRef and receives the number of rows matched. The
    ''' method keeps the first row's values in the object's fields.
    ''' </summary>
    Public Function GetLORRETORChallan(ByVal plStartNo As Long, ByVal plNoElements As Long _
                               , Optional ByRef pvCount As Long = 0 _
                               , Optional ByVal mlProposalID As Long = 0 _
                               , Optional ByVal psChallanType As String = "ALL" _
                               , Optional ByVal psChallanNo As String = "ALL" _
                               , Optional ByVal pdtFromDate As Date = #1/1/1900# _
                               , Optional ByVal pdtToDate As Date = #1/1/1900# _
                               , Optional ByVal miPaymentDue As Integer = 0 _
                               , Optional ByVal psDeptType As String = "BP" _
                               , Optional ByVal psSortOnColumn As String = "" _
                               , Optional ByVal SortBy As SortOrder = SortOrder.Ascending)

        Dim loDataSet As DataSet
        Dim lsSql As String
        Try

            lsSql = "SELECT   BCP_No, Area, Owner_Name, Architect_Name, Address, DeptType, " & vbCrLf & _
            " ChallanId, ProposalID, CreatedOn, LastModified, CreatorClsId, " & vbCrLf & _
            " CreatorId, ChallanNo, Challandate, ChallanType, TotalChallanAmount, TotalRadaRodaCharges," & vbCrLf & _
            " PaymentMode, ChqDDNo, BranchName, BankName, PaymentDate"

            ' For proposal 0 the clause "(ProposalID = 0 OR 1=1) AND" is always true and ends with
            ' a dangling AND. The next condition must therefore be appended without its own AND.
            ' The later branches test mlProposalID = 0 and the "ALL" arguments to decide whether
            ' to prefix " AND".
            If (mlProposalID <> 0) Then
                lsSql = lsSql & " FROM BPPMC_TemplateChallan WHERE ProposalID = " & mlProposalID
            ElseIf (mlProposalID = 0) Then
                lsSql = lsSql & " FROM BPPMC_TemplateChallan WHERE (ProposalID = " & mlProposalID & " OR 1=1) AND "
            End If

            If Not psChallanType = "ALL" Then
                ' A comma marks a list. For example, "NC,RC" has any single quotes doubled, then
                ' goes through GetComma, and the result is placed inside ChallanType in(...). A
                ' value without a comma becomes a single quoted equality.
                If InStr(1, psChallanType, ",") > 0 Then
                    psChallanType = GetComma(Replace(psChallanType, "'", "''"))
                    If (mlProposalID = 0) Then
                        lsSql = lsSql & " ChallanType in(" & psChallanType & ")"
                    Else
                        lsSql = lsSql & " AND ChallanType in(" & psChallanType & ")"
                    End If

                Else
                    If (mlProposalID = 0) Then
                        lsSql = lsSql & " ChallanType =  '" & Replace(psChallanType, "'", "''") & "'"
                    Else
                        lsSql = lsSql & " AND ChallanType =  '" & Replace(psChallanType, "'", "''") & "'"
                    End If
                End If

            End If
            If Not psChallanNo = "ALL" Then
                If InStr(1, psChallanNo, ",") > 0 Then
                    psChallanNo = GetComma(Replace(psChallanNo, "'", "''"))
                    ' The ChallanNo condition opens the clause only when nothing before it did,
                    ' which means proposal 0 and ChallanType "ALL". In every other case an earlier
                    ' condition already follows the AND, so this one needs its own.
                    If mlProposalID = 0 And psChallanType = "ALL" Then
                        lsSql = lsSql & " ChallanNo in(" & psChallanNo & ")"
                    Else
                        lsSql = lsSql & " AND ChallanNo in(" & psChallanNo & ")"
                    End If

                Else
                    If mlProposalID = 0 And psChallanType = "ALL" Then
                        lsSql = lsSql & " ChallanNo =  '" & Replace(psChallanNo, "'", "''") & "'"
                    Else
                        lsSql = lsSql & " AND ChallanNo =  '" & Replace(psChallanNo, "'", "''") & "'"
                    End If
                End If
            End If
            '--- If Fromdate is Blank set Fromdate as 01/01/1900
            If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = CDate("01/01/1900")
            '--- If Todate is Blank (01/01/1900) set Todate as Todays date
            If pdtToDate = #1/1/1900# Then pdtToDate = Today

            ' The date range is always added. For example, with proposal 0, both filters "ALL" and
            ' default dates, the query becomes "... OR 1=1) AND CONVERT(datetime,ChallanDate)
            ' BETWEEN '1/1/1900' AND '<today>'". The dates are inserted in their string form.
            If mlProposalID = 0 And psChallanType = "ALL" And psChallanNo = "ALL" Then
                lsSql = lsSql & " CONVERT(datetime,ChallanDate) BETWEEN '" & pdtFromDate & "' AND '" & pdtToDate & "'"
            Else
                lsSql = lsSql & " AND CONVERT(datetime,ChallanDate) BETWEEN '" & pdtFromDate & "' AND '" & pdtToDate & "'"
            End If

            ' PaymentDate 01/01/1900 marks an unpaid slip. 0 returns unpaid slips, 1 paid ones, 2
            ' adds no payment filter, and 3 returns paid slips not yet in
            ' BPPMC_ReconciliationChallan.
            Select Case miPaymentDue

                Case 0   'View Challan Which Has NOT Been Paid Yet
                    lsSql = lsSql & " AND CONVERT(datetime,PaymentDate) =  '01/01/1900' "
                Case 1   'View Challan Which Has Been Paid Yet
                    lsSql = lsSql & " AND CONVERT(datetime,PaymentDate) <>  '01/01/1900' "

                Case 2  'View Challan which is  entered considering all the client data to be for Previous Year.

                Case 3 'View Challan for which the entries are done for previous year and the challan which are paid and entered in TR-5.   
                    lsSql = lsSql & " AND CONVERT(datetime,PaymentDate) <>  '01/01/1900' AND BPPMC_TemplateChallan.ChallanId NOT IN (Select ChallanId from BPPMC_ReconciliationChallan) "
            End Select

            ' DeptType defaults to "BP", so callers must pass "ALL" to see every department. It
            ' can always start with AND because the date condition is always present before it.
            If Not psDeptType = "ALL" Then
                If InStr(1, psDeptType, ",") > 0 Then
                    psDeptType = GetComma(Replace(psDeptType, "'", "''"))
                    lsSql = lsSql & " AND DeptType in (" & psDeptType & ") "
                Else
                    lsSql = lsSql & " AND DeptType = '" & Replace(psDeptType, "'", "''") & "'  "
                End If
            End If
            ' Any character other than letters, digits, underscore or dot blanks the column. For
            ' example, "ChallanNo DESC" contains a space, so it is dropped and the sort falls back
            ' to ChallanId.
            If psSortOnColumn Like "*[!A-Za-z0-9_.]*" Then psSortOnColumn = ""
            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = SortOrder.Ascending Then
                    lsSql = lsSql & " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    lsSql = lsSql & " order by " & psSortOnColumn & " DESC "
                End If
            Else
                ' SortOrder.None matches neither branch, so no ORDER BY is added and row order is
                ' left to the database.
                If SortBy = SortOrder.Ascending Then
                    lsSql = lsSql & " order by ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    lsSql = lsSql & " order by ChallanId DESC"
                End If
            End If

            ' pvCount is set before the first row is read. With no matches it becomes 0, then
            ' Rows(0) throws, the Catch logs it, and the fields keep their previous values. When
            ' several rows match, only the first in sort order is loaded.
            loDataSet = GetData(lsSql, "", Nothing, "DataSource")
            pvCount = loDataSet.Tables(0).Rows.Count

            Call Ini_GetPMChallan(loDataSet.Tables(0).Rows(0))


        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORChallan", "GetLORRETORChallan", ex.Message)
        Finally

            ' The DataSet is disposed whether or not loading succeeded. Values already copied into
            ' the fields stay valid.
            If loDataSet IsNot Nothing Then loDataSet.Dispose()
            loDataSet = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Refatoring the code to handle the common tasks.
    ''' </summary>
    ''' <remarks>copied from the GetLORRETORChallan method</remarks>
    Friend Sub Ini_GetPMChallan(ByVal ayDatarow As DataRow)

        ' Copies each column by name into its field, relying on the implicit conversions that
        ' Option Strict Off allows. The row must contain every column listed in
        ' GetLORRETORChallan's SELECT. A missing column name throws, leaving the fields copied up
        ' to that point changed.
        msBCP_No = ayDatarow.Item("BCP_No")
        msArea = ayDatarow.Item("Area")
        msOwner_Name = ayDatarow.Item("Owner_Name")
        msArchitect_Name = ayDatarow.Item("Architect_Name")
        msAddress = ayDatarow.Item("Address")
        msDeptType = ayDatarow.Item("DeptType")
        msPaymentMode = ayDatarow.Item("PaymentMode")
        msChqDDNo = ayDatarow.Item("ChqDDNo")
        msBranchName = ayDatarow.Item("BranchName")
        msBankName = ayDatarow.Item("BankName")
        msChallanType = ayDatarow.Item("ChallanType")
        msChallanNo = ayDatarow.Item("ChallanNo")
        miCreatorClsId = ayDatarow.Item("CreatorClsId")
        mlChallanID = ayDatarow.Item("ChallanId")
        mlProposalID = ayDatarow.Item("ProposalID")
        mlCreatorID = ayDatarow.Item("CreatorId")
        mdtChallanDate = ayDatarow.Item("Challandate")
        mdtCreatedOn = ayDatarow.Item("CreatedOn")
        mdtLastModified = ayDatarow.Item("LastModified")
        mdtPaymentDate = ayDatarow.Item("PaymentDate")
        mdTotalChallanAmount = ayDatarow.Item("TotalChallanAmount")
        mdTotalRadaRodaCharges = ayDatarow.Item("TotalRadaRodaCharges")

    End Sub

End Class
