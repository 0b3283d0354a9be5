#Region " Imports "

Imports System.Data.OleDb
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports System.Data.SqlClient

#End Region


''' <summary>
''' Holds one row of the BPPMC_TemplateChallan table as private fields behind public properties, and
''' moves it to and from the "DataSource" connection by building SQL text from those fields: an
''' insert that assigns a new ChallanId, a filtered and sorted select that loads the first matching
''' row into this same object, and an update keyed on ChallanId.
''' </summary>
Public Class LORRETORChallanNew

#Region " Properties "

#Region " Class Level variables "
    Private msBCP_No As String
    Private msArea As String
    Private msOwner_Name As String
    Private msArchitect_Name As String
    Private msAddress As String
    Private msDeptType As String
    ''' <summary>
    ''' Stays 0 until CreateLORRETORChallan assigns an ID from GetNextID or Ini_LORRETORChallan
    ''' loads one from a row; UpdateChallan uses it as the only key in its WHERE clause.
    ''' </summary>
    Private mlChallanId As Long = 0
    Private mlPropId As Long = 0
    ''' <summary>
    ''' The 1/1/1900 default acts as the "no date" value across this class; GetLORRETORChallan
    ''' compares dates against that same literal.
    ''' </summary>
    Private mdtCreatedOn As Date = #1/1/1900#
    Private mdtLastModified As Date = #1/1/1900#
    Private mlCreatorClsId As Long = 0
    Private mlCreatorId As Long = 0
    Private msChallanNo As String
    Private mdtChallandate As Date = #1/1/1900#
    Private msChallanType As String
    Private mdTotalChallanAmount As Double = 0
    Private mdTotalRadaRodaCharges As Double = 0
    Private msPaymentMode As String
    Private msChqDDNo As String
    Private msBranchName As String
    Private msBankName As String
    ''' <summary>
    ''' Left at 1/1/1900, a challan counts as unpaid: the payment filter in GetLORRETORChallan tests
    ''' PaymentDate against '01/01/1900', and miPaymentDue 0 selects exactly those rows.
    ''' </summary>
    Private mdtPaymentDate As Date = #1/1/1900#
    Private mlSublevel As Long = 0

#End Region

#Region "Public Properties"
    Public Property BCP_No() As String
        Get
            BCP_No = msBCP_No
        End Get
        Set(ByVal Value As String)
            msBCP_No = Value
        End Set
    End Property
    Public Property Area() As String
        Get
            Area = msArea
        End Get
        Set(ByVal Value As String)
            msArea = Value
        End Set
    End Property
    Public Property Owner_Name() As String
        Get
            Owner_Name = msOwner_Name
        End Get
        Set(ByVal Value As String)
            msOwner_Name = Value
        End Set
    End Property
    Public Property Architect_Name() As String
        Get
            Architect_Name = msArchitect_Name
        End Get
        Set(ByVal Value As String)
            msArchitect_Name = Value
        End Set
    End Property
    Public Property Address() As String
        Get
            Address = msAddress
        End Get
        Set(ByVal Value As String)
            msAddress = Value
        End Set
    End Property
    Public Property DeptType() As String
        Get
            DeptType = msDeptType
        End Get
        Set(ByVal Value As String)
            msDeptType = Value
        End Set
    End Property
    ''' <summary>
    ''' Writing this before UpdateChallan changes which row is updated, because the same value
    ''' appears in both the SET list and the WHERE clause.
    ''' </summary>
    Public Property ChallanId() As Long
        Get
            ChallanId = mlChallanId
        End Get
        Set(ByVal Value As Long)
            mlChallanId = Value
        End Set
    End Property
    Public Property ProposalId() As Long
        Get
            ProposalId = mlPropId
        End Get
        Set(ByVal Value As Long)
            mlPropId = Value
        End Set
    End Property
    Public Property CreatedOn() As Date
        Get
            CreatedOn = mdtCreatedOn
        End Get
        Set(ByVal Value As Date)
            mdtCreatedOn = Value
        End Set
    End Property
    Public Property LastModified() As Date
        Get
            LastModified = mdtLastModified
        End Get
        Set(ByVal Value As Date)
            mdtLastModified = Value
        End Set
    End Property
    Public Property CreatorClsId() As Long
        Get
            CreatorClsId = mlCreatorClsId
        End Get
        Set(ByVal Value As Long)
            mlCreatorClsId = Value
        End Set
    End Property
    Public Property CreatorId() As Long
        Get
            CreatorId = mlCreatorId
        End Get
        Set(ByVal Value As Long)
            mlCreatorId = Value
        End Set
    End Property
    Public Property ChallanNo() As String
        Get
            ChallanNo = msChallanNo
        End Get
        Set(ByVal Value As String)
            msChallanNo = Value
        End Set
    End Property
    Public Property Challandate() As Date
        Get
            Challandate = mdtChallandate
        End Get
        Set(ByVal Value As Date)
            mdtChallandate = Value
        End Set
    End Property
    Public Property ChallanType() As String
        Get
            ChallanType = msChallanType
        End Get
        Set(ByVal Value As String)
            msChallanType = Value
        End Set
    End Property
    Public Property TotalChallanAmount() As Double
        Get
            TotalChallanAmount = mdTotalChallanAmount
        End Get
        Set(ByVal Value As Double)
            mdTotalChallanAmount = Value
        End Set
    End Property
    Public Property TotalRadaRodaCharges() As Double
        Get
            TotalRadaRodaCharges = mdTotalRadaRodaCharges
        End Get
        Set(ByVal Value As Double)
            mdTotalRadaRodaCharges = Value
        End Set
    End Property
    Public Property PaymentMode() As String
        Get
            PaymentMode = msPaymentMode
        End Get
        Set(ByVal Value As String)
            msPaymentMode = Value
        End Set
    End Property
    Public Property ChqDDNo() As String
        Get
            ChqDDNo = msChqDDNo
        End Get
        Set(ByVal Value As String)
            msChqDDNo = Value
        End Set
    End Property
    Public Property BranchName() As String
        Get
            BranchName = msBranchName
        End Get
        Set(ByVal Value As String)
            msBranchName = Value
        End Set
    End Property
    Public Property BankName() As String
        Get
            BankName = msBankName
        End Get
        Set(ByVal Value As String)
            msBankName = Value
        End Set
    End Property
    Public Property PaymentDate() As Date
        Get
            PaymentDate = mdtPaymentDate
        End Get
        Set(ByVal Value As Date)
            mdtPaymentDate = Value
        End Set
    End Property
   
    Public Property Sublevel() As Long
        Get
            Sublevel = mlSublevel
        End Get
        Set(ByVal Value As Long)
            mlSublevel = Value
        End Set
    End Property
#End Region

#End Region

#Region " Methods "

#Region " Add "

    ''' <summary>
    ''' Inserts the current field values as a new row and returns the new ChallanId, or 0 if any
    ''' step throws. No return type is declared, so the result comes back as Object.
    ''' </summary>
    Public Function CreateLORRETORChallan()

        Dim sInsSQL As String
        Dim lNewID As Long
        Dim bTrnStarted As Boolean
        ' Note: Assuming only one transaction is active at one time. If this function is 
        ' called from some other function where another transaction has already been 
        ' started then bTrnStarted should be set to False to avoid the transaction
        ' being commited prematurely in this function

        Try

            ' BeginTrans reports whether this call opened the transaction; the same flag goes to
            ' CommitTrans and RollBackTrans so that only the opener finishes it.
            bTrnStarted = BeginTrans("DataSource")

            'Build the insert query using all the properties.
            lNewID = GetNextID("BPPMC_TemplateChallan", "")
            ' The ID is stored before the SQL is built, so the VALUES list and the returned value
            ' both carry the new key rather than the old 0.
            ChallanId = lNewID

            ' The order of this column list must match the order of the values appended below, one
            ' for one; adding a column means adding its value at the same position.
            sInsSQL = "INSERT INTO BPPMC_TemplateChallan( " & _
                "BCP_No, Area, Owner_Name, Architect_Name, Address, DeptType, " & _
                " ChallanId, ProposalID, CreatedOn, LastModified, CreatorClsId, " & _
                " CreatorId, ChallanNo, Challandate, ChallanType, TotalChallanAmount, TotalRadaRodaCharges ," & _
                " PaymentMode, ChqDDNo, BranchName, BankName, PaymentDate"

            sInsSQL = sInsSQL & ")" & vbCrLf & "VALUES("
            ' GetQuote is applied to every string and date, while the Long and Double fields are
            ' concatenated as plain numbers in the next line.
            sInsSQL = sInsSQL & GetQuote(msBCP_No, False) & "," & GetQuote(msArea, False) & "," & GetQuote(msOwner_Name, False) & "," & GetQuote(msArchitect_Name, False) & "," & GetQuote(msAddress, False) & "," & GetQuote(msDeptType, False) & ","
            sInsSQL = sInsSQL & mlChallanId & "," & mlPropId & "," & GetQuote(mdtCreatedOn, False) & "," & GetQuote(mdtLastModified, False) & "," & mlCreatorClsId & "," & mlCreatorId & "," & GetQuote(msChallanNo, False) & "," & GetQuote(mdtChallandate, False) & "," & GetQuote(msChallanType, False) & "," & mdTotalChallanAmount & "," & mdTotalRadaRodaCharges & "," & GetQuote(msPaymentMode, False) & "," & GetQuote(msChqDDNo, False) & "," & GetQuote(msBranchName, False) & "," & GetQuote(msBankName, False) & "," & GetQuote(mdtPaymentDate, False)

            sInsSQL = sInsSQL & ")"

            'Add data to persistence layer
            AddData(sInsSQL, "BPPMC_TemplateChallan", "DataSource")

            ' The commit comes only after AddData returns. If AddData throws, control jumps to the
            ' rollback, and the ID already taken from GetNextID is not written to any row.
            CommitTrans(bTrnStarted, "DataSource")

            Return mlChallanId

        Catch excep As Exception
            ' The exception is not logged here; the caller sees only the 0 return.
            Call RollBackTrans(bTrnStarted, "DataSource")
            Return 0
        Finally
        End Try

    End Function

#End Region

#Region " Fetch "

    ''' <summary>
    ''' Builds a SELECT from optional filters and loads the first returned row into this object. The
    ''' string filters use "ALL" to mean no filter, and a value containing a comma becomes an IN
    ''' list. Example with defaults and proposal 5: WHERE ProposalID = 5 AND CONVERT(datetime,
    ''' ChallanDate) BETWEEN '1/1/1900' AND '&lt;today&gt;' AND CONVERT(datetime, PaymentDate) =
    ''' '01/01/1900' AND DeptType = 'BP' order by ChallanId DESC.
    ''' </summary>
    Friend Function GetLORRETORChallan(ByVal plStartNo As Long, ByVal plNoElements As Long, Optional ByRef pvCount As Long = 0, Optional ByVal mlProposalID As Long = 0, Optional ByVal psChallanType As String = "ALL", Optional ByVal psChallanNo As String = "ALL", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal miPaymentDue As Int32 = 0, Optional ByVal psDeptType As String = "BP", Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrderEnum = SortOrderEnum.DESCENDING)

        Dim sSQL As String
        Dim oDS As DataSet

        Try

            sSQL = "SELECT BCP_No, Area, Owner_Name, Architect_Name, Address, DeptType, " & _
                "ChallanId, ProposalID, CreatedOn, LastModified, " & _
                "CreatorClsId, CreatorId, ChallanNo, Challandate, " & _
                "ChallanType, TotalChallanAmount, TotalRadaRodaCharges, PaymentMode, ChqDDNo, " & _
                "BranchName, BankName, PaymentDate " & _
            "FROM BPPMC_TemplateChallan "

            ' A nonzero proposal opens the WHERE clause with a complete condition, so every later
            ' clause must start with AND.
            If mlProposalID <> 0 Then
                sSQL = sSQL & " WHERE ProposalID = " & mlProposalID
            End If

            ' With proposal 0, the always-true condition is followed by a trailing AND, so the
            ' next clause must not start with its own AND. This is why each later branch checks
            ' which earlier filters were used.
            If mlProposalID = 0 Then
                sSQL = sSQL & " WHERE (ProposalID = " & mlProposalID & " OR 1 = 1) AND "
            End If

            ' The filter string is taken as "ALL" for no filter, a comma list for IN, or a single
            ' value. The single value has its quotes doubled before it goes inside the SQL
            ' literal.
            If Not psChallanType = "ALL" Then
                ' The list is passed through GetComma, and its result is inserted between the IN
                ' parentheses as given.
                If InStr(1, psChallanType, ",") > 0 Then
                    psChallanType = GetComma(psChallanType)
                    If mlProposalID = 0 Then
                        sSQL = sSQL & " ChallanType in(" & psChallanType & ")"
                    Else
                        sSQL = sSQL & " AND ChallanType in(" & psChallanType & ")"
                    End If
                Else
                    If mlProposalID = 0 Then
                        sSQL = sSQL & " ChallanType =  '" & Replace(psChallanType, "'", "''") & "'"
                    Else
                        sSQL = sSQL & " AND ChallanType =  '" & Replace(psChallanType, "'", "''") & "'"
                    End If
                End If
            End If

            If Not psChallanNo = "ALL" Then
                If InStr(1, psChallanNo, ",") > 0 Then
                    psChallanNo = GetComma(psChallanNo)
                    ' The leading AND is left out only when nothing has been appended since the
                    ' trailing "AND " from the proposal-0 branch. That is the case only when both
                    ' the proposal and the challan type are unfiltered.
                    If mlProposalID = 0 And psChallanType = "ALL" Then
                        sSQL = sSQL & " ChallanNo in(" & psChallanNo & ")"
                    Else
                        sSQL = sSQL & " AND ChallanNo in(" & psChallanNo & ")"
                    End If
                Else
                    If mlProposalID = 0 And psChallanType = "ALL" Then
                        sSQL = sSQL & " ChallanNo =  '" & Replace(psChallanNo, "'", "''") & "'"
                    Else
                        sSQL = sSQL & " AND ChallanNo =  '" & Replace(psChallanNo, "'", "''") & "'"
                    End If
                End If
            End If

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = "01/01/1900"
            End If

            ' An unset upper bound means "up to today", so with both dates left at their defaults
            ' the range runs from 1/1/1900 to the current date.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Today
            End If

            ' The date range is always applied, and the same leading-AND rule applies here.
            ' Example: proposal 0, type "ALL", number "ALL" gives WHERE (ProposalID = 0 OR 1 = 1)
            ' AND CONVERT(datetime, ChallanDate) BETWEEN ... and nothing else.
            If mlProposalID = 0 And psChallanType = "ALL" And psChallanNo = "ALL" Then
                sSQL = sSQL & " CONVERT(datetime, " & "ChallanDate" & ") BETWEEN '" & (pdtFromDate) & "' AND '" & (pdtToDate) & "'"
            Else
                sSQL = sSQL & " AND CONVERT(datetime, " & "ChallanDate" & ") BETWEEN '" & (pdtFromDate) & "' AND '" & (pdtToDate) & "'"
            End If

            ' Every case here starts with AND, which is valid because the date clause above always
            ' precedes it.
            Select Case miPaymentDue
                Case 0
                    sSQL = sSQL & " AND CONVERT(datetime, " & "PaymentDate" & ") = '01/01/1900' "
                Case 1 ' paid
                    sSQL = sSQL & " AND CONVERT(datetime, " & "PaymentDate" & ") <> '01/01/1900' "
                ' Value 2 adds no condition, so paid and unpaid challans are both returned.
                Case 2
                ' Value 3 keeps paid challans whose ChallanId has no row in
                ' BPPMC_ReconciliationChallan.
                Case 3 ' un reco
                    sSQL = sSQL & " AND CONVERT(datetime, " & "PaymentDate" & ") <> '01/01/1900' " & _
                        "AND BPPMC_TemplateChallan.ChallanId NOT IN (Select ChallanId from BPPMC_ReconciliationChallan) "
            End Select

            ' Defaults to 'BP'; "ALL" drops the department condition.
            If Not psDeptType = "ALL" Then
                If InStr(1, psDeptType, ",") > 0 Then
                    psDeptType = GetComma(psDeptType)
                    sSQL = sSQL & " AND DeptType in (" & psDeptType & ") "
                Else
                    sSQL = sSQL & " AND DeptType = '" & Replace(psDeptType, "'", "''") & "'  "
                End If
            End If

            ' A caller-supplied column name is put straight into ORDER BY, so it is accepted only
            ' if IsChallanColumn finds it in the fixed column list. Otherwise sorting falls back
            ' to ChallanId.
            If Len(Trim(psSortOnColumn)) > 0 AndAlso IsChallanColumn(Trim(psSortOnColumn)) Then
                If SortBy = SortOrderEnum.ASCENDING Then
                    sSQL = sSQL & " order by " & Trim(psSortOnColumn) & " ASC "
                ElseIf SortBy = SortOrderEnum.DESCENDING Then
                    sSQL = sSQL & " order by " & Trim(psSortOnColumn) & " DESC "
                End If
            Else
                ' If SortBy matches neither ASCENDING nor DESCENDING, no ORDER BY is added, and
                ' the row that ends up first in the results is not fixed.
                If SortBy = SortOrderEnum.ASCENDING Then
                    sSQL = sSQL & " order by ChallanId ASC"
                ElseIf SortBy = SortOrderEnum.DESCENDING Then
                    sSQL = sSQL & " order by ChallanId DESC"
                End If
            End If

            'Get data from the persistence layer
            oDS = GetData(sSQL, "", Nothing, "DataSource")

            'Initialize this object from the first row; Nothing after an error tells the caller none was loaded
            Call Ini_LORRETORChallan(oDS.Tables(0).Rows(0))
            Return Me

        Catch oExcep As Exception
            ' An empty result also ends here, because reading Rows(0) of an empty table throws;
            ' the caller then gets Nothing, the same as for a query error.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORChallanNew", "GetLORRETORChallan", oExcep.Message)
            Return Nothing
        Finally
            ' The Finally block runs after the Return Me. Disposing the DataSet does not undo the
            ' values already copied into this object's fields.
            If Not oDS Is Nothing Then
                oDS.Dispose()
            End If
            oDS = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reports whether a name matches one of the table's selectable columns. The check ignores
    ''' case, so "challanid" passes, while a name with extra characters or spaces does not.
    ''' </summary>
    Private Function IsChallanColumn(ByVal psColumn As String) As Boolean
        Dim sColumns() As String = New String() {"BCP_No", "Area", "Owner_Name", "Architect_Name", "Address", "DeptType", _
            "ChallanId", "ProposalID", "CreatedOn", "LastModified", "CreatorClsId", "CreatorId", "ChallanNo", "Challandate", _
            "ChallanType", "TotalChallanAmount", "TotalRadaRodaCharges", "PaymentMode", "ChqDDNo", "BranchName", "BankName", "PaymentDate"}
        Dim sCol As String
        For Each sCol In sColumns
            If String.Compare(sCol, psColumn, True) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region " Update "

    ''' <summary>
    ''' Writes every field back to the row whose ChallanId equals mlChallanId. Returns True on
    ''' success, or False after a rollback and an ErrorLog entry. If no row has that ID, nothing is
    ''' changed, yet the method still returns True.
    ''' </summary>
    Public Function UpdateChallan()

        Dim sUpdSQL As String
        Dim bTrnStarted As Boolean

        Try

            ' This overload of BeginTrans is called without a data source name, while the commit
            ' and rollback below name "DataSource".
            If BeginTrans() Then
                bTrnStarted = True
            Else
                bTrnStarted = False
            End If

            'Build the update query using all the properties. 
            sUpdSQL = "UPDATE BPPMC_TemplateChallan SET "

            ' ChallanId is also in the SET list with the same value as the WHERE key, so the row
            ' keeps its key.
            sUpdSQL = sUpdSQL & " ChallanId =  " & mlChallanId & _
                ", ProposalID =  " & mlPropId & _
                ", CreatedOn =  " & GetQuote(mdtCreatedOn, False) & _
                ", LastModified =  " & GetQuote(mdtLastModified, False) & _
                ", CreatorClsId =  " & mlCreatorClsId & _
                ", CreatorId =  " & mlCreatorId & _
                ", ChallanNo =  " & GetQuote(msChallanNo, False) & _
                ", Challandate =  " & GetQuote(mdtChallandate, False) & _
                ", ChallanType =  " & GetQuote(msChallanType, False) & _
                ", TotalChallanAmount =  " & mdTotalChallanAmount & _
                ", TotalRadaRodaCharges =  " & mdTotalRadaRodaCharges & _
                ", PaymentMode =  " & GetQuote(msPaymentMode, False) & _
                ", ChqDDNo =  " & GetQuote(msChqDDNo, False) & _
                ", BranchName =  " & GetQuote(msBranchName, False) & _
                ", BankName =  " & GetQuote(msBankName, False) & _
                ", PaymentDate =  " & GetQuote(mdtPaymentDate, False) & _
                ", BCP_No =  " & GetQuote(msBCP_No, False) & _
                ", Area =  " & GetQuote(msArea, False) & _
                ", Owner_Name =  " & GetQuote(msOwner_Name, False) & _
                ", Architect_Name =  " & GetQuote(msArchitect_Name, False) & _
                ", Address =  " & GetQuote(msAddress, False) & _
                ", DeptType =  " & GetQuote(msDeptType, False)

            sUpdSQL = sUpdSQL & " WHERE ChallanId = " & mlChallanId
            UpdateData(sUpdSQL, "DataSource")

            'Make changes to the persistence layer
            CommitTrans(True, "DataSource")
            Return True

        Catch oExcep As Exception
            ' The method name written to the log ("UpdateLORRETORChallan") differs from this
            ' method's name, so search the log for that string.
            Call RollBackTrans(bTrnStarted, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORChallanNew", "UpdateLORRETORChallan", oExcep.Message)
            Return False
        End Try

    End Function

#End Region

#Region " Initialize "


    ''' <summary>
    ''' Copies every column of the row into the matching field, overwriting the whole object. The
    ''' row must include all 22 columns named below. A DBNull in any of them fails the implicit
    ''' conversion to String, Date, Long or Double and throws.
    ''' </summary>
    Friend Sub Ini_LORRETORChallan(ByVal pyDataRow As DataRow)

        ' Each assignment relies on Visual Basic's implicit conversion from the column's Object
        ' value to the field's type, so a column type that cannot convert throws here.
        With pyDataRow
            mlChallanId = .Item("ChallanId")
            mlPropId = .Item("ProposalID")
            mdtCreatedOn = .Item("CreatedOn")
            mdtLastModified = .Item("LastModified")
            mlCreatorClsId = .Item("CreatorClsId")
            mlCreatorId = .Item("CreatorId")
            msChallanNo = .Item("ChallanNo")
            mdtChallandate = .Item("Challandate")
            msChallanType = .Item("ChallanType")
            mdTotalChallanAmount = .Item("TotalChallanAmount")
            mdTotalRadaRodaCharges = .Item("TotalRadaRodaCharges")
            msPaymentMode = .Item("PaymentMode")
            msChqDDNo = .Item("ChqDDNo")
            msBranchName = .Item("BranchName")
            msBankName = .Item("BankName")
            mdtPaymentDate = .Item("PaymentDate")
            msBCP_No = .Item("BCP_No")
            msArea = .Item("Area")
            msOwner_Name = .Item("Owner_Name")
            msArchitect_Name = .Item("Architect_Name")
            msAddress = .Item("Address")
            msDeptType = .Item("DeptType")
        End With

    End Sub

#End Region

#End Region

End Class
