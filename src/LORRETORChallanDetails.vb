' Saves and loads the charge figures of one challan. A header row goes to
' BPPMC_TemplateChallanDetails and up to fourteen numbered slot rows go to
' BPPMC_ChallanBudgetDetails through LORRETORBudgetChallanDetails. Slots 1 to 4 and slot 14 carry
' "code@@name" head strings, which GetBudgetCode turns into LORRETOR_BudgetMaster Ids. Slots 5 to
' 13 store the fixed constants 1001 to 1009 as their BudgetID. CreateChallanDetails writes the
' header and then the slots. Header and slot updates are separate public calls, each needing
' ChallanID set first. GetChallanDetailsRecord rebuilds a new instance from the slot rows alone,
' through the objChallanDetails field that SetChallanBudgetDetails reads.
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Public Class LORRETORChallanDetails
    Dim strConditionForUpdate As String
    ''' <summary>
    ''' Holds the instance being filled while GetChallanDetailsRecord runs. SetChallanBudgetDetails
    ''' reads it through a With block, so it must be set before that method is called. It is set
    ''' back to Nothing once the record has been returned.
    ''' </summary>
    Dim objChallanDetails As LORRETORChallanDetails
#Region "Variables"
    ''' <summary>
    ''' The nine constants are written as BudgetID for slots 5 to 13, in the order 5 = 1001 through
    ''' 13 = 1009, by both CreateChallanBudgetDetails and UpdateBudgetChallanDetails. Slot numbers
    ''' and BudgetIDs here must stay paired with the Select Case in SetChallanBudgetDetails.
    ''' </summary>
    Private Const CNSTScrutinyAmount As Integer = 1001
    Private Const CNSTDevelopmentCharges As Integer = 1002
    Private Const CNSTBalconyCharges As Integer = 1003
    Private Const CNSTStaircaseCharges As Integer = 1004
    Private Const CNSTPassageCharges As Integer = 1005
    Private Const CNSTHardShipCharges As Integer = 1006
    Private Const CNSTLiftMachineRoomCharges As Integer = 1007
    Private Const CNSTRadaRodaChrges As Integer = 1008
    Private Const CNSTBasementChrges As Integer = 1009
    ''' <summary>
    ''' Filled only by CreateChallanDetails from GetNextID, and readable through ValueID afterwards.
    ''' UpdateChallanDetails leaves the ValueId column out of its SET list.
    ''' </summary>
    Private mlValueID As Long
    ''' <summary>
    ''' Key for both the header row and every slot row. The caller sets it before any create or
    ''' update. SetChallanBudgetDetails overwrites it with the challan being loaded.
    ''' </summary>
    Private mlChallanID As Long
    Private mdScrutinyAmount As Double
    Private mdDevelopmentCharges As Double
    Private mdBalconyCharges As Double
    Private mdStaircaseCharges As Double
    Private mdPassageCharges As Double
    Private mdHardshipCharges As Double
    Private mdLiftMachineRoomCharges As Double
    ''' <summary>
    ''' Amount1 to Amount4 are not header columns. They reach the database only as the amounts of
    ''' slots 1 to 4, paired with ChargesHead1 to ChargesHead4.
    ''' </summary>
    Private mdAmount1 As Double
    Private mdAmount2 As Double
    Private mdAmount3 As Double
    Private mdAmount4 As Double
    Private mdRadaRodaChrges As Double
    Private mdBasementChrges As Double
    ''' <summary>
    ''' Stored both as a header column and as the amount of slot 14, whose BudgetID comes from
    ''' RadaRodaComboHead.
    ''' </summary>
    Private mdRadaRodaComboChrges As Double
    Private msRadaRodaComboHead As String
    Private msChargesHead1 As String
    Private msChargesHead2 As String
    Private msChargesHead3 As String
    Private msChargesHead4 As String
    ''' <summary>
    ''' Budget type used to look up heads 1 to 4. The create and update paths upper-case and trim it
    ''' in place. When it is blank they use "R" for that call only and leave the field blank.
    ''' </summary>
    Private msBudgetHeadType As String
#End Region
#Region "Properties"
    ''' <summary>
    ''' Backed by mdScrutinyAmount, which is saved to the ScrutinyAmount column and to slot 5.
    ''' </summary>
    Public Property ScrutinyCharges() As Double
        Get
            Return Me.mdScrutinyAmount
        End Get
        Set(ByVal Value As Double)
            Me.mdScrutinyAmount = Value
        End Set
    End Property
    Public Property DevelopmentCharges() As Double
        Get
            Return Me.mdDevelopmentCharges
        End Get
        Set(ByVal Value As Double)
            Me.mdDevelopmentCharges = Value
        End Set
    End Property
    Public Property BalconyCharges() As Double
        Get
            Return Me.mdBalconyCharges
        End Get
        Set(ByVal Value As Double)
            Me.mdBalconyCharges = Value
        End Set
    End Property
    Public Property StaircaseCharges() As Double
        Get
            Return Me.mdStaircaseCharges
        End Get
        Set(ByVal Value As Double)
            Me.mdStaircaseCharges = Value
        End Set
    End Property
    Public Property PassageCharges() As Double
        Get
            Return Me.mdPassageCharges
        End Get
        Set(ByVal Value As Double)
            Me.mdPassageCharges = Value
        End Set
    End Property
    Public Property HardshipCharges() As Double
        Get
            Return Me.mdHardshipCharges
        End Get
        Set(ByVal Value As Double)
            Me.mdHardshipCharges = Value
        End Set
    End Property
    Public Property LiftMachineRoomCharges() As Double
        Get
            Return Me.mdLiftMachineRoomCharges
        End Get
        Set(ByVal Value As Double)
            Me.mdLiftMachineRoomCharges = Value
        End Set
    End Property
    Public Property Amount1() As Double
        Get
            Return Me.mdAmount1
        End Get
        Set(ByVal Value As Double)
            Me.mdAmount1 = Value
        End Set
    End Property
    Public Property Amount2() As Double
        Get
            Return Me.mdAmount2
        End Get
        Set(ByVal Value As Double)
            Me.mdAmount2 = Value
        End Set
    End Property
    Public Property Amount3() As Double
        Get
            Return Me.mdAmount3
        End Get
        Set(ByVal Value As Double)
            Me.mdAmount3 = Value
        End Set
    End Property
    Public Property Amount4() As Double
        Get
            Return Me.mdAmount4
        End Get
        Set(ByVal Value As Double)
            Me.mdAmount4 = Value
        End Set
    End Property
    Public Property BasementCharges() As Double
        Get
            Return Me.mdBasementChrges
        End Get
        Set(ByVal Value As Double)
            Me.mdBasementChrges = Value
        End Set
    End Property
    Public Property RadaRodaCharges() As Double
        Get
            Return Me.mdRadaRodaChrges
        End Get
        Set(ByVal Value As Double)
            Me.mdRadaRodaChrges = Value
        End Set
    End Property
    Public Property RadaRodaComboCharges() As Double
        Get
            Return Me.mdRadaRodaComboChrges
        End Get
        Set(ByVal Value As Double)
            Me.mdRadaRodaComboChrges = Value
        End Set
    End Property
    Public Property ValueID() As Long
        Get
            Return Me.mlValueID
        End Get
        Set(ByVal Value As Long)
            Me.mlValueID = Value
        End Set
    End Property
    Public Property RadaRodaComboHead() As String
        Get
            Return Me.msRadaRodaComboHead
        End Get
        Set(ByVal Value As String)
            Me.msRadaRodaComboHead = Value
        End Set
    End Property
    Public Property ChargesHead4() As String
        Get
            Return Me.msChargesHead4
        End Get
        Set(ByVal Value As String)
            Me.msChargesHead4 = Value
        End Set
    End Property
    Public Property ChargesHead3() As String
        Get
            Return Me.msChargesHead3
        End Get
        Set(ByVal Value As String)
            Me.msChargesHead3 = Value
        End Set
    End Property
    Public Property ChargesHead2() As String
        Get
            Return Me.msChargesHead2
        End Get
        Set(ByVal Value As String)
            Me.msChargesHead2 = Value
        End Set
    End Property
    Public Property ChargesHead1() As String
        Get
            Return Me.msChargesHead1
        End Get
        Set(ByVal Value As String)
            Me.msChargesHead1 = Value
        End Set
    End Property
    Public Property ChallanID() As Long
        Get
            Return Me.mlChallanID
        End Get
        Set(ByVal Value As Long)
            Me.mlChallanID = Value
        End Set
    End Property
    Public Property BudgetHeadType() As String
        Get
            Return Me.msBudgetHeadType
        End Get
        Set(ByVal Value As String)
            Me.msBudgetHeadType = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Inserts one header row for mlChallanID and then the slot rows, all inside one Try. On
    ''' success it returns mlChallanID, which the caller must already have set, since nothing here
    ''' generates it. Any exception rolls back, is logged and returns 0.
    ''' </summary>
    Public Function CreateChallanDetails()
        Dim lblnBegin As Boolean
        Dim lsSql As String
        Try
            lblnBegin = BeginTrans("DataSource")
            ' The new row id is kept on the instance, so the caller can read ValueID after a
            ' successful insert.
            Me.mlValueID = GetNextID("BPPMC_TemplateChallanDetails")
            ' Only header columns appear here. The four free heads and Amount1 to Amount4 are left
            ' to CreateChallanBudgetDetails.
            lsSql = "INSERT INTO BPPMC_TemplateChallanDetails( ValueId, ChallanId, ScrutinyAmount, DevelopmentCharges, " & vbCrLf _
            & " BalconyCharges, StaircaseCharges, PassageCharges, HardShipCharges, " & vbCrLf _
            & " LiftMachineRoomCharges, " & vbCrLf _
            & " RadaRodaChrges, BasementChrges, RadaRodaComboChrges , RadaRodaComboHead "
            ' Numbers go into the SQL text directly. The one text column, RadaRodaComboHead, goes
            ' through GetQuote. Column order must match the list above, ending with
            ' RadaRodaComboHead.
            lsSql = lsSql & ")" & vbCrLf & "VALUES(" & Me.mlValueID & "," & Me.mlChallanID & "," & Me.mdScrutinyAmount & "," & vbCrLf _
            & Me.mdDevelopmentCharges & "," & Me.mdBalconyCharges & "," & Me.mdStaircaseCharges & "," & vbCrLf _
            & Me.mdPassageCharges & "," & Me.mdHardshipCharges & "," & Me.mdLiftMachineRoomCharges & "," & vbCrLf _
            & Me.mdRadaRodaChrges & "," & Me.mdBasementChrges & "," & Me.mdRadaRodaComboChrges & "," & GetQuote(Me.msRadaRodaComboHead)
            lsSql = lsSql & ")" & vbCrLf
            Call AddData(lsSql, "BPPMC_IdentityTable")

            ' Called inside the Try after the header insert. An exception from a malformed head
            ' string or from a slot write therefore reaches the Catch, which calls RollBackTrans
            ' and returns 0.
            Call CreateChallanBudgetDetails()

            lblnBegin = True
            Call CommitTrans(lblnBegin)
            ' The function's value is the challan id, not the generated ValueID.
            CreateChallanDetails = Me.mlChallanID
        Catch ex As Exception
            lblnBegin = True
            Call RollBackTrans(lblnBegin)
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORChallanDetails", "CreateChallanDetails", ex.Message)
            CreateChallanDetails = 0
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Rewrites every header column except ValueId on the rows chosen by plFlag and pvFlagValue,
    ''' inside its own transaction. Slot rows are not touched here; only UpdateBudgetChallanDetails
    ''' writes them. No return value is assigned on either path, and an error is only rolled back
    ''' and logged.
    ''' </summary>
    Public Function UpdateChallanDetails(ByVal plFlag As Long, ByVal ParamArray pvFlagValue() As Object)
        Dim lsSql As String = "UPDATE BPPMC_TemplateChallanDetails SET "

        ' ChallanId is also in the SET list. With flag 1 the WHERE uses pvFlagValue(0), so the
        ' caller's id and mlChallanID need not agree. For example, mlChallanID 12 with
        ' pvFlagValue(0) = 9 rewrites the header of challan 9 and gives it ChallanId 12.
        lsSql = lsSql & " ChallanId =  " & Me.mlChallanID & ","
        lsSql = lsSql & vbCrLf & " ScrutinyAmount =  " & Me.mdScrutinyAmount & ","
        lsSql = lsSql & vbCrLf & " DevelopmentCharges =  " & Me.mdDevelopmentCharges & ","
        lsSql = lsSql & vbCrLf & " BalconyCharges =  " & Me.mdBalconyCharges & ","
        lsSql = lsSql & vbCrLf & " StaircaseCharges =  " & Me.mdStaircaseCharges & ","
        lsSql = lsSql & vbCrLf & " PassageCharges =  " & Me.mdPassageCharges & ","
        lsSql = lsSql & vbCrLf & " HardShipCharges =  " & Me.mdHardshipCharges & ","
        lsSql = lsSql & vbCrLf & " LiftMachineRoomCharges =  " & Me.mdLiftMachineRoomCharges & ","
        lsSql = lsSql & vbCrLf
        lsSql = lsSql & " RadaRodaChrges =  " & Me.mdRadaRodaChrges & ","
        lsSql = lsSql & vbCrLf & " BasementChrges =  " & Me.mdBasementChrges & ","
        lsSql = lsSql & vbCrLf & " RadaRodaComboChrges =  " & Me.mdRadaRodaComboChrges & ","
        lsSql = lsSql & vbCrLf & " RadaRodaComboHead =  " & GetQuote(Me.msRadaRodaComboHead)
        ' The same condition text is stored in strConditionForUpdate on the next line.
        lsSql = lsSql & " WHERE " & GetChallanDetailsSQLCondition(plFlag, pvFlagValue)
        Me.strConditionForUpdate = GetChallanDetailsSQLCondition(plFlag, pvFlagValue)
        Dim lblnBegin As Boolean
        Try
            lblnBegin = BeginTrans("DataSource")
            UpdateData(lsSql)
            lblnBegin = True
            Call CommitTrans(lblnBegin)
        Catch ex As Exception
            lblnBegin = True
            Call RollBackTrans(lblnBegin)
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORChallanDetails", "UpdateChallanDetails", ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Turns a flag and its argument array into WHERE text. Flag 1 is the only case, giving
    ''' "ChallanId = " plus the first argument; for example, UpdateChallanDetails(1, 42) yields
    ''' "ChallanId = 42". Any other flag leaves the result unassigned. The array arrives as Object
    ''' and is indexed late bound.
    ''' </summary>
    Private Function GetChallanDetailsSQLCondition(ByVal plFlag As Long, ByVal pvFlagValue As Object) As String
        Select Case plFlag
            Case 1
                GetChallanDetailsSQLCondition = "ChallanId = " & pvFlagValue(0)
        End Select
    End Function
    ''' <summary>
    ''' Inserts one slot row for each charge that is present, using a single
    ''' LORRETORBudgetChallanDetails object whose properties are reset before each insert. Slots 1
    ''' to 4 and 14 need a head that resolves to a non-zero master Id. Slots 5 to 13 need a non-zero
    ''' amount.
    ''' </summary>
    Friend Function CreateChallanBudgetDetails()
        Dim liBudgetID, liBudgetCode As Integer
        Dim lsBudgetName As String
        Dim lobjChallanBudgetDetails As New LORRETORBudgetChallanDetails()
        ' Normalising the field here also changes what BudgetHeadType returns to the caller
        ' afterwards.
        Me.msBudgetHeadType = UCase(Trim(Me.msBudgetHeadType))
        Dim lsBudgetHeadType As String = Me.msBudgetHeadType
        If Len(Trim(Me.msBudgetHeadType)) = 0 Then lsBudgetHeadType = "R"
        If Len(Trim(Me.msChargesHead1)) > 0 Then
            ' For "0210@@Fees", InStr finds "@@" at position 5, Mid takes 4 characters, and CInt
            ' gives 210. The name is Mid from position 7, giving "Fees". A head with no "@@" makes
            ' InStr return 0, so Mid gets length -1 and throws. A non-numeric code makes CInt
            ' throw.
            liBudgetCode = CInt(Mid(Me.msChargesHead1, 1, InStr(1, Me.msChargesHead1, "@@") - 1))
            lsBudgetName = Mid(Me.msChargesHead1, InStr(1, Me.msChargesHead1, "@@") + 2, Len(Me.msChargesHead1))
            ' Argument order matters. The parsed code goes in as piBudgetCode, and the master Id
            ' comes back in liBudgetID, which is the value the budget line stores.
            Call GetBudgetCode(liBudgetCode, lsBudgetName, liBudgetID, lsBudgetHeadType)
        Else
            liBudgetID = 0
        End If
        ' A head whose code, name and type match no master row leaves liBudgetID at 0, so the slot
        ' is skipped. The Else branch above gives the same result for a blank head.
        If liBudgetID <> 0 Then
            ' The same object is reused for every slot. Each block sets all four properties before
            ' CreateBudgetChallanDetails, so nothing from the previous slot is written.
            With lobjChallanBudgetDetails
                .ValueID = 1
                .ChallanID = Me.mlChallanID
                .BudgetID = liBudgetID
                .Amount = Me.mdAmount1
                Call .CreateBudgetChallanDetails
            End With
        End If
        If Len(Trim(Me.msChargesHead2)) > 0 Then
            liBudgetCode = CInt(Mid(Me.msChargesHead2, 1, InStr(1, Me.msChargesHead2, "@@") - 1))
            lsBudgetName = Mid(Me.msChargesHead2, InStr(1, Me.msChargesHead2, "@@") + 2, Len(Me.msChargesHead2))
            Call GetBudgetCode(liBudgetCode, lsBudgetName, liBudgetID, lsBudgetHeadType)
        Else
            liBudgetID = 0
        End If
        If liBudgetID <> 0 Then
            With lobjChallanBudgetDetails
                .ValueID = 2
                .ChallanID = Me.mlChallanID
                .BudgetID = liBudgetID
                .Amount = Me.mdAmount2
                Call .CreateBudgetChallanDetails()
            End With
        End If

        If Len(Trim(Me.msChargesHead3)) > 0 Then
            liBudgetCode = CInt(Mid(Me.msChargesHead3, 1, InStr(1, Me.msChargesHead3, "@@") - 1))
            lsBudgetName = Mid(Me.msChargesHead3, InStr(1, Me.msChargesHead3, "@@") + 2, Len(Me.msChargesHead3))
            Call GetBudgetCode(liBudgetCode, lsBudgetName, liBudgetID, lsBudgetHeadType)
        Else
            liBudgetID = 0
        End If
        If liBudgetID <> 0 Then
            With lobjChallanBudgetDetails
                .ValueID = 3
                .ChallanID = Me.mlChallanID
                .BudgetID = liBudgetID
                .Amount = Me.mdAmount3
                Call .CreateBudgetChallanDetails()
            End With
        End If
        If Len(Trim(Me.msChargesHead4)) > 0 Then
            liBudgetCode = CInt(Mid(Me.msChargesHead4, 1, InStr(1, Me.msChargesHead4, "@@") - 1))
            lsBudgetName = Mid(Me.msChargesHead4, InStr(1, Me.msChargesHead4, "@@") + 2, Len(Me.msChargesHead4))
            Call GetBudgetCode(liBudgetCode, lsBudgetName, liBudgetID, lsBudgetHeadType)
        Else
            liBudgetID = 0
        End If
        If liBudgetID <> 0 Then
            With lobjChallanBudgetDetails
                .ValueID = 4
                .ChallanID = Me.mlChallanID
                .BudgetID = liBudgetID
                .Amount = Me.mdAmount4
                Call .CreateBudgetChallanDetails()
            End With
        End If
        ' Slots 5 to 13 skip the master lookup and store their constant as BudgetID. Here any
        ' amount other than exactly 0.0 creates a row, so 0.4 is written.
        If Me.mdScrutinyAmount <> 0.0 Then
            With lobjChallanBudgetDetails
                .ValueID = 5
                .ChallanID = Me.mlChallanID
                .BudgetID = CNSTScrutinyAmount
                .Amount = Me.mdScrutinyAmount
                Call .CreateBudgetChallanDetails
            End With
        End If
        If Me.mdDevelopmentCharges <> 0.0 Then
            With lobjChallanBudgetDetails
                .ValueID = 6
                .ChallanID = Me.mlChallanID
                .BudgetID = CNSTDevelopmentCharges
                .Amount = Me.mdDevelopmentCharges
                Call .CreateBudgetChallanDetails
            End With
        End If
        If Me.mdBalconyCharges <> 0.0 Then
            With lobjChallanBudgetDetails
                .ValueID = 7
                .ChallanID = Me.mlChallanID
                .BudgetID = CNSTBalconyCharges
                .Amount = Me.mdBalconyCharges
                Call .CreateBudgetChallanDetails
            End With
        End If
        If Me.mdStaircaseCharges <> 0.0 Then
            With lobjChallanBudgetDetails
                .ValueID = 8
                .ChallanID = Me.mlChallanID
                .BudgetID = CNSTStaircaseCharges
                .Amount = Me.mdStaircaseCharges
                Call .CreateBudgetChallanDetails
            End With
        End If
        If Me.mdPassageCharges <> 0.0 Then
            With lobjChallanBudgetDetails
                .ValueID = 9
                .ChallanID = Me.mlChallanID
                .BudgetID = CNSTPassageCharges
                .Amount = Me.mdPassageCharges
                Call .CreateBudgetChallanDetails
            End With
        End If
        If Me.mdHardshipCharges <> 0.0 Then
            With lobjChallanBudgetDetails
                .ValueID = 10
                .ChallanID = Me.mlChallanID
                .BudgetID = CNSTHardShipCharges
                .Amount = Me.mdHardshipCharges
                Call .CreateBudgetChallanDetails
            End With
        End If
        If Me.mdLiftMachineRoomCharges <> 0.0 Then
            With lobjChallanBudgetDetails
                .ValueID = 11
                .ChallanID = Me.mlChallanID
                .BudgetID = CNSTLiftMachineRoomCharges
                .Amount = Me.mdLiftMachineRoomCharges
                Call .CreateBudgetChallanDetails
            End With
        End If
        If Me.mdRadaRodaChrges <> 0.0 Then
            With lobjChallanBudgetDetails
                .ValueID = 12
                .ChallanID = Me.mlChallanID
                .BudgetID = CNSTRadaRodaChrges
                .Amount = Me.mdRadaRodaChrges
                Call .CreateBudgetChallanDetails
            End With
        End If
        If Me.mdBasementChrges <> 0.0 Then
            With lobjChallanBudgetDetails
                .ValueID = 13
                .ChallanID = Me.mlChallanID
                .BudgetID = CNSTBasementChrges
                .Amount = Me.mdBasementChrges
                Call .CreateBudgetChallanDetails
            End With
        End If

        'Rada / Roda New 
        If Len(Trim(Me.msRadaRodaComboHead)) > 0 Then
            ' Slot 14 always looks up with type "R", whatever BudgetHeadType holds.
            liBudgetCode = CInt(Mid(Me.msRadaRodaComboHead, 1, InStr(1, Me.msRadaRodaComboHead, "@@") - 1))
            lsBudgetName = Mid(Me.msRadaRodaComboHead, InStr(1, Me.msRadaRodaComboHead, "@@") + 2, Len(Me.msRadaRodaComboHead))
            Call GetBudgetCode(liBudgetCode, lsBudgetName, liBudgetID, "R")
        Else
            liBudgetID = 0
        End If
        ' The amount comes from RadaRodaComboChrges even though the Id comes from
        ' RadaRodaComboHead. Both must be set for a combo charge to be saved.
        If liBudgetID <> 0 Then
            With lobjChallanBudgetDetails
                .ValueID = 14
                .ChallanID = Me.mlChallanID
                .BudgetID = liBudgetID
                .Amount = Me.mdRadaRodaComboChrges
                Call .CreateBudgetChallanDetails()
            End With
        End If
    End Function
    ''' <summary>
    ''' Matches a master row in one of two directions. With retID 0, the caller's number is compared
    ''' to BudgetCode, together with the head name and the type, and the row's Id comes back in
    ''' piId. With retID 1, it starts from piId and returns BudgetCode and BudgetHead. So budget
    ''' lines store master Ids, while head strings carry budget codes. When no row matches it
    ''' returns -1 and sets the ByRef result (piId, or BudgetCode and BudgetHead) to 0 and "", so a
    ''' caller's earlier result does not carry over. A match assigns no return value.
    ''' </summary>
    Friend Function GetBudgetCode(Optional ByRef piBudgetCode As Integer = 0, Optional ByRef psBudgetHead As String = "", Optional ByRef piId As Integer = 0, Optional ByVal psType As String = "", Optional ByVal retID As Int32 = 0)
        ' Both queries embed the type, and in case 0 the head name, with single quotes doubled.
        ' The numeric code or Id is concatenated as it is.
        Dim lsSql As String
        Dim lrsData As DataSet
        Select Case retID
            Case 0
                lsSql = "Select Id, BudgetHead , BudgetCode, Type, Description From LORRETOR_BudgetMaster Where Type = '" & Replace(psType, "'", "''") & "' AND BudgetHead = '" & Replace(psBudgetHead, "'", "''")
                lsSql = lsSql & "' AND BudgetCode = " & piBudgetCode
                lrsData = GetData(lsSql)
                ' If several master rows match, the first row returned is used.
                If lrsData.Tables(0).Rows.Count > 0 Then
                    piId = lrsData.Tables(0).Rows(0).Item("Id")
                Else
                    piId = 0
                    GetBudgetCode = -1
                End If
            ' Reverse lookup used by SetChallanBudgetDetails: it turns a stored master Id back
            ' into the code and name that make up a head string.
            Case 1
                lsSql = "Select Id, BudgetHead , BudgetCode, Type, Description From LORRETOR_BudgetMaster Where Type = '" & Replace(psType, "'", "''") & "' AND Id = " & piId
                lrsData = GetData(lsSql)
                If lrsData.Tables(0).Rows.Count > 0 Then
                    piBudgetCode = lrsData.Tables(0).Rows(0).Item("BudgetCode")
                    psBudgetHead = lrsData.Tables(0).Rows(0).Item("BudgetHead")
                Else
                    piBudgetCode = 0 : psBudgetHead = ""
                    GetBudgetCode = -1
                End If
        End Select

    End Function
    ''' <summary>
    ''' Builds and returns a new LORRETORChallanDetails for the challan id in pvFlagValue(0). Its
    ''' amounts and heads come only from that challan's slot rows, so header columns have no effect
    ''' on what is returned. Slots that have no row keep their defaults: zero amounts and unset
    ''' heads.
    ''' </summary>
    Public Function GetChallanDetailsRecord(ByVal plFlag As Long, ByVal ParamArray pvFlagValue() As Object)
        Dim lsSql As String
        lsSql = "SELECT  ValueId, ChallanId, ScrutinyAmount, DevelopmentCharges, " & vbCrLf _
        & " BalconyCharges, StaircaseCharges, PassageCharges, HardShipCharges, " & vbCrLf _
        & " LiftMachineRoomCharges, " & vbCrLf _
        & " RadaRodaChrges, BasementChrges, RadaRodaComboChrges , RadaRodaComboHead"
        lsSql = lsSql & " FROM BPPMC_TemplateChallanDetails WHERE " & GetChallanDetailsSQLCondition(plFlag, pvFlagValue)
        ' The result is staged in a field rather than passed as an argument, because
        ' SetChallanBudgetDetails works on objChallanDetails.
        objChallanDetails = New LORRETORChallanDetails()
        '-------------------------
        objChallanDetails.ChallanID = pvFlagValue(0)
        Call SetChallanBudgetDetails()
        '-------------------------
        GetChallanDetailsRecord = objChallanDetails
        ' Clearing the field after returning the reference leaves the returned object intact while
        ' this instance no longer holds it.
        objChallanDetails = Nothing
    End Function
    ''' <summary>
    ''' Fills objChallanDetails from the slot rows of its ChallanID. For each row it finds the
    ''' master code and name, then stores the amount, and for slots 1 to 4 and 14 a rebuilt head
    ''' string. It also changes this instance: ChallanID becomes the loaded id, and a blank
    ''' BudgetHeadType becomes "R".
    ''' </summary>
    Friend Function SetChallanBudgetDetails()
        Dim lrsData As DataSet
        Dim lrsBudgetChallanDetails As DataRow
        With objChallanDetails
            ' The type comes from the instance that called GetChallanDetailsRecord, not from the
            ' new object. Unlike the create and update paths, it is not upper-cased here.
            If Len(Trim(Me.BudgetHeadType)) = 0 Then Me.BudgetHeadType = "R"
            Dim lsBudgetHeadType As String = Me.BudgetHeadType
            Dim msSQL As String
            Me.mlChallanID = .ChallanID     'Set Here
            ' Rows are read in slot order. A slot that has more than one row ends up with the
            ' values of the last one.
            msSQL = "Select ValueID, ChallanID, BudgetID, Amount FROM BPPMC_ChallanBudgetDetails WHERE ChallanID = " & Me.mlChallanID & " Order by ValueID"

            lrsData = GetData(msSQL)
            Dim liBudgetCode As Integer = 0
            Dim liBudgetID As Integer
            Dim lsBudgetName As String
            Dim liValueID As Integer = 1
            For Each lrsBudgetChallanDetails In lrsData.Tables(0).Rows
                liBudgetID = CInt(lrsBudgetChallanDetails("BudgetID"))
                liValueID = CInt(lrsBudgetChallanDetails("ValueID"))
                ' The type passed matches the one used when the slot was written: "R" for slot 14
                ' and the caller's type for slots 1 to 4. Slots 5 to 13 pass an empty type, and
                ' their lookup result is not used below.
                If liValueID = 14 Then
                    Call GetBudgetCode(liBudgetCode, lsBudgetName, liBudgetID, "R", 1)
                Else
                    If liValueID >= 5 And liValueID <= 13 Then
                        Call GetBudgetCode(liBudgetCode, lsBudgetName, liBudgetID, "", 1)
                    Else
                        Call GetBudgetCode(liBudgetCode, lsBudgetName, liBudgetID, lsBudgetHeadType, 1)
                    End If
                End If
                ' liBudgetCode and lsBudgetName are overwritten by every lookup, found or not, so
                ' no name carries over from the previous row.
                Select Case liValueID
                    Case 1
                        .Amount1 = CDbl(lrsBudgetChallanDetails("Amount"))
                        ' For a master row with BudgetCode 210 and BudgetHead "Fees", the head
                        ' becomes "210@@Fees". A code stored as "0210" comes back without the
                        ' leading zero. A failed lookup gives "0@@", which parses back to code 0
                        ' and an empty name.
                        .ChargesHead1 = liBudgetCode & "@@" & lsBudgetName
                    Case 2
                        .Amount2 = CDbl(lrsBudgetChallanDetails("Amount"))
                        .ChargesHead2 = liBudgetCode & "@@" & lsBudgetName
                    Case 3
                        .Amount3 = CDbl(lrsBudgetChallanDetails("Amount"))
                        .ChargesHead3 = liBudgetCode & "@@" & lsBudgetName
                    Case 4
                        .Amount4 = CDbl(lrsBudgetChallanDetails("Amount"))
                        .ChargesHead4 = liBudgetCode & "@@" & lsBudgetName
                    ' Slots 5 to 13 restore only the amount; their BudgetIDs are the fixed
                    ' constants.
                    Case 5
                        .ScrutinyCharges = CDbl(lrsBudgetChallanDetails("Amount"))
                    Case 6
                        .DevelopmentCharges = CDbl(lrsBudgetChallanDetails("Amount"))
                    Case 7
                        .BalconyCharges = CDbl(lrsBudgetChallanDetails("Amount"))
                    Case 8
                        .StaircaseCharges = CDbl(lrsBudgetChallanDetails("Amount"))
                    Case 9
                        .PassageCharges = CDbl(lrsBudgetChallanDetails("Amount"))
                    Case 10
                        .HardshipCharges = CDbl(lrsBudgetChallanDetails("Amount"))
                    Case 11
                        .LiftMachineRoomCharges = CDbl(lrsBudgetChallanDetails("Amount"))
                    Case 12
                        .RadaRodaCharges = CDbl(lrsBudgetChallanDetails("Amount"))
                    Case 13
                        .BasementCharges = CDbl(lrsBudgetChallanDetails("Amount"))
                    Case 14
                        .RadaRodaComboCharges = CDbl(lrsBudgetChallanDetails("Amount"))
                        .RadaRodaComboHead = liBudgetCode & "@@" & lsBudgetName
                End Select
            Next
        End With
    End Function
    ''' <summary>
    ''' Brings the slot rows of mlChallanID in line with the current properties by walking slots 1
    ''' to 14 and inserting or updating each one. This runs outside any transaction and has no
    ''' handler here, so an exception stops the loop with earlier slots already written.
    ''' UpdateChallanDetails does not call it.
    ''' </summary>
    Public Function UpdateBudgetChallanDetails()
        Dim liCount, liBudgetID, liBudgetCode, liValueID As Integer
        Dim llSlotNo As Long
        Dim lsBudgetHeadType, lsBudgetName As String
        Dim lobjChallanBudgetDetails As New LORRETORBudgetChallanDetails()
        Me.msBudgetHeadType = UCase(Trim(Me.msBudgetHeadType))
        lsBudgetHeadType = Me.msBudgetHeadType
        If Len(Trim(Me.msBudgetHeadType)) = 0 Then lsBudgetHeadType = "R"
        liCount = 1
        ' The slot number is copied into a Long because it is passed to GetBudgetChallanDetails
        ' and assigned to ValueID.
        For liCount = 1 To 14
            llSlotNo = liCount
            Select Case liCount
                Case 1
                    If Len(Trim(Me.msChargesHead1)) > 0 Then
                        liBudgetCode = CInt(Mid(Me.msChargesHead1, 1, InStr(1, Me.msChargesHead1, "@@") - 1))
                        lsBudgetName = Mid(Me.msChargesHead1, InStr(1, Me.msChargesHead1, "@@") + 2, Len(Me.msChargesHead1))
                        Call GetBudgetCode(liBudgetCode, lsBudgetName, liBudgetID, lsBudgetHeadType)
                    Else
                        liBudgetID = 0
                    End If
                    With lobjChallanBudgetDetails
                        ' liValueID is read after this call to choose the write: 0 leads to
                        ' CreateBudgetChallanDetails, anything else to UpdateBudgetChallanDetails.
                        lobjChallanBudgetDetails = .GetBudgetChallanDetails(1, liValueID, llSlotNo, Me.mlChallanID)
                        .ValueID = llSlotNo
                        .ChallanID = Me.mlChallanID
                        .Amount = Me.mdAmount1
                        .BudgetID = liBudgetID
                        ' Slots 1 to 4 are written even when the head is blank or unresolved, with
                        ' BudgetID 0. A head cleared on the form therefore leaves a row with
                        ' BudgetID 0 rather than no row.
                        If liValueID = 0 Then
                            Call .CreateBudgetChallanDetails
                        Else
                            Call .UpdateBudgetChallanDetails()
                        End If
                    End With
                Case 2
                    If Len(Trim(Me.msChargesHead2)) > 0 Then
                        liBudgetCode = CInt(Mid(Me.msChargesHead2, 1, InStr(1, Me.msChargesHead2, "@@") - 1))
                        lsBudgetName = Mid(Me.msChargesHead2, InStr(1, Me.msChargesHead2, "@@") + 2, Len(Me.msChargesHead2))
                        Call GetBudgetCode(liBudgetCode, lsBudgetName, liBudgetID, lsBudgetHeadType)
                    Else
                        liBudgetID = 0
                    End If
                    With lobjChallanBudgetDetails
                        lobjChallanBudgetDetails = .GetBudgetChallanDetails(1, liValueID, llSlotNo, Me.mlChallanID)
                        .ValueID = llSlotNo
                        .ChallanID = Me.mlChallanID
                        .Amount = Me.mdAmount2
                        .BudgetID = liBudgetID
                        If liValueID = 0 Then
                            Call .CreateBudgetChallanDetails
                        Else
                            Call .UpdateBudgetChallanDetails()
                        End If
                    End With
                Case 3
                    If Len(Trim(Me.msChargesHead3)) > 0 Then
                        liBudgetCode = CInt(Mid(Me.msChargesHead3, 1, InStr(1, Me.msChargesHead3, "@@") - 1))
                        lsBudgetName = Mid(Me.msChargesHead3, InStr(1, Me.msChargesHead3, "@@") + 2, Len(Me.msChargesHead3))
                        Call GetBudgetCode(liBudgetCode, lsBudgetName, liBudgetID, lsBudgetHeadType)
                    Else
                        liBudgetID = 0
                    End If
                    With lobjChallanBudgetDetails
                        lobjChallanBudgetDetails = .GetBudgetChallanDetails(1, liValueID, llSlotNo, Me.mlChallanID)
                        .ValueID = llSlotNo
                        .ChallanID = Me.mlChallanID
                        .Amount = Me.mdAmount3
                        .BudgetID = liBudgetID
                        If liValueID = 0 Then
                            Call .CreateBudgetChallanDetails
                        Else
                            Call .UpdateBudgetChallanDetails()
                        End If
                    End With
                Case 4
                    If Len(Trim(Me.msChargesHead4)) > 0 Then
                        liBudgetCode = CInt(Mid(Me.msChargesHead4, 1, InStr(1, Me.msChargesHead4, "@@") - 1))
                        lsBudgetName = Mid(Me.msChargesHead4, InStr(1, Me.msChargesHead4, "@@") + 2, Len(Me.msChargesHead4))
                        Call GetBudgetCode(liBudgetCode, lsBudgetName, liBudgetID, lsBudgetHeadType)
                    Else
                        liBudgetID = 0
                    End If
                    With lobjChallanBudgetDetails
                        lobjChallanBudgetDetails = .GetBudgetChallanDetails(1, liValueID, llSlotNo, Me.mlChallanID)
                        .ValueID = llSlotNo
                        .ChallanID = Me.mlChallanID
                        .Amount = Me.mdAmount4
                        .BudgetID = liBudgetID
                        If liValueID = 0 Then
                            Call .CreateBudgetChallanDetails
                        Else
                            Call .UpdateBudgetChallanDetails()
                        End If
                    End With
                Case 5
                    With lobjChallanBudgetDetails
                        lobjChallanBudgetDetails = .GetBudgetChallanDetails(1, liValueID, llSlotNo, Me.mlChallanID)
                        .ValueID = llSlotNo
                        .ChallanID = Me.mlChallanID
                        .Amount = Me.mdScrutinyAmount
                        .BudgetID = CNSTScrutinyAmount
                        If liValueID = 0 Then
                            ' A missing slot 5 to 13 row is created only when CLng of the amount
                            ' is non-zero. CLng rounds to even, so 0.4 and 0.5 become 0 and are
                            ' skipped, while 1.5 becomes 2 and is written. An existing row is
                            ' always updated, even to zero.
                            If CLng(.Amount) <> 0 Then Call .CreateBudgetChallanDetails
                        Else
                            Call .UpdateBudgetChallanDetails()
                        End If
                    End With
                Case 6
                    With lobjChallanBudgetDetails
                        lobjChallanBudgetDetails = .GetBudgetChallanDetails(1, liValueID, llSlotNo, Me.mlChallanID)
                        .ValueID = llSlotNo
                        .ChallanID = Me.mlChallanID
                        .Amount = Me.mdDevelopmentCharges
                        .BudgetID = CNSTDevelopmentCharges
                        If liValueID = 0 Then
                            If CLng(.Amount) <> 0 Then Call .CreateBudgetChallanDetails
                        Else
                            Call .UpdateBudgetChallanDetails()
                        End If
                    End With
                Case 7
                    With lobjChallanBudgetDetails
                        lobjChallanBudgetDetails = .GetBudgetChallanDetails(1, liValueID, llSlotNo, Me.mlChallanID)
                        .ValueID = llSlotNo
                        .ChallanID = Me.mlChallanID
                        .Amount = Me.mdBalconyCharges
                        .BudgetID = CNSTBalconyCharges
                        If liValueID = 0 Then
                            If CLng(.Amount) <> 0 Then Call .CreateBudgetChallanDetails
                        Else
                            Call .UpdateBudgetChallanDetails()
                        End If
                    End With
                Case 8
                    With lobjChallanBudgetDetails
                        lobjChallanBudgetDetails = .GetBudgetChallanDetails(1, liValueID, llSlotNo, Me.mlChallanID)
                        .ValueID = llSlotNo
                        .ChallanID = Me.mlChallanID
                        .Amount = Me.mdStaircaseCharges
                        .BudgetID = CNSTStaircaseCharges
                        If liValueID = 0 Then
                            If CLng(.Amount) <> 0 Then Call .CreateBudgetChallanDetails
                        Else
                            Call .UpdateBudgetChallanDetails()
                        End If
                    End With
                Case 9
                    With lobjChallanBudgetDetails
                        lobjChallanBudgetDetails = .GetBudgetChallanDetails(1, liValueID, llSlotNo, Me.mlChallanID)
                        .ValueID = llSlotNo
                        .ChallanID = Me.mlChallanID
                        .Amount = Me.mdPassageCharges
                        .BudgetID = CNSTPassageCharges
                        If liValueID = 0 Then
                            If CLng(.Amount) <> 0 Then Call .CreateBudgetChallanDetails
                        Else
                            Call .UpdateBudgetChallanDetails()
                        End If
                    End With
                Case 10
                    With lobjChallanBudgetDetails
                        lobjChallanBudgetDetails = .GetBudgetChallanDetails(1, liValueID, llSlotNo, Me.mlChallanID)
                        .ValueID = llSlotNo
                        .ChallanID = Me.mlChallanID
                        .Amount = Me.mdHardshipCharges
                        .BudgetID = CNSTHardShipCharges
                        If liValueID = 0 Then
                            If CLng(.Amount) <> 0 Then Call .CreateBudgetChallanDetails
                        Else
                            Call .UpdateBudgetChallanDetails()
                        End If
                    End With
                Case 11
                    With lobjChallanBudgetDetails
                        lobjChallanBudgetDetails = .GetBudgetChallanDetails(1, liValueID, llSlotNo, Me.mlChallanID)
                        .ValueID = llSlotNo
                        .ChallanID = Me.mlChallanID
                        .Amount = Me.mdLiftMachineRoomCharges
                        .BudgetID = CNSTLiftMachineRoomCharges
                        If liValueID = 0 Then
                            If CLng(.Amount) <> 0 Then Call .CreateBudgetChallanDetails
                        Else
                            Call .UpdateBudgetChallanDetails()
                        End If
                    End With
                Case 12
                    With lobjChallanBudgetDetails
                        lobjChallanBudgetDetails = .GetBudgetChallanDetails(1, liValueID, llSlotNo, Me.mlChallanID)
                        .ValueID = llSlotNo
                        .ChallanID = Me.mlChallanID
                        .Amount = Me.mdRadaRodaChrges
                        .BudgetID = CNSTRadaRodaChrges
                        If liValueID = 0 Then
                            If CLng(.Amount) <> 0 Then Call .CreateBudgetChallanDetails
                        Else
                            Call .UpdateBudgetChallanDetails()
                        End If
                    End With
                Case 13
                    With lobjChallanBudgetDetails
                        lobjChallanBudgetDetails = .GetBudgetChallanDetails(1, liValueID, llSlotNo, Me.mlChallanID)
                        .ValueID = llSlotNo
                        .ChallanID = Me.mlChallanID
                        .Amount = Me.mdBasementChrges
                        .BudgetID = CNSTBasementChrges
                        If liValueID = 0 Then
                            If CLng(.Amount) <> 0 Then Call .CreateBudgetChallanDetails
                        Else
                            Call .UpdateBudgetChallanDetails()
                        End If
                    End With
                Case 14
                    If Len(Trim(Me.msRadaRodaComboHead)) > 0 Then
                        liBudgetCode = CInt(Mid(Me.msRadaRodaComboHead, 1, InStr(1, Me.msRadaRodaComboHead, "@@") - 1))
                        lsBudgetName = Mid(Me.msRadaRodaComboHead, InStr(1, Me.msRadaRodaComboHead, "@@") + 2, Len(Me.msRadaRodaComboHead))
                        ' As in CreateChallanBudgetDetails, slot 14 is looked up with type "R".
                        ' Like slots 1 to 4, it is inserted or updated even when liBudgetID ends
                        ' up 0.
                        Call GetBudgetCode(liBudgetCode, lsBudgetName, liBudgetID, "R")
                    Else
                        liBudgetID = 0
                    End If
                    With lobjChallanBudgetDetails
                        lobjChallanBudgetDetails = .GetBudgetChallanDetails(1, liValueID, llSlotNo, Me.mlChallanID)
                        .ValueID = llSlotNo
                        .ChallanID = Me.mlChallanID
                        .Amount = Me.mdRadaRodaComboChrges
                        .BudgetID = liBudgetID
                        If liValueID = 0 Then
                            Call .CreateBudgetChallanDetails
                        Else
                            Call .UpdateBudgetChallanDetails()
                        End If
                    End With
            End Select
        Next
    End Function
End Class
