Option Strict Off
Option Explicit On

Imports RALNETEC.DataAccess

''' <summary>
''' Holds one row of the BPPMC_TemplateProposals table as private fields behind read/write
''' properties, and moves that row to and from the "DataSource" database. CreateProposal opens a
''' transaction, takes a new key from the ClassIdentity counter through GetNextId, inserts every
''' field as literal SQL text, and stores the key in ProposalID before committing. GetProposalRecord
''' selects a row by ProposalID or DocId, using a flag that GetProposalSQLCondition turns into a
''' WHERE clause, and copies the first returned row into the properties through
''' Ini_LORRETORProposal. UpdateProposal writes every field back to the row whose ProposalID equals
''' mlProposalID, so a create or a load must set that key first. CreateProposal, GetProposalRecord
''' and UpdateProposal catch exceptions, log them through clsFunctions.ErrorLog and do not rethrow
''' them.
''' </summary>
Public Class LORRETORProposal

    ''' <summary>
    ''' Written to the DocId column on insert and update. It stays 0 until it is set or loaded.
    ''' </summary>
    Private mlDocId As Long = 0
    ''' <summary>
    ''' Key that the WHERE clause in UpdateProposal uses. It stays 0 until CreateProposal assigns
    ''' the new id or Ini_LORRETORProposal loads a row.
    ''' </summary>
    Private mlProposalID As Long = 0
    Private msTitle As String
    Private msTempNo As String
    Private msBCPNo As String
    ''' <summary>
    ''' If this is never set, it keeps the Date type's default value, and GetQuote receives that
    ''' value on insert and update like any other date.
    ''' </summary>
    Private mdtInwardDate As Date
    Private msAreaCode As String
    Private msCaseType As String
    ''' <summary>
    ''' Integer fields, Long fields and Double fields are appended to the SQL without quotes. String
    ''' fields and Date fields go through clsFunctions.GetQuote.
    ''' </summary>
    Private miRevNo As Integer = 0
    Private msOwnerFName As String
    Private msOwnerMName As String
    Private msOwnerLName As String
    Private msPahFName As String
    Private msPahMName As String
    Private msPahLName As String
    Private msOwnerAddrress As String
    Private msOwnerPeth As String
    Private msPahAddress As String
    Private msPahPeth As String
    Private msSurveyNo As String
    Private msHissaNo As String
    Private msPlotNo As String
    Private msSocietyName As String
    Private msCTSNo As String
    Private msFinalPlotNo As String
    Private msProposalRemarks As String
    Private mlBIId As Long = 0
    Private msBIName As String
    Private msBIAECheck As String
    Private mlAEId As Long = 0
    Private msAEName As String
    Private mlArchId As Long = 0
    Private msArchitectName As String
    Private msProposalType As String
    Private msProposalOtherType As String
    Private msPlotChecklist As String
    ''' <summary>
    ''' When concatenated into SQL, each Double is turned into text by VB's string conversion. That
    ''' conversion follows the current culture's number format.
    ''' </summary>
    Private mdPlotArea As Double = 0
    Private mdFSI As Double = 0
    Private mdScrutinyFees As Double = 0
    Private msCaseTrack As String
    Private msDocCheckList As String
    Private msSiteVisitCheckList As String
    Private msCaseSubType As String
    Private msCaseDept As String
    Private msProposalStatus As String
    Private mdtApprovalDate As Date

    Private mAL As ArrayList


    Public Property DocId() As Long
        Get
            DocId = mlDocId
        End Get
        Set(ByVal Value As Long)
            mlDocId = Value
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
    Public Property Title() As String
        Get
            Title = msTitle
        End Get
        Set(ByVal Value As String)
            msTitle = Value
        End Set
    End Property
    Public Property TempNo() As String
        Get
            TempNo = msTempNo
        End Get
        Set(ByVal Value As String)
            msTempNo = Value
        End Set
    End Property
    Public Property BCPNo() As String
        Get
            BCPNo = msBCPNo
        End Get
        Set(ByVal Value As String)
            msBCPNo = Value
        End Set
    End Property
    Public Property InwardDate() As Date
        Get
            InwardDate = mdtInwardDate
        End Get
        Set(ByVal Value As Date)
            mdtInwardDate = Value
        End Set
    End Property
    Public Property AreaCode() As String
        Get
            AreaCode = msAreaCode
        End Get
        Set(ByVal Value As String)
            msAreaCode = Value
        End Set
    End Property
    Public Property CaseType() As String
        Get
            CaseType = msCaseType
        End Get
        Set(ByVal Value As String)
            msCaseType = Value
        End Set
    End Property
    Public Property RevNo() As Integer
        Get
            RevNo = miRevNo
        End Get
        Set(ByVal Value As Integer)
            miRevNo = Value
        End Set
    End Property
    Public Property OwnerFName() As String
        Get
            OwnerFName = msOwnerFName
        End Get
        Set(ByVal Value As String)
            msOwnerFName = Value
        End Set
    End Property
    Public Property OwnerMName() As String
        Get
            OwnerMName = msOwnerMName
        End Get
        Set(ByVal Value As String)
            msOwnerMName = Value
        End Set
    End Property
    Public Property OwnerLName() As String
        Get
            OwnerLName = msOwnerLName
        End Get
        Set(ByVal Value As String)
            msOwnerLName = Value
        End Set
    End Property
    Public Property PahFName() As String
        Get
            PahFName = msPahFName
        End Get
        Set(ByVal Value As String)
            msPahFName = Value
        End Set
    End Property
    Public Property PahMName() As String
        Get
            PahMName = msPahMName
        End Get
        Set(ByVal Value As String)
            msPahMName = Value
        End Set
    End Property
    Public Property PahLName() As String
        Get
            PahLName = msPahLName
        End Get
        Set(ByVal Value As String)
            msPahLName = Value
        End Set
    End Property
    ''' <summary>
    ''' The field, the property, the column in both SQL statements and the DataRow lookup all use
    ''' this exact spelling. Renaming one of them means renaming all of them.
    ''' </summary>
    Public Property OwnerAddrress() As String
        Get
            OwnerAddrress = msOwnerAddrress
        End Get
        Set(ByVal Value As String)
            msOwnerAddrress = Value
        End Set
    End Property
    Public Property OwnerPeth() As String
        Get
            OwnerPeth = msOwnerPeth
        End Get
        Set(ByVal Value As String)
            msOwnerPeth = Value
        End Set
    End Property
    Public Property PahAddress() As String
        Get
            PahAddress = msPahAddress
        End Get
        Set(ByVal Value As String)
            msPahAddress = Value
        End Set
    End Property
    Public Property PahPeth() As String
        Get
            PahPeth = msPahPeth
        End Get
        Set(ByVal Value As String)
            msPahPeth = Value
        End Set
    End Property
    Public Property SurveyNo() As String
        Get
            SurveyNo = msSurveyNo
        End Get
        Set(ByVal Value As String)
            msSurveyNo = Value
        End Set
    End Property
    Public Property HissaNo() As String
        Get
            HissaNo = msHissaNo
        End Get
        Set(ByVal Value As String)
            msHissaNo = Value
        End Set
    End Property
    Public Property PlotNo() As String
        Get
            PlotNo = msPlotNo
        End Get
        Set(ByVal Value As String)
            msPlotNo = Value
        End Set
    End Property
    Public Property SocietyName() As String
        Get
            SocietyName = msSocietyName
        End Get
        Set(ByVal Value As String)
            msSocietyName = Value
        End Set
    End Property
    Public Property CTSNo() As String
        Get
            CTSNo = msCTSNo
        End Get
        Set(ByVal Value As String)
            msCTSNo = Value
        End Set
    End Property
    Public Property FinalPlotNo() As String
        Get
            FinalPlotNo = msFinalPlotNo
        End Get
        Set(ByVal Value As String)
            msFinalPlotNo = Value
        End Set
    End Property
    Public Property ProposalRemarks() As String
        Get
            ProposalRemarks = msProposalRemarks
        End Get
        Set(ByVal Value As String)
            msProposalRemarks = Value
        End Set
    End Property
    Public Property BIId() As Long
        Get
            BIId = mlBIId
        End Get
        Set(ByVal Value As Long)
            mlBIId = Value
        End Set
    End Property
    Public Property BIName() As String
        Get
            BIName = msBIName
        End Get
        Set(ByVal Value As String)
            msBIName = Value
        End Set
    End Property
    Public Property BIAECheck() As String
        Get
            BIAECheck = msBIAECheck
        End Get
        Set(ByVal Value As String)
            msBIAECheck = Value
        End Set
    End Property
    Public Property AEId() As Long
        Get
            AEId = mlAEId
        End Get
        Set(ByVal Value As Long)
            mlAEId = Value
        End Set
    End Property
    Public Property AEName() As String
        Get
            AEName = msAEName
        End Get
        Set(ByVal Value As String)
            msAEName = Value
        End Set
    End Property
    Public Property ArchId() As Long
        Get
            ArchId = mlArchId
        End Get
        Set(ByVal Value As Long)
            mlArchId = Value
        End Set
    End Property
    Public Property ArchitectName() As String
        Get
            ArchitectName = msArchitectName
        End Get
        Set(ByVal Value As String)
            msArchitectName = Value
        End Set
    End Property
    Public Property ProposalType() As String
        Get
            ProposalType = msProposalType
        End Get
        Set(ByVal Value As String)
            msProposalType = Value
        End Set
    End Property
    Public Property ProposalOtherType() As String
        Get
            ProposalOtherType = msProposalOtherType
        End Get
        Set(ByVal Value As String)
            msProposalOtherType = Value
        End Set
    End Property
    Public Property PlotChecklist() As String
        Get
            PlotChecklist = msPlotChecklist
        End Get
        Set(ByVal Value As String)
            msPlotChecklist = Value
        End Set
    End Property
    ''' <summary>
    ''' Sent to the database as a bare number, not a quoted literal. FSI and ScrutinyFees are
    ''' handled the same way.
    ''' </summary>
    Public Property PlotArea() As Double
        Get
            PlotArea = mdPlotArea
        End Get
        Set(ByVal Value As Double)
            mdPlotArea = Value
        End Set
    End Property
    Public Property FSI() As Double
        Get
            FSI = mdFSI
        End Get
        Set(ByVal Value As Double)
            mdFSI = Value
        End Set
    End Property
    Public Property ScrutinyFees() As Double
        Get
            ScrutinyFees = mdScrutinyFees
        End Get
        Set(ByVal Value As Double)
            mdScrutinyFees = Value
        End Set
    End Property
    Public Property CaseTrack() As String
        Get
            CaseTrack = msCaseTrack
        End Get
        Set(ByVal Value As String)
            msCaseTrack = Value
        End Set
    End Property
    Public Property DocCheckList() As String
        Get
            DocCheckList = msDocCheckList
        End Get
        Set(ByVal Value As String)
            msDocCheckList = Value
        End Set
    End Property
    Public Property SiteVisitCheckList() As String
        Get
            SiteVisitCheckList = msSiteVisitCheckList
        End Get
        Set(ByVal Value As String)
            msSiteVisitCheckList = Value
        End Set
    End Property
    Public Property CaseSubType() As String
        Get
            CaseSubType = msCaseSubType
        End Get
        Set(ByVal Value As String)
            msCaseSubType = Value
        End Set
    End Property
    Public Property CaseDept() As String
        Get
            CaseDept = msCaseDept
        End Get
        Set(ByVal Value As String)
            msCaseDept = Value
        End Set
    End Property
    Public Property ProposalStatus() As String
        Get
            ProposalStatus = msProposalStatus
        End Get
        Set(ByVal Value As String)
            msProposalStatus = Value
        End Set
    End Property
    Public Property ApprovalDate() As Date
        Get
            ApprovalDate = mdtApprovalDate
        End Get
        Set(ByVal Value As Date)
            mdtApprovalDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the new ProposalID, or 0 on failure, because the False assigned in the Catch
    ''' converts to Long 0 under Option Strict Off. Valid ids from GetNextId start at 1, so 0 can be
    ''' told apart from a real id.
    ''' </summary>
    Public Function CreateProposal() As Long
        Dim bIsTransBegun As Boolean
        Dim sSql As String
        ' Declared as Object. It is concatenated into VALUES and assigned to the Long property
        ' ProposalID through implicit conversion.
        Dim lProposalID As Object
        Try

            ' The flag that BeginTrans returns is passed to both CommitTrans and RollBackTrans, so
            ' each call receives the same transaction state.
            bIsTransBegun = clsDataAccessFunctions.BeginTrans("DataSource")

            ' If GetNextId fails inside its own Try, it logs the error and returns the Long
            ' default of 0, and the insert then goes ahead with ProposalID 0. A failure in its
            ' first read happens outside that Try, so it reaches the Catch below instead.
            lProposalID = GetNextId("BPPMC_TemplateProposals")

            ' Columns are matched to values by position only. Title, BIAECheck, ScrutinyFees,
            ' ProposalStatus and ApprovalDate come last in both lists, not in the order the fields
            ' are declared. A new column must be added at the same position in the value string.
            sSql = "INSERT INTO BPPMC_TemplateProposals( ProposalID, DocId, TempNo, BCPNo, InwardDate, AreaCode, " & _
            " CaseType, " & vbCrLf & _
            " RevNo, OwnerFName, OwnerMName, OwnerLName, PahFName, PahMName, " & vbCrLf & _
            " PahLName, OwnerAddrress, OwnerPeth, PahAddress, PahPeth, SurveyNo, " & vbCrLf & _
            " HissaNo, PlotNo,  " & _
            " SocietyName, CTSNo, FinalPlotNo, ProposalRemarks, BIId,  " & vbCrLf & _
            " BIName, AEId, AEName, ArchId,  " & _
            " ArchitectName, " & vbCrLf & _
            " ProposalType, ProposalOtherType, PlotChecklist, PlotArea, FSI, CaseTrack, " & vbCrLf & _
            " DocCheckList, SiteVisitCheckList, CaseSubType, CaseDept , Title , BIAECheck , ScrutinyFees, " & _
            "ProposalStatus, ApprovalDate "
            ' Closes the column list and opens VALUES. The key goes first, which matches
            ' ProposalID being the first column.
            sSql = sSql & ")" & vbCrLf & _
                        "VALUES("
            sSql = sSql & lProposalID & ", "
            ' Each value is placed in column order. String fields and Date fields are wrapped by
            ' GetQuote with False; numeric fields are appended as they are. For example, with
            ' mlBIId 12 and mlAEId 0, the text contains ",12," and ",0,".
            sSql = sSql & mlDocId & "," & clsFunctions.GetQuote(msTempNo, False) & "," & clsFunctions.GetQuote(msBCPNo, False) & ",  " & vbCrLf & clsFunctions.GetQuote(mdtInwardDate, False) & "," & clsFunctions.GetQuote(msAreaCode, False) & ", " & vbCrLf & clsFunctions.GetQuote(msCaseType, False) & ", " & vbCrLf & miRevNo & "," & clsFunctions.GetQuote(msOwnerFName, False) & ", " & vbCrLf & clsFunctions.GetQuote(msOwnerMName, False) & "," & clsFunctions.GetQuote(msOwnerLName, False) & "," & clsFunctions.GetQuote(msPahFName, False) & "," & clsFunctions.GetQuote(msPahMName, False) & ", " & vbCrLf & clsFunctions.GetQuote(msPahLName, False) & "," & clsFunctions.GetQuote(msOwnerAddrress, False) & "," & clsFunctions.GetQuote(msOwnerPeth, False) & "," & clsFunctions.GetQuote(msPahAddress, False) & "," & clsFunctions.GetQuote(msPahPeth, False) & "," & clsFunctions.GetQuote(msSurveyNo, False) & ", " & vbCrLf & clsFunctions.GetQuote(msHissaNo, False) & "," & clsFunctions.GetQuote(msPlotNo, False) & ",  " & vbCrLf & clsFunctions.GetQuote(msSocietyName, False) & "," & clsFunctions.GetQuote(msCTSNo, False) & "," & clsFunctions.GetQuote(msFinalPlotNo, False) & "," & clsFunctions.GetQuote(msProposalRemarks, False) & "," & mlBIId & ",  " & vbCrLf & clsFunctions.GetQuote(msBIName, False) & "," & mlAEId & "," & clsFunctions.GetQuote(msAEName, False) & "," & mlArchId & ", " & vbCrLf & clsFunctions.GetQuote(msArchitectName, False) & ", " & vbCrLf & clsFunctions.GetQuote(msProposalType, False) & "," & vbCrLf & clsFunctions.GetQuote(msProposalOtherType, False) & "," & clsFunctions.GetQuote(msPlotChecklist, False) & "," & mdPlotArea & "," & mdFSI & "," & clsFunctions.GetQuote(msCaseTrack, False) & ", " & vbCrLf & clsFunctions.GetQuote(msDocCheckList, False) & "," & clsFunctions.GetQuote(msSiteVisitCheckList, False) & "," & clsFunctions.GetQuote(msCaseSubType, False) & "," & clsFunctions.GetQuote(msCaseDept, False) & "," & clsFunctions.GetQuote(msTitle, False) & "," & clsFunctions.GetQuote(msBIAECheck, False) & "," & mdScrutinyFees & "," & clsFunctions.GetQuote(msProposalStatus, False) & "," & vbCrLf & clsFunctions.GetQuote(mdtApprovalDate, False)
            sSql = sSql & ")" & vbCrLf
            clsDataAccessFunctions.AddData(sSql, "BPPMCIdentityTable", "DataSource")

            ' The id is stored on the object before CommitTrans. If the commit throws, the object
            ' keeps this id while the method returns 0 and the transaction is rolled back.
            Me.ProposalID = lProposalID
            CreateProposal = Me.ProposalID
            clsDataAccessFunctions.CommitTrans(bIsTransBegun, "DataSource")
        Catch objException As Exception
            CreateProposal = False
            ' Logged under the component name "RALNETEC.BPAMS.FormTemplates", with the class name
            ' and method name, so failures can be traced to this method.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "CreateProposal", objException.Message)
            ' Undoes the insert. The transaction also covers the ClassIdentity changes only if
            ' GetNextId's data-access calls take part in it.
            clsDataAccessFunctions.RollBackTrans(bIsTransBegun, "DataSource")
        End Try
    End Function
    ''' <summary>
    ''' plFlag 1 looks up by ProposalID and plFlag 2 by DocId, and only pvFlagValue(0) is used. The
    ''' loaded values end up in this object's properties. On any failure, the error is logged, and
    ''' properties assigned before the failure keep their new values.
    ''' </summary>
    Function GetProposalRecord(ByVal plFlag As Integer, ByVal ParamArray pvFlagValue() As Object) As Object
        ''''' Params - 1 for ProposalID; 2 for DocID
        ''''' pvFlagValue : ProposalID / DocID  
        Dim sSql As String
        ' Starts as Nothing, so the check in Finally also covers a failure before GetData returns.
        Dim dsProposal As DataSet

        Try
            sSql = "SELECT   ProposalID, DocId, TempNo, BCPNo, InwardDate, AreaCode, CaseType, " & vbCrLf & _
                    " RevNo, OwnerFName, OwnerMName, OwnerLName, PahFName, PahMName, " & vbCrLf & _
                    " PahLName, OwnerAddrress, OwnerPeth, PahAddress, PahPeth, SurveyNo, " & vbCrLf & _
                    " HissaNo, PlotNo, SocietyName, CTSNo, FinalPlotNo, ProposalRemarks, BIId,  " & vbCrLf & _
                    " BIName, AEId, AEName, ArchId, ArchitectName, " & vbCrLf & _
                    " ProposalType, ProposalOtherType, PlotChecklist, PlotArea, FSI, CaseTrack, " & vbCrLf & _
                    " DocCheckList, SiteVisitCheckList, CaseSubType, CaseDept , Title , BIAECheck , ScrutinyFees, " & _
                     "ProposalStatus, ApprovalDate  "
            ' For example, plFlag 2 with pvFlagValue(0) = 57 gives "... FROM
            ' BPPMC_TemplateProposals WHERE DocID = 57".
            sSql = sSql & " FROM BPPMC_TemplateProposals WHERE " & Me.GetProposalSQLCondition(plFlag, pvFlagValue)
            dsProposal = clsDataAccessFunctions.GetData(sSql, "", Nothing, "DataSource")
            ' Only the first returned row is loaded, so if several rows share a DocId, the others
            ' are ignored. An empty result makes Rows(0) throw IndexOutOfRangeException before any
            ' property changes, and that exception is caught and logged.
            Ini_LORRETORProposal(dsProposal.Tables(0).Rows(0))
        Catch objException As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "GetProposalRecord", objException.Message)
        Finally
            ' Runs on success and on failure, so the DataSet is released either way.
            If Not dsProposal Is Nothing Then dsProposal.Dispose()
            dsProposal = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies each column by name into the matching property. The Object-to-type conversions are
    ''' implicit under Option Strict Off. A NULL column cannot convert to String, Date or a number,
    ''' so the conversion throws and stops the copy partway, leaving the earlier properties updated.
    ''' There is no Try here, so the exception goes to the caller.
    ''' </summary>
    Friend Sub Ini_LORRETORProposal(ByVal pyDataRow As DataRow)

        ' The column is read as "DocID", while the SELECT returns "DocId". DataRow name lookup
        ' falls back to a case-insensitive match, so this still finds the column.
        Me.DocId = pyDataRow("DocID")

        Me.ProposalID = pyDataRow("ProposalID")

        Me.TempNo = pyDataRow("TempNo")
        Me.BCPNo = pyDataRow("BCPNo")
        ' The database value is converted to Date implicitly. A text value in this column would go
        ' through VB's date parsing instead.
        Me.InwardDate = pyDataRow("InwardDate")
        Me.AreaCode = pyDataRow("AreaCode")
        Me.CaseType = pyDataRow("CaseType")
        Me.RevNo = pyDataRow("RevNo")
        Me.OwnerFName = pyDataRow("OwnerFName")
        Me.OwnerMName = pyDataRow("OwnerMName")
        Me.OwnerLName = pyDataRow("OwnerLName")
        Me.PahFName = pyDataRow("PahFName")
        Me.PahMName = pyDataRow("PahMName")
        Me.PahLName = pyDataRow("PahLName")
        Me.OwnerAddrress = pyDataRow("OwnerAddrress")
        Me.OwnerPeth = pyDataRow("OwnerPeth")
        Me.PahAddress = pyDataRow("PahAddress")
        Me.PahPeth = pyDataRow("PahPeth")
        Me.SurveyNo = pyDataRow("SurveyNo")
        Me.HissaNo = pyDataRow("HissaNo")
        Me.PlotNo = pyDataRow("PlotNo")
        Me.SocietyName = pyDataRow("SocietyName")
        Me.CTSNo = pyDataRow("CTSNo")
        Me.FinalPlotNo = pyDataRow("FinalPlotNo")
        Me.ProposalRemarks = pyDataRow("ProposalRemarks")
        ' The three id columns (BIId, AEId, ArchId) are converted to Long. A fractional database
        ' value would be rounded by that conversion.
        Me.BIId = pyDataRow("BIId")
        Me.BIName = pyDataRow("BIName")
        Me.AEId = pyDataRow("AEId")
        Me.AEName = pyDataRow("AEName")

        Me.ArchId = pyDataRow("ArchId")
        Me.ArchitectName = pyDataRow("ArchitectName")
        Me.ProposalType = pyDataRow("ProposalType")
        Me.ProposalOtherType = pyDataRow("ProposalOtherType")
        Me.PlotChecklist = pyDataRow("PlotChecklist")
        ' PlotArea, FSI and ScrutinyFees are converted to Double, so a decimal column loses any
        ' precision beyond Double.
        Me.PlotArea = pyDataRow("PlotArea")
        Me.FSI = pyDataRow("FSI")
        Me.CaseTrack = pyDataRow("CaseTrack")
        Me.DocCheckList = pyDataRow("DocCheckList")
        Me.SiteVisitCheckList = pyDataRow("SiteVisitCheckList")
        Me.CaseSubType = pyDataRow("CaseSubType")
        Me.CaseDept = pyDataRow("CaseDept")
        Me.Title = pyDataRow("Title")
        Me.BIAECheck = pyDataRow("BIAECheck")


        Me.ScrutinyFees = pyDataRow("ScrutinyFees")

        Me.ProposalStatus = pyDataRow("ProposalStatus")
        ' Last assignment. If ApprovalDate is NULL, every other property has already been loaded
        ' before the exception.
        Me.ApprovalDate = pyDataRow("ApprovalDate")
    End Sub

    ''' <summary>
    ''' pvFlagValue arrives as the whole ParamArray in an Object, and pvFlagValue(0) is indexed by
    ''' late binding. CLng lets only a number into the clause, so "57" becomes 57. Non-numeric text
    ''' throws InvalidCastException, which GetProposalRecord catches. Any flag other than 1 or 2
    ''' returns Nothing, which concatenates as empty text and leaves the WHERE clause without a
    ''' condition.
    ''' </summary>
    Private Function GetProposalSQLCondition(ByVal plFlag As Integer, ByVal pvFlagValue As Object) As String

        ''''' Params - 1 for ProposalID; 2 for DocID
        ''''' pvFlagValue : ProposalID / DocID  

        Select Case plFlag
            Case 1
                ' This is the column name used as the key in UpdateProposal.
                GetProposalSQLCondition = "ProposalID = " & CLng(pvFlagValue(0))
            Case 2

                ' Uses the casing "DocID", as Ini_LORRETORProposal does. SQL Server column names
                ' compare according to the database collation.
                GetProposalSQLCondition = "DocID = " & CLng(pvFlagValue(0))
        End Select
    End Function

    ''' <summary>
    ''' Overwrites every column of the row whose ProposalID equals mlProposalID with the current
    ''' field values, including fields that were never set. ProposalID itself is not changed. If no
    ''' row matches, nothing is updated. Unlike CreateProposal, this runs outside a transaction.
    ''' </summary>
    Function UpdateProposal()
        Try
            ' Only the first assignment (DocId) has no leading comma. Every later column starts
            ' with " , ", and a new column must follow the same pattern.
            Dim sSql As String = "UPDATE BPPMC_TemplateProposals SET "

            sSql = sSql & " DocId  =  " & mlDocId
            sSql = sSql & " , TempNo =  " & clsFunctions.GetQuote(msTempNo, False)
            sSql = sSql & " , BCPNo =  " & clsFunctions.GetQuote(msBCPNo, False)
            sSql = sSql & " , InwardDate =  " & clsFunctions.GetQuote(mdtInwardDate, False)
            sSql = sSql & " , AreaCode =  " & clsFunctions.GetQuote(msAreaCode, False)
            sSql = sSql & " , CaseType =  " & clsFunctions.GetQuote(msCaseType, False)

            ' RevNo is an Integer and is appended unquoted. It is not incremented here, so callers
            ' must set it themselves.
            sSql = sSql & " , RevNo =  " & miRevNo
            sSql = sSql & " , OwnerFName =  " & clsFunctions.GetQuote(msOwnerFName, False)
            sSql = sSql & " , OwnerMName =  " & clsFunctions.GetQuote(msOwnerMName, False)
            sSql = sSql & " , OwnerLName =  " & clsFunctions.GetQuote(msOwnerLName, False)
            sSql = sSql & " , PahFName =  " & clsFunctions.GetQuote(msPahFName, False)
            sSql = sSql & " , PahMName =  " & clsFunctions.GetQuote(msPahMName, False)
            sSql = sSql & " , PahLName =  " & clsFunctions.GetQuote(msPahLName, False)
            sSql = sSql & " , OwnerAddrress =  " & clsFunctions.GetQuote(msOwnerAddrress, False)
            sSql = sSql & " , OwnerPeth =  " & clsFunctions.GetQuote(msOwnerPeth, False)
            sSql = sSql & " , PahAddress =  " & clsFunctions.GetQuote(msPahAddress, False)
            sSql = sSql & " , PahPeth =  " & clsFunctions.GetQuote(msPahPeth, False)
            sSql = sSql & " , SurveyNo =  " & clsFunctions.GetQuote(msSurveyNo, False)
            sSql = sSql & " , HissaNo =  " & clsFunctions.GetQuote(msHissaNo, False)
            sSql = sSql & " , PlotNo =  " & clsFunctions.GetQuote(msPlotNo, False)
            sSql = sSql & " , SocietyName =  " & clsFunctions.GetQuote(msSocietyName, False)
            sSql = sSql & " , CTSNo =  " & clsFunctions.GetQuote(msCTSNo, False)
            sSql = sSql & " , FinalPlotNo =  " & clsFunctions.GetQuote(msFinalPlotNo, False)
            sSql = sSql & " , ProposalRemarks =  " & clsFunctions.GetQuote(msProposalRemarks, False)
            sSql = sSql & " , BIId =  " & mlBIId
            sSql = sSql & " , BIName =  " & clsFunctions.GetQuote(msBIName, False)
            sSql = sSql & " , AEId =  " & mlAEId
            sSql = sSql & " , AEName =  " & clsFunctions.GetQuote(msAEName, False)
            sSql = sSql & " , ArchId =  " & mlArchId
            sSql = sSql & " , ArchitectName =  " & clsFunctions.GetQuote(msArchitectName, False)
            sSql = sSql & " , ProposalType =  " & clsFunctions.GetQuote(msProposalType, False)
            sSql = sSql & " , ProposalOtherType =  " & clsFunctions.GetQuote(msProposalOtherType, False)
            sSql = sSql & " , PlotChecklist =  " & clsFunctions.GetQuote(msPlotChecklist, False)
            sSql = sSql & " , PlotArea =  " & mdPlotArea
            sSql = sSql & " , FSI =  " & mdFSI
            sSql = sSql & " , CaseTrack =  " & clsFunctions.GetQuote(msCaseTrack, False)
            sSql = sSql & " , DocCheckList =  " & clsFunctions.GetQuote(msDocCheckList, False)
            sSql = sSql & " , SiteVisitCheckList =  " & clsFunctions.GetQuote(msSiteVisitCheckList, False)
            sSql = sSql & " , CaseSubType =  " & clsFunctions.GetQuote(msCaseSubType, False)
            sSql = sSql & " , CaseDept =  " & clsFunctions.GetQuote(msCaseDept, False)
            sSql = sSql & " , Title =  " & clsFunctions.GetQuote(msTitle, False)

            sSql = sSql & " , BIAECheck =  " & clsFunctions.GetQuote(msBIAECheck, False)
            sSql = sSql & " , ScrutinyFees =  " & mdScrutinyFees


            sSql = sSql & " , ProposalStatus =  " & clsFunctions.GetQuote(msProposalStatus, False)
            ' ApprovalDate is written from the field even when it was never assigned. In that case
            ' the Date default goes through GetQuote.
            sSql = sSql & " , ApprovalDate =  " & clsFunctions.GetQuote(mdtApprovalDate, False)

            ' Comes last, after all SET items. With mlProposalID 0, this matches only a row whose
            ' ProposalID is 0.
            sSql = sSql & " WHERE ProposalID = " & mlProposalID

            clsDataAccessFunctions.UpdateData(sSql, "DataSource")

        Catch objException As Exception
            ' Logged under a different component name and class name than the other methods, so a
            ' search of the error log needs this name.
            clsFunctions.ErrorLog(Today, "LORRETOR_TemplateProposal", "LORRETOR_TemplateProposal", "UpdateProposal", objException.Message)
        End Try

    End Function

    ''' <summary>
    ''' Shared counter lookup. Each table name has one ClassIdentity row whose Id holds the last id
    ''' handed out. The first call for a table inserts that row with Id 1 and returns 1. Later calls
    ''' raise the stored Id by one and return it, so a stored 41 becomes 42 and the call returns 42.
    ''' </summary>
    Shared Function GetNextId(ByVal psTableName As String, Optional ByVal psFieldName As String = "") As Long
        ''''' For given Table Name, ID value is incremented in CLASSIDENTITY table
        Dim sSql As String
        Dim oDataTable As DataTable
        Dim lNextId As Long

        ' This first read runs before the Try, so a failure here goes to the caller instead of
        ' being logged here.
        sSql = "SELECT Id FROM ClassIdentity WHERE TableName = " & clsFunctions.GetQuote(psTableName, False)
        oDataTable = clsDataAccessFunctions.GetData(sSql, "", Nothing, "DataSource").Tables(0)
        Try
            ' No row means the table has never been counted, so 1 is both the first id and the
            ' value that gets stored.
            If oDataTable.Rows.Count = 0 Then
                lNextId = 1

                ' The new row's ClsId is one less than the smallest existing ClsId. ISNULL gives 0
                ' on an empty table, so the first row gets -1, and a smallest value of -3 gives
                ' -4. Rows created here therefore have negative ClsIds that keep decreasing.
                sSql = "DECLARE @aiMinCnt INT " & vbCrLf & _
                " SET @aiMinCnt = (SELECT ISNULL(MIN(ClsId), 0) FROM ClassIdentity) " & vbCrLf & _
                " SET @aiMinCnt = @aiMinCnt - 1 " & vbCrLf & _
                " INSERT INTO ClassIdentity(ClsId, TableName, Id) VALUES(@aiMinCnt, " & _
                        clsFunctions.GetQuote(psTableName, False) & ", " & lNextId & ")"

                clsDataAccessFunctions.AddData(sSql, "ClassIdentity", "DataSource")
            Else
                ' The counter is raised where it is stored and read back, as GetNextID does.
                sSql = "UPDATE ClassIdentity SET Id = Id + 1" & _
                        " WHERE TableName = " & clsFunctions.GetQuote(psTableName, False)
                clsDataAccessFunctions.UpdateData(sSql, "DataSource")
                ' Reads back the raised value with a @TableName parameter. Rows(0)(0) is converted
                ' to Long implicitly.
                lNextId = clsDataAccessFunctions.GetData("SELECT Id FROM ClassIdentity WHERE TableName = @TableName", "", New Dictionary(Of String, Object) From {{"@TableName", psTableName}}, "DataSource").Tables(0).Rows(0)(0)
            End If
            ' Assigned only when the Try succeeds. After a caught error, the function returns the
            ' Long default of 0.
            GetNextId = lNextId
        Catch objException As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "GetNextId", objException.Message)

        Finally
            oDataTable = Nothing
        End Try

    End Function


End Class
