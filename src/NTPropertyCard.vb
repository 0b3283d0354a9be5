' Reads and writes a property card for a proposal: one head row in NT_PropCardHead and child rows
' in four tables (card details, owners, attorney groups and attorneys), all on the TCDataSource
' data source. Each write builds one SQL statement as text and wraps it in its own
' BeginTrans/CommitTrans pair. Text and dates go through GetQuote, and numbers are appended as
' they are. On any exception a write rolls back and logs the message instead of rethrowing. The
' head is written through Save, and an insert stores the new ID in mlCardID. Every child insert
' and update takes its CardID from that field, so Save must succeed on the same instance first.
' Reads return a new card object or a DataTable and leave the instance they are called on
' unchanged.
Imports System.Text

''' <summary>
''' One instance carries the head's four values and is also the handle for its child rows, and
''' mlCardID links the two.
''' </summary>
Public Class NTPropertyCard

    ''' <summary>
    ''' Written by the head insert and the head update. The child methods take ProposalID as an
    ''' argument and do not read this field.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Stays 0 until a head insert succeeds, and a failed insert sets it back to 0. Save treats any
    ''' value above 0 as an existing row. Every child insert writes this value as CardID, and every
    ''' child update matches on it.
    ''' </summary>
    Private mlCardID As Long = 0
    ''' <summary>
    ''' Written into the CardCount column as a bare number on both insert and update.
    ''' </summary>
    Private mbCardCount As Integer = 0
    ''' <summary>
    ''' A new card holds an empty string here, which passes through GetQuote on insert and update.
    ''' </summary>
    Private msCardRemarks As String = ""

    ''' <summary>
    ''' Setting this directly points Save and the child methods at an existing head without loading
    ''' it. Any value above 0 makes Save update instead of insert.
    ''' </summary>
    Public Property CardID() As Long
        Get
            CardID = mlCardID
        End Get
        Set(ByVal Value As Long)
            mlCardID = Value
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            ProposalID = mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property CardCount() As Integer
        Get
            CardCount = mbCardCount
        End Get
        Set(ByVal Value As Integer)
            mbCardCount = Value
        End Set
    End Property

    Public Property CardRemarks() As String
        Get
            CardRemarks = msCardRemarks
        End Get
        Set(ByVal Value As String)
            msCardRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Inserts the head from the three fields, keeps the value AddData returns as mlCardID, and
    ''' returns it. Example: ProposalID 12 and CardCount 3 give VALUES (12, 3, &lt;quoted
    ''' remarks&gt;). On any exception the transaction is rolled back, the result and mlCardID both
    ''' become 0, and the message is logged. The caller therefore sees 0 and never an exception.
    ''' </summary>
    Private Function CreateNTPropertyCardHead()
        Dim lsSQL As New StringBuilder
        Dim lbTransactionOn As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_PropCardHead").Append("(ProposalID, CardCount,").Append("CardRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(mbCardCount & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msCardRemarks) & ")")

            ' The flag returned here is handed back to CommitTrans or RollBackTrans. If BeginTrans
            ' itself throws, the flag is still False when it reaches RollBackTrans.
            lbTransactionOn = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' mlCardID is set before the commit. If the commit throws, the catch block clears it
            ' again, so the next Save attempts an insert.
            mlCardID = RALNETEC.DataAccess.clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_PropCardHead", "TCDataSource")
            CreateNTPropertyCardHead = mlCardID
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbTransactionOn, "TCDataSource")

        Catch exp As Exception
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbTransactionOn, "TCDataSource")
            CreateNTPropertyCardHead = 0
            mlCardID = 0
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "CreateNTPropertyCardHead", exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills a new card, not Me, and returns it with ProposalID set even when no row matches.
    ''' Example: (12) gives WHERE ProposalID = 12, and (12, 3) adds AND CardID = 3. When several
    ''' rows match, only the first is used. On any exception the message is logged and the function
    ''' returns Nothing. Because Me is untouched, child methods must be called on the returned
    ''' object for its CardID to be used.
    ''' </summary>
    Public Function GetNTPropertyCardHeadByID(ByVal plProposalID As Long, Optional ByVal plCardID As Long = 0) As Object
        Dim ldtNTPropertyCard As System.Data.DataTable
        Dim lsSQL As New StringBuilder
        Dim lNTPropertyCard As NTPropertyCard

        Try

            lsSQL.Append("SELECT CardID, ProposalID,").Append("CardCount, CardRemarks").Append(" FROM NT_PropCardHead").Append(" WHERE ProposalID = ").Append(plProposalID)

            ' 0 is the default of the optional argument and means "any card", so a CardID of 0
            ' cannot be searched for.
            If plCardID <> 0 Then
                lsSQL.Append(" AND CardID = ").Append(plCardID)
            End If

            ' Any exception here, including from reading Tables(0), is caught below and leaves the
            ' function returning Nothing.
            ldtNTPropertyCard = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            lNTPropertyCard = New NTPropertyCard()
            lNTPropertyCard.ProposalID = plProposalID

            ' With no matching row, the returned card keeps CardID 0, CardCount 0 and empty
            ' remarks, so Save on it inserts a new head.
            If ldtNTPropertyCard.Rows.Count <> 0 Then
                Me.Initialise_NTPropertyCardHead(lNTPropertyCard, ldtNTPropertyCard.Rows(0))
            End If

            GetNTPropertyCardHeadByID = lNTPropertyCard
        Catch exp As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "GetNTPropertyCardHeadByID", exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the four columns by name into the given card through implicit conversion. A DBNull in
    ''' any of them cannot be converted and throws. GetNTPropertyCardHeadByID catches that, logs it
    ''' and returns Nothing.
    ''' </summary>
    Private Sub Initialise_NTPropertyCardHead(ByRef pyNTPropertyCard As NTPropertyCard, ByVal pdtNTPropertyCard As DataRow)
        With pyNTPropertyCard
            .CardID = pdtNTPropertyCard("CardID")
            .ProposalID = pdtNTPropertyCard("ProposalID")
            .CardCount = pdtNTPropertyCard("CardCount")
            .CardRemarks = pdtNTPropertyCard("CardRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Rewrites ProposalID, CardCount and CardRemarks of the head whose CardID is mlCardID, and
    ''' never changes CardID itself. Returns whatever UpdateData returns. On an exception it rolls
    ''' back, logs and returns Nothing, where the insert would return 0.
    ''' </summary>
    Private Function UpdateNTPropertyCardHead()
        Dim lsSQL As New StringBuilder
        Dim lbTransactionOn As Boolean
        Try
            ' Example: mlCardID 5, ProposalID 12 and CardCount 3 give SET ProposalID = 12,
            ' CardCount = 3, CardRemarks = <quoted> WHERE CardID = 5.
            lsSQL.Append("UPDATE NT_PropCardHead ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("CardCount = ").Append(mbCardCount & ", ").Append("CardRemarks = " & RALNETEC.DataAccess.clsFunctions.GetQuote(msCardRemarks)).Append(" WHERE CardID = ").Append(mlCardID)
            lbTransactionOn = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            UpdateNTPropertyCardHead = RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbTransactionOn, "TCDataSource")

        Catch exp As Exception
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbTransactionOn, "TCDataSource")
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "UpdateNTPropertyCardHead", exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses insert or update from mlCardID alone. Example: a new card with CardID 0 inserts and
    ''' returns the new ID. mlCardID now holds that ID, so a second Save on the same instance
    ''' updates the same row. Negative IDs also insert. The return is the new ID in one branch and
    ''' UpdateData's result in the other, so its meaning depends on which branch ran.
    ''' </summary>
    Public Function Save()
        If mlCardID > 0 Then
            Save = UpdateNTPropertyCardHead()
        Else
            Save = CreateNTPropertyCardHead()
        End If
    End Function

    ''' <summary>
    ''' Inserts one card detail row linked by mlCardID. ProposalID comes from the argument and is
    ''' not compared with mlProposalID. Text fields and CardDate go through GetQuote, while the
    ''' counts, CumulativeArea and BIChecked are appended as their string forms. Returns the AddData
    ''' result, or 0 after a rolled-back, logged failure.
    ''' </summary>
    Public Function CreateNTPropertyCardDetails(ByVal ProposalID As Long, _
                                              ByVal CardNo As Integer, _
                                              ByVal SurveyNo As String, _
                                              ByVal SheetNo As String, _
                                              ByVal CardDate As Date, _
                                              ByVal OwnerCount As Integer, _
                                              ByVal CumulativeArea As Double, _
                                              ByVal AreaDivision As String, _
                                              ByVal AreaGroupCount As Integer, _
                                              ByVal PAHCount As Integer, _
                                              ByVal PAHGroupCount As Integer, _
                                              ByVal BIChecked As Byte) As Object
        Dim lsSQL As New StringBuilder
        Dim lbTransactionOn As Boolean
        Try
            ' Example: mlCardID 5, CardNo 2 and ProposalID 12 begin the values as VALUES(5, 2, 12,
            ' ...), following the column order CardID, CardNo, ProposalID. The column list and the
            ' value list must be edited together.
            lsSQL.Append("INSERT INTO NT_PropCardDetails").Append("(CardID, CardNo,").Append("ProposalID, SurveyNo,").Append("SheetNo, CardDate,").Append("OwnerCount, CumulativeArea,").Append("AreaDivision, AreaGroupCount,").Append("PAHCount, PAHGroupCount,").Append("BIChecked) ").Append("VALUES(").Append(mlCardID & ", ").Append(CardNo & ", ").Append(ProposalID & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(SurveyNo) & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(SheetNo) & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(CardDate) & ", ").Append(OwnerCount & ", ").Append(CumulativeArea & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(AreaDivision) & " , ").Append(AreaGroupCount & ", ").Append(PAHCount & ", ").Append(PAHGroupCount & ", ").Append(BIChecked & ")")
            lbTransactionOn = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            CreateNTPropertyCardDetails = RALNETEC.DataAccess.clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_PropCardDetails", "TCDataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbTransactionOn, "TCDataSource")

        Catch exp As Exception
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbTransactionOn, "TCDataSource")
            CreateNTPropertyCardDetails = 0
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "CreateNTPropertyCardDetails", exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' CardID is always part of the filter, while ProposalID and CardNo narrow it only when
    ''' nonzero. Example: (7, 0, 2) gives WHERE CardID = 7 AND CardNo = 2. Returns the first table
    ''' of the result, which may have no rows. On an exception it logs and returns Nothing, so
    ''' callers must check for Nothing as well as for an empty table.
    ''' </summary>
    Public Function GetNTPropertyCardDetailsByID(ByVal plCardID As Long, Optional ByVal plProposalID As Long = 0, Optional ByVal piCardNo As Integer = 0) As DataTable
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append("SELECT CardID, CardNo,").Append("ProposalID, SurveyNo,").Append("SheetNo, CardDate,").Append("OwnerCount, CumulativeArea,").Append("AreaDivision, AreaGroupCount,").Append("PAHCount, PAHGroupCount,").Append("BIChecked").Append(" FROM NT_PropCardDetails").Append(" WHERE CardID = ").Append(plCardID)
            If Not plProposalID = 0 Then
                lsSQL.Append(" AND ProposalID = ").Append(plProposalID)
            End If
            If Not piCardNo = 0 Then
                lsSQL.Append(" AND CardNo = ").Append(piCardNo)
            End If


            Dim dtNTPropertyCardDetails As DataTable
            dtNTPropertyCardDetails = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            GetNTPropertyCardDetailsByID = dtNTPropertyCardDetails
        Catch exp As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "GetNTPropertyCardDetailsByID", exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rewrites a detail row of the card in mlCardID. CardNo is assigned the same value it is
    ''' matched on, so its number stays the same. ProposalID is only matched and never set. Nothing
    ''' is assigned to the result, so it returns Nothing whether UpdateData succeeds or fails, and
    ''' failures show only in the error log.
    ''' </summary>
    Friend Function UpdateNTPropertyCardDetails(ByVal ProposalID As Long, _
                                                ByVal CardNo As Integer, _
                                                ByVal SurveyNo As String, _
                                                ByVal SheetNo As String, _
                                                ByVal CardDate As Date, _
                                                ByVal OwnerCount As Integer, _
                                                ByVal CumulativeArea As Double, _
                                                ByVal AreaDivision As String, _
                                                ByVal AreaGroupCount As Integer, _
                                                ByVal PAHCount As Integer, _
                                                ByVal PAHGroupCount As Integer, _
                                                ByVal BIChecked As Byte) As Object

        Dim lsSQL As New StringBuilder
        Dim lbTransactionOn As Boolean
        Try
            ' CardNo picks out the detail row of this card and proposal that gets these values.
            lsSQL.Append("UPDATE NT_PropCardDetails ").Append("SET CardNo = ").Append(CardNo & ", ").Append("SurveyNo = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(SurveyNo) & ", ").Append("SheetNo = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(SheetNo) & ", ").Append("CardDate = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(CardDate) & ", ").Append("OwnerCount = ").Append(OwnerCount & ", ").Append("CumulativeArea = ").Append(CumulativeArea & ", ").Append("AreaDivision = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(AreaDivision) & ", ").Append("AreaGroupCount = ").Append(AreaGroupCount & ", ").Append("PAHCount = ").Append(PAHCount & ", ").Append("PAHGroupCount = ").Append(PAHGroupCount & ", ").Append("BIChecked = ").Append(BIChecked).Append(" WHERE CardID = ").Append(mlCardID).Append(" AND ProposalID = ").Append(ProposalID).Append(" AND CardNo = ").Append(CardNo)

            lbTransactionOn = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbTransactionOn, "TCDataSource")

        Catch exp As Exception
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbTransactionOn, "TCDataSource")
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "UpdateNTPropertyCardDetails", exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Inserts one owner row for the card in mlCardID, with IsProposer and BIChecked written as
    ''' numbers. Returns the AddData result, or 0 after a rolled-back, logged failure.
    ''' </summary>
    Public Function CreateNTPropertyCardOwnershipDetails(ByVal ProposalID As Long, _
                                                        ByVal OwnerName As String, _
                                                        ByVal IsProposer As Byte, _
                                                        ByVal IndivisualArea As Double, _
                                                        ByVal OwnerGroupNo As String, _
                                                        ByVal OwnerSignStatus As String, _
                                                        ByVal Encumbrances As String, _
                                                        ByVal OwnerType As String, _
                                                        ByVal BIChecked As Byte) As Object
        Dim lsSQL As New StringBuilder
        Dim lbTransactionOn As Boolean
        Try
            ' Example: mlCardID 5, ProposalID 12 and IsProposer 1 start the values as VALUES(5,
            ' 12, <quoted name>, 1, ...). Each value sits in the same position as its column in
            ' the list before it.
            lsSQL.Append("INSERT INTO NT_PropCardOwnerDetails").Append("(CardID, ProposalID,").Append("OwnerName, IsProposer,").Append("IndivisualArea, OwnerGroupNo,").Append("OwnerSignStatus, Encumbrances,").Append("OwnerType, BIChecked) ").Append("VALUES(").Append(mlCardID & ", ").Append(ProposalID & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(OwnerName) & ", ").Append(IsProposer & ", ").Append(IndivisualArea & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(OwnerGroupNo) & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(OwnerSignStatus) & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(Encumbrances) & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(OwnerType) & ", ").Append(BIChecked & ")")

            lbTransactionOn = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            CreateNTPropertyCardOwnershipDetails = RALNETEC.DataAccess.clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_PropCardOwnerDetails", "TCDataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbTransactionOn, "TCDataSource")

        Catch exp As Exception
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbTransactionOn, "TCDataSource")
            CreateNTPropertyCardOwnershipDetails = 0
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "CreateNTPropertyCardOwnershipDetails", exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns every owner row of a card, narrowed to one proposal only when plProposalID is
    ''' nonzero. Example: (7, 12) gives WHERE CardID = 7 AND ProposalID = 12. A failure is logged
    ''' and yields Nothing, not an empty table.
    ''' </summary>
    Public Function GetNTPropertyCardOwnershipDetailsByID(ByVal plCardID As Long, Optional ByVal plProposalID As Long = 0) As DataTable
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append("SELECT CardID, ProposalID,").Append("OwnerName, IsProposer,").Append("IndivisualArea, OwnerGroupNo,").Append("OwnerSignStatus, Encumbrances,").Append("OwnerType, BIChecked").Append(" FROM NT_PropCardOwnerDetails").Append(" WHERE CardID = ").Append(plCardID)
            If Not plProposalID = 0 Then
                lsSQL.Append(" AND ProposalID = ").Append(plProposalID)
            End If


            Dim dtNTPropertyCardOwnershipDetail As DataTable
            dtNTPropertyCardOwnershipDetail = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            GetNTPropertyCardOwnershipDetailsByID = dtNTPropertyCardOwnershipDetail
        Catch exp As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "GetNTPropertyCardOwnershipDetailsByID", exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' OwnerName is assigned the same value it is matched on, so this cannot rename an owner, and
    ''' only the other seven columns take new values. Friend scope limits callers to this assembly.
    ''' Nothing is assigned to the result, so it returns Nothing on success and on failure.
    ''' </summary>
    Friend Function UpdateNTPropertyCardOwnershipDetails(ByVal ProposalID As Long, _
                                                        ByVal OwnerName As String, _
                                                        ByVal IsProposer As Byte, _
                                                        ByVal IndivisualArea As Double, _
                                                        ByVal OwnerGroupNo As String, _
                                                        ByVal OwnerSignStatus As String, _
                                                        ByVal Encumbrances As String, _
                                                        ByVal OwnerType As String, _
                                                        ByVal BIChecked As Byte) As Object
        Dim lsSQL As New StringBuilder
        Dim lbTransactionOn As Boolean
        Try
            lsSQL.Append("UPDATE NT_PropCardOwnerDetails ").Append("SET OwnerName = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(OwnerName) & ", ").Append("IsProposer = ").Append(IsProposer & ", ").Append("IndivisualArea = ").Append(IndivisualArea & ", ").Append("OwnerGroupNo = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(OwnerGroupNo) & ", ").Append("OwnerSignStatus = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(OwnerSignStatus) & ", ").Append("Encumbrances = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(Encumbrances) & ", ").Append("OwnerType = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(OwnerType) & ", ").Append("BIChecked = ").Append(BIChecked)
            ' OwnerName picks out the owner row of this CardID and ProposalID that gets the values.
            lsSQL.Append(" WHERE CardID = ").Append(mlCardID)
            lsSQL.Append(" AND ProposalID = ").Append(ProposalID)
            ' Several owner rows with this name under the same card and proposal all receive the
            ' new values.
            lsSQL.Append(" AND OwnerName = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(OwnerName))

            lbTransactionOn = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbTransactionOn, "TCDataSource")

        Catch exp As Exception
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbTransactionOn, "TCDataSource")
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "UpdateNTPropertyCardOwnershipDetails", exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Inserts one attorney group row for mlCardID, with GroupNo quoted as text and PAHSigned and
    ''' BIChecked written as numbers. Returns the AddData result, or 0 after rollback and logging.
    ''' </summary>
    Public Function CreateNTPropertyCardAttornyGroupDetails(ByVal ProposalID As Long, _
                                                            ByVal HolderName As String, _
                                                            ByVal GroupNo As String, _
                                                            ByVal PAHSigned As Byte, _
                                                            ByVal BIChecked As Byte) As Object

        Dim lsSQL As New StringBuilder
        Dim lbTransactionOn As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_PropCardAttorGrpDetails").Append("(CardID, ProposalID,").Append("HolderName, GroupNo,").Append("PAHSigned, BIChecked) ").Append("VALUES(").Append(mlCardID & ", ").Append(ProposalID & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(HolderName) & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(GroupNo) & ", ").Append(PAHSigned & ", ").Append(BIChecked & ")")

            lbTransactionOn = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            CreateNTPropertyCardAttornyGroupDetails = RALNETEC.DataAccess.clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_PropCardAttorGrpDetails", "TCDataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbTransactionOn, "TCDataSource")

        Catch exp As Exception
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbTransactionOn, "TCDataSource")
            CreateNTPropertyCardAttornyGroupDetails = 0
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "CreateNTPropertyCardAttornyGroupDetails", exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Filters like the other child reads: CardID always, and ProposalID only when nonzero. Returns
    ''' Nothing after a logged failure.
    ''' </summary>
    Public Function GetNTPropertyCardAttornyGroupDetailsByID(ByVal plCardID As Long, Optional ByVal plProposalID As Long = 0) As DataTable
        Dim lsSQL As New StringBuilder
        Try

            lsSQL.Append("SELECT CardID, ProposalID,").Append("HolderName, GroupNo,").Append("PAHSigned, BIChecked").Append(" FROM NT_PropCardAttorGrpDetails").Append(" WHERE CardID = ").Append(plCardID)
            If Not plProposalID = 0 Then
                lsSQL.Append(" AND ProposalID = ").Append(plProposalID)
            End If

            Dim dtNTPropertyCardAttornyGrouds As DataTable
            dtNTPropertyCardAttornyGrouds = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            GetNTPropertyCardAttornyGroupDetailsByID = dtNTPropertyCardAttornyGrouds
        Catch exp As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "GetNTPropertyCardAttornyGroupDetailsByID", exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' HolderName is assigned the value it is matched on, so only GroupNo, PAHSigned and BIChecked
    ''' change. Every row of this card and proposal with that holder name is updated. Returns
    ''' Nothing in every case.
    ''' </summary>
    Friend Function UpdateNTPropertyCardAttornyGroupDetails(ByVal ProposalID As Long, _
                                                            ByVal HolderName As String, _
                                                            ByVal GroupNo As String, _
                                                            ByVal PAHSigned As Byte, _
                                                            ByVal BIChecked As Byte) As Object
        Dim lsSQL As New StringBuilder
        Dim lbTransactionOn As Boolean
        Try
            ' HolderName picks out the attorney group row of this CardID and ProposalID.
            lsSQL.Append("UPDATE NT_PropCardAttorGrpDetails ").Append("SET HolderName = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(HolderName) & ", ").Append("GroupNo = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(GroupNo) & ", ").Append("PAHSigned = ").Append(PAHSigned & ", ").Append("BIChecked = ").Append(BIChecked).Append(" WHERE CardID = ").Append(mlCardID).Append(" AND ProposalID = ").Append(ProposalID).Append(" AND HolderName = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(HolderName))

            lbTransactionOn = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbTransactionOn, "TCDataSource")

        Catch exp As Exception
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbTransactionOn, "TCDataSource")
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "UpdateNTPropertyCardAttornyGroupDetails", exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Inserts one attorney row for mlCardID. Area is appended as a number, and HolderName,
    ''' GivenByName and RegNo go through GetQuote. Returns the AddData result, or 0 after a logged
    ''' failure.
    ''' </summary>
    Public Function CreateNTPropertyCardAttornyDetails(ByVal ProposalID As Long, _
                                                        ByVal HolderName As String, _
                                                        ByVal GivenByName As String, _
                                                        ByVal Area As Double, _
                                                        ByVal RegNo As String, _
                                                        ByVal BIChecked As Byte) As Object
        Dim lsSQL As New StringBuilder
        Dim lbTransactionOn As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_PropCardAttorDetails").Append("(CardID, ProposalID,").Append("HolderName, GivenByName,").Append("Area, RegNo,").Append("BIChecked) ").Append("VALUES(").Append(mlCardID & ", ").Append(ProposalID & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(HolderName) & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(GivenByName) & ", ").Append(Area & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(RegNo) & ", ").Append(BIChecked & ")")

            lbTransactionOn = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            CreateNTPropertyCardAttornyDetails = RALNETEC.DataAccess.clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_PropCardAttorDetails", "TCDataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbTransactionOn, "TCDataSource")

        Catch exp As Exception
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbTransactionOn, "TCDataSource")
            CreateNTPropertyCardAttornyDetails = 0
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "CreateNTPropertyCardAttornyDetails", exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' The CardID condition is joined into one string before it is appended, which gives the same
    ''' SQL text as the other reads. A nonzero plProposalID narrows the result further. Returns
    ''' Nothing after a logged failure.
    ''' </summary>
    Public Function GetNTPropertyCardAttornyDetailsByID(ByVal plCardID As Long, Optional ByVal plProposalID As Long = 0) As DataTable
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append("SELECT CardID, ProposalID,").Append("HolderName, GivenByName,").Append("Area, RegNo,").Append("BIChecked").Append(" FROM NT_PropCardAttorDetails").Append(" WHERE CardID = " & plCardID)
            If Not plProposalID = 0 Then
                lsSQL.Append(" AND ProposalID = ").Append(plProposalID)
            End If


            Dim dtNTPropertyCardAttornyDetail As DataTable
            dtNTPropertyCardAttornyDetail = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            GetNTPropertyCardAttornyDetailsByID = dtNTPropertyCardAttornyDetail
        Catch exp As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "GetNTPropertyCardAttornyDetailsByID", exp.Message)
        End Try
    End Function
    ''' <summary>
    ''' Public, unlike the other child updates. HolderName and GivenByName are set to the values
    ''' they are matched on, so they stay the same and only Area, RegNo and BIChecked change.
    ''' Nothing is assigned to the result, so it returns Nothing on success and on failure.
    ''' </summary>
    Public Function UpdateNTPropertyCardAttornyDetails(ByVal ProposalID As Long, _
                                                        ByVal HolderName As String, _
                                                        ByVal GivenByName As String, _
                                                        ByVal Area As Double, _
                                                        ByVal RegNo As String, _
                                                        ByVal BIChecked As Byte) As Object
        Dim lsSQL As New StringBuilder
        Dim lbTransactionOn As Boolean
        Try
            ' HolderName and GivenByName pick out the attorney row of this CardID and ProposalID.
            lsSQL.Append("UPDATE NT_PropCardAttorDetails ").Append("SET HolderName = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(HolderName) & ", ").Append("GivenByName = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(GivenByName) & ", ").Append("Area = ").Append(Area & ", ").Append("RegNo = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(RegNo) & ", ").Append("BIChecked = ").Append(BIChecked).Append(" WHERE CardID = ").Append(mlCardID).Append(" AND ProposalID = ").Append(ProposalID).Append(" AND HolderName = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(HolderName)).Append(" AND GivenByName = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(GivenByName))

            lbTransactionOn = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbTransactionOn, "TCDataSource")

        Catch exp As Exception
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbTransactionOn, "TCDataSource")
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "UpdateNTPropertyCardAttornyDetails", exp.Message)
        End Try
    End Function

End Class
