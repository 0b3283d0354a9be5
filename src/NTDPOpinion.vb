Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

#Region "  NTDPOpinion Class"
''' <summary>
''' Holds one NT_DPOpinion row in private fields, fills itself from the database by proposal, and
''' writes itself back through Save, which picks INSERT or UPDATE from the stored DPOpinoinID alone.
''' </summary>
Public Class NTDPOpinion
#Region " Variable Declarations "
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Filename      :   NTDPOpinion.vb
    ' Desc          :   Data & methods for NT_DPOpniion table
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Row identity. Zero means the record is not yet stored, so Save inserts. CreateNTDPOpinion
    ''' sets it to the value AddData returns and resets it to zero on failure. UpdateNTDPOpionion
    ''' uses it as the only WHERE key.
    ''' </summary>
    Private mlDPOpinoinID As Long = 0
    ''' <summary>
    ''' The string fields in this class start as Nothing rather than an empty string, so an object
    ''' that was never loaded passes Nothing to GetQuote for any text field not set before Save.
    ''' </summary>
    Private msOutWardNo As String
    ''' <summary>
    ''' An unset date keeps the 1 January 1900 default, and that value is written as-is on insert or
    ''' update; set DPopnoinDate before Save when a real date is needed.
    ''' </summary>
    Private mdtDPopnoinDate As Date = #1/1/1900#
    Private msPropertyAddress As String
    Private msZone As String
    ''' <summary>
    ''' The Is* fields are Integer flags that start at 0 and are appended unquoted to the SQL text;
    ''' nothing in this class limits them to particular values.
    ''' </summary>
    Private miIsAffectedResrvation As Integer = 0
    Private msTypeOfReservation As String
    Private miIsAffectedRoad As Integer = 0
    ''' <summary>
    ''' The four road widths and mdPlotDimensions are Doubles, converted to text by string
    ''' concatenation and appended unquoted.
    ''' </summary>
    Private mdDPRoadWidth As Double = 0
    Private mdRPRoadWidth As Double = 0
    Private md205RoadWidth As Double = 0
    Private md215RoadWidth As Double = 0
    Private miIsFromSanctionLayout As Integer = 0
    Private mdPlotDimensions As Double = 0
    Private miIsPlotDimensionMatch As Integer = 0
    Private miIsRevisedLayoutReq As Integer = 0
    Private miIsSubAmalgmationLayout As Integer = 0
    Private msSanctionNo As String
    ''' <summary>
    ''' Same 1900 default as mdtDPopnoinDate, written unchanged when no sanction date is set.
    ''' </summary>
    Private mdtSanctionDate As Date = #1/1/1900#
    Private miIsSpecialCondition As Integer = 0
    Private miIsTownPlannigScheme As Integer = 0
    Private msFinalPlotNo As String
    Private miIsBettermentChrgPaid As Integer = 0
    Private miIsDevZonigMap As Integer = 0
    Private msDPopnionRemarks As String
#End Region

#Region " Property Definations"
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Filename      :   NTDPOpinion.vb
    ' Desc          :   Set property values for NT_DPOpniion table
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Property ProposalID() As Long
        Get
            ' The properties below are plain pass-throughs with no checks; Initialise_NTDPOpinion
            ' fills a loaded object only through these setters.
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property DPOpinoinID() As Long
        Get
            ' Assigning a nonzero value here makes the next Save run an UPDATE against that ID
            ' instead of an INSERT.
            Return mlDPOpinoinID
        End Get
        Set(ByVal Value As Long)
            mlDPOpinoinID = Value
        End Set
    End Property

    Public Property OutWardNo() As String
        Get
            Return msOutWardNo
        End Get
        Set(ByVal Value As String)
            msOutWardNo = Value
        End Set
    End Property

    Public Property DPopnoinDate() As Date
        Get
            Return mdtDPopnoinDate
        End Get
        Set(ByVal Value As Date)
            mdtDPopnoinDate = Value
        End Set
    End Property

    Public Property PropertyAddress() As String
        Get
            Return msPropertyAddress
        End Get
        Set(ByVal Value As String)
            msPropertyAddress = Value
        End Set
    End Property

    Public Property Zone() As String
        Get
            Return msZone
        End Get
        Set(ByVal Value As String)
            msZone = Value
        End Set
    End Property

    Public Property IsAffectedResrvation() As Integer
        Get
            Return miIsAffectedResrvation
        End Get
        Set(ByVal Value As Integer)
            miIsAffectedResrvation = Value
        End Set
    End Property

    Public Property TypeOfReservation() As String
        Get
            Return msTypeOfReservation
        End Get
        Set(ByVal Value As String)
            msTypeOfReservation = Value
        End Set
    End Property

    Public Property IsAffectedRoad() As Integer
        Get
            Return miIsAffectedRoad
        End Get
        Set(ByVal Value As Integer)
            miIsAffectedRoad = Value
        End Set
    End Property

    Public Property DPRoadWidth() As Double
        Get
            Return mdDPRoadWidth
        End Get
        Set(ByVal Value As Double)
            mdDPRoadWidth = Value
        End Set
    End Property

    Public Property RPRoadWidth() As Double
        Get
            Return mdRPRoadWidth
        End Get
        Set(ByVal Value As Double)
            mdRPRoadWidth = Value
        End Set
    End Property

    Public Property DP205RoadWidth() As Double
        Get
            Return md205RoadWidth
        End Get
        Set(ByVal Value As Double)
            md205RoadWidth = Value
        End Set
    End Property

    Public Property DP215RoadWidth() As Double
        Get
            Return md215RoadWidth
        End Get
        Set(ByVal Value As Double)
            md215RoadWidth = Value
        End Set
    End Property

    Public Property IsFromSanctionLayout() As Integer
        Get
            Return miIsFromSanctionLayout
        End Get
        Set(ByVal Value As Integer)
            miIsFromSanctionLayout = Value
        End Set
    End Property

    Public Property PlotDimensions() As Double
        Get
            Return mdPlotDimensions
        End Get
        Set(ByVal Value As Double)
            mdPlotDimensions = Value
        End Set
    End Property

    Public Property IsPlotDimensionMatch() As Integer
        Get
            Return miIsPlotDimensionMatch
        End Get
        Set(ByVal Value As Integer)
            miIsPlotDimensionMatch = Value
        End Set
    End Property

    Public Property IsRevisedLayoutReq() As Integer
        Get
            Return miIsRevisedLayoutReq
        End Get
        Set(ByVal Value As Integer)
            miIsRevisedLayoutReq = Value
        End Set
    End Property

    Public Property IsSubAmalgmationLayout() As Integer
        Get
            Return miIsSubAmalgmationLayout
        End Get
        Set(ByVal Value As Integer)
            miIsSubAmalgmationLayout = Value
        End Set
    End Property

    Public Property SanctionNo() As String
        Get
            Return msSanctionNo
        End Get
        Set(ByVal Value As String)
            msSanctionNo = Value
        End Set
    End Property

    Public Property SanctionDate() As Date
        Get
            Return mdtSanctionDate
        End Get
        Set(ByVal Value As Date)
            mdtSanctionDate = Value
        End Set
    End Property

    Public Property IsSpecialCondition() As Integer
        Get
            Return miIsSpecialCondition
        End Get
        Set(ByVal Value As Integer)
            miIsSpecialCondition = Value
        End Set
    End Property

    Public Property IsTownPlannigScheme() As Integer
        Get
            Return miIsTownPlannigScheme
        End Get
        Set(ByVal Value As Integer)
            miIsTownPlannigScheme = Value
        End Set
    End Property

    Public Property FinalPlotNo() As String
        Get
            Return msFinalPlotNo
        End Get
        Set(ByVal Value As String)
            msFinalPlotNo = Value
        End Set
    End Property

    Public Property IsBettermentChrgPaid() As Integer
        Get
            Return miIsBettermentChrgPaid
        End Get
        Set(ByVal Value As Integer)
            miIsBettermentChrgPaid = Value
        End Set
    End Property

    Public Property IsDevZonigMap() As Integer
        Get
            Return miIsDevZonigMap
        End Get
        Set(ByVal Value As Integer)
            miIsDevZonigMap = Value
        End Set
    End Property

    Public Property DPopnionRemarks() As String
        Get
            Return msDPopnionRemarks
        End Get
        Set(ByVal Value As String)
            msDPopnionRemarks = Value
        End Set
    End Property


#End Region

#Region "Public & Private Methods of NTDPOpinion"


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Filename      :   NTDPOpinion.vb
    ' Desc          :   Create New record in NT_DPOpniion table 
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Private Function CreateNTDPOpinion() As Long
        ' Builds one INSERT from every field except mlDPOpinoinID, which is not in the column
        ' list, runs it in a transaction on TCDataSource, and keeps AddData's return as the new
        ' ID. Example: a fresh object with ProposalID 42 produces an INSERT whose first value is
        ' 42; if AddData returns 7, both the function result and DPOpinoinID become 7.
        Dim lstr As New StringBuilder
        ' Holds what BeginTrans returned so the same value reaches CommitTrans or RollBackTrans;
        ' if an exception occurs before BeginTrans runs, it is still False when RollBackTrans is
        ' called.
        Dim lblnTrans As Boolean
        Try

            ' The column list and the Values list must stay in step, 25 entries each in the same
            ' order. Text and date fields go through GetQuote; flags and widths are appended bare.
            ' A new column needs matching edits here, in the UPDATE, in the SELECT and in
            ' Initialise_NTDPOpinion.
            lstr.Append("insert into NT_DPOpinion").Append("(ProposalID, OutWardNo,") _
            .Append("DPopnoinDate, PropertyAddress,") _
            .Append("Zone, IsAffectedResrvation,") _
            .Append("TypeOfReservation, IsAffectedRoad,") _
            .Append("DPRoadWidth, RPRoadWidth,") _
            .Append("DP205RoadWidth, DP215RoadWidth,") _
            .Append("IsFromSanctionLayout, PlotDimensions,") _
            .Append("IsPlotDimensionMatch, IsRevisedLayoutReq,") _
            .Append("IsSubAmalgmationLayout, SanctionNo,") _
            .Append("SanctionDate, IsSpecialCondition,") _
            .Append("IsTownPlannigScheme, FinalPlotNo,") _
            .Append("IsBettermentChrgPaid, IsDevZonigMap,") _
            .Append("DPopnionRemarks) ") _
            .Append("Values(") _
            .Append(mlProposalID & ", ") _
            .Append(GetQuote(msOutWardNo) & ", ") _
            .Append(GetQuote(mdtDPopnoinDate) & ", ") _
            .Append(GetQuote(msPropertyAddress) & ", ") _
            .Append(GetQuote(msZone) & ", ") _
            .Append(miIsAffectedResrvation & ", ") _
            .Append(GetQuote(msTypeOfReservation) & ", ") _
            .Append(miIsAffectedRoad & ", ") _
            .Append(mdDPRoadWidth & ", ") _
            .Append(mdRPRoadWidth & ", ") _
            .Append(md205RoadWidth & ", ") _
            .Append(md215RoadWidth & ", ") _
            .Append(miIsFromSanctionLayout & ", ") _
            .Append(mdPlotDimensions & ", ") _
            .Append(miIsPlotDimensionMatch & ", ") _
            .Append(miIsRevisedLayoutReq & ", ") _
            .Append(miIsSubAmalgmationLayout & ", ") _
            .Append(GetQuote(msSanctionNo) & ", ") _
            .Append(GetQuote(mdtSanctionDate) & ", ") _
            .Append(miIsSpecialCondition & ", ") _
            .Append(miIsTownPlannigScheme & ", ") _
            .Append(GetQuote(msFinalPlotNo) & ", ") _
            .Append(miIsBettermentChrgPaid & ", ") _
            .Append(miIsDevZonigMap & ", ") _
            .Append(GetQuote(msDPopnionRemarks) & ")")

            ' The transaction is opened only after the SQL text is complete, so an error while
            ' building the string never starts one.
            lblnTrans = BeginTrans("TCDataSource")
            ' The ID is stored on the object before the commit, so a Save after a successful
            ' insert goes to UpdateNTDPOpionion.
            mlDPOpinoinID = AddData(lstr.ToString, "NT_DPOpinion", "TCDataSource")
            CreateNTDPOpinion = mlDPOpinoinID
            CommitTrans(lblnTrans, "TCDataSource")
        Catch ex As Exception
            ' On failure, both the result and the stored ID return to 0, so the object still
            ' counts as unsaved and a later Save retries the INSERT. The error is logged and not
            ' rethrown, so callers see only the 0.
            RollBackTrans(lblnTrans, "TCDataSource")
            CreateNTDPOpinion = 0
            mlDPOpinoinID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDPOpinion", "CreateNTDPOpinion", ex.Message)
        End Try
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Filename      :   NTDPOpinion.vb
    ' Desc          :   Get NTDPOpinion object based on ProposalID & additional paramters
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Function GetNTDPOpinionByID(ByVal plProposalID As Long, _
            Optional ByVal plDPOpinoinID As Long = 0) As Object
        ' Loads at most one record for a proposal into a new NTDPOpinion and returns it typed as
        ' Object; the instance it is called on is left unchanged. With only a proposal ID, the
        ' first row GetData returns is used. If nothing matches, the result has ProposalID set and
        ' DPOpinoinID 0, so Save on it inserts.
        Dim lstrSQL As New StringBuilder
        Try
            lstrSQL.Append("SELECT ProposalID, DPOpinoinID,").Append("OutWardNo, DPopnoinDate,") _
            .Append("PropertyAddress, Zone,") _
            .Append("IsAffectedResrvation, TypeOfReservation,") _
            .Append("IsAffectedRoad, DPRoadWidth,") _
            .Append("RPRoadWidth, DP205RoadWidth,") _
            .Append("DP215RoadWidth, IsFromSanctionLayout,") _
            .Append("PlotDimensions, IsPlotDimensionMatch,") _
            .Append("IsRevisedLayoutReq, IsSubAmalgmationLayout,") _
            .Append("SanctionNo, SanctionDate,") _
            .Append("IsSpecialCondition, IsTownPlannigScheme,") _
            .Append("FinalPlotNo, IsBettermentChrgPaid,") _
            .Append("IsDevZonigMap, DPopnionRemarks") _
            .Append(" FROM NT_DPOpinion") _
            .Append(" WHERE proposalid = ").Append(plProposalID)
            ' Zero means no extra filter. For example, GetNTDPOpinionByID(42) filters on proposal
            ' 42 only, while GetNTDPOpinionByID(42, 7) also requires DPOpinoinID = 7.
            If plDPOpinoinID <> 0 Then lstrSQL.Append(" AND DPOpinoinID = ").Append(plDPOpinoinID)

            With GetData(lstrSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
                Dim lyNTDPOpinion As New NTDPOpinion
                ' Set before any row is read so that an empty result still yields an object tied
                ' to the requested proposal; Initialise_NTDPOpinion overwrites it from the row
                ' when one exists.
                lyNTDPOpinion.ProposalID = plProposalID
                ' Only the first row is used, so any later rows for the same proposal are ignored.
                If .Rows.Count <> 0 Then Initialise_NTDPOpinion(lyNTDPOpinion, .Rows(0))
                Return lyNTDPOpinion
            End With

        Catch ex As Exception
            ' Errors are logged and swallowed. The function then ends without a Return, so the
            ' caller receives Nothing and must test for it.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDPOpinion", "GetNTDPOpinionByID", ex.Message)
        End Try
    End Function


    
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Filename      :   NTDPOpinion.vb
    ' Desc          :   Initialise properties of NTDPOpinion object  
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Private Sub Initialise_NTDPOpinion(ByRef pyNTDPOpinion As NTDPOpinion, ByVal pdtNTDPOpinion As DataRow)
        ' Copies each column of the row into the target object through its property setters,
        ' converting with CLng, CStr, CDate, CInt and CDbl. Column names must match the SELECT in
        ' GetNTDPOpinionByID. A value that cannot convert throws here, and the handler in
        ' GetNTDPOpinionByID catches it.
        With pyNTDPOpinion
            .ProposalID = CLng(pdtNTDPOpinion("ProposalID"))
            ' Setting the ID here means an object filled by this routine is updated, not inserted,
            ' by Save.
            .DPOpinoinID = CLng(pdtNTDPOpinion("DPOpinoinID"))
            .OutWardNo = CStr(pdtNTDPOpinion("OutWardNo"))
            .DPopnoinDate = CDate(pdtNTDPOpinion("DPopnoinDate"))
            .PropertyAddress = CStr(pdtNTDPOpinion("PropertyAddress"))
            .Zone = CStr(pdtNTDPOpinion("Zone"))
            .IsAffectedResrvation = CInt(pdtNTDPOpinion("IsAffectedResrvation"))
            .TypeOfReservation = CStr(pdtNTDPOpinion("TypeOfReservation"))
            .IsAffectedRoad = CInt(pdtNTDPOpinion("IsAffectedRoad"))
            .DPRoadWidth = CDbl(pdtNTDPOpinion("DPRoadWidth"))
            .RPRoadWidth = CDbl(pdtNTDPOpinion("RPRoadWidth"))
            .DP205RoadWidth = CDbl(pdtNTDPOpinion("DP205RoadWidth"))
            .DP215RoadWidth = CDbl(pdtNTDPOpinion("DP215RoadWidth"))
            .IsFromSanctionLayout = CInt(pdtNTDPOpinion("IsFromSanctionLayout"))
            .PlotDimensions = CDbl(pdtNTDPOpinion("PlotDimensions"))
            .IsPlotDimensionMatch = CInt(pdtNTDPOpinion("IsPlotDimensionMatch"))
            .IsRevisedLayoutReq = CInt(pdtNTDPOpinion("IsRevisedLayoutReq"))
            .IsSubAmalgmationLayout = CInt(pdtNTDPOpinion("IsSubAmalgmationLayout"))
            .SanctionNo = CStr(pdtNTDPOpinion("SanctionNo"))
            .SanctionDate = CDate(pdtNTDPOpinion("SanctionDate"))
            .IsSpecialCondition = CInt(pdtNTDPOpinion("IsSpecialCondition"))
            .IsTownPlannigScheme = CInt(pdtNTDPOpinion("IsTownPlannigScheme"))
            .FinalPlotNo = CStr(pdtNTDPOpinion("FinalPlotNo"))
            .IsBettermentChrgPaid = CInt(pdtNTDPOpinion("IsBettermentChrgPaid"))
            .IsDevZonigMap = CInt(pdtNTDPOpinion("IsDevZonigMap"))
            .DPopnionRemarks = CStr(pdtNTDPOpinion("DPopnionRemarks"))
        End With
    End Sub


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Filename      :   NTDPOpinion.vb
    ' Desc          :   Update NT_DPOpniion values to table  
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Private Function UpdateNTDPOpionion()
        ' Rewrites every data column of the row whose DPOpinoinID equals the stored ID, inside a
        ' transaction on TCDataSource, and returns whatever UpdateData returns. ProposalID is not
        ' in the SET list, so it keeps its stored value. If the ID matches no row, the UPDATE
        ' changes nothing.
        Dim lstr As New StringBuilder
        Dim lblnTrans As Boolean
        Try
            ' Uses the same field order and quoting as the INSERT. The last assignment has no
            ' trailing comma because the WHERE clause follows directly.
            lstr.Append("UPDATE NT_DPOpinion ") _
            .Append("SET OutWardNo = ").Append(GetQuote(msOutWardNo) & ", ") _
            .Append("DPopnoinDate = ").Append(GetQuote(mdtDPopnoinDate) & ", ") _
            .Append("PropertyAddress = ").Append(GetQuote(msPropertyAddress) & ", ") _
            .Append("Zone = ").Append(GetQuote(msZone) & ", ") _
            .Append("IsAffectedResrvation = ").Append(miIsAffectedResrvation & ", ") _
            .Append("TypeOfReservation = ").Append(GetQuote(msTypeOfReservation) & ", ") _
            .Append("IsAffectedRoad = ").Append(miIsAffectedRoad & ", ") _
            .Append("DPRoadWidth = ").Append(mdDPRoadWidth & ", ") _
            .Append("RPRoadWidth = ").Append(mdRPRoadWidth & ", ") _
            .Append("DP205RoadWidth = ").Append(md205RoadWidth & ", ") _
            .Append("DP215RoadWidth = ").Append(md215RoadWidth & ", ") _
            .Append("IsFromSanctionLayout = ").Append(miIsFromSanctionLayout & ", ") _
            .Append("PlotDimensions = ").Append(mdPlotDimensions & ", ") _
            .Append("IsPlotDimensionMatch = ").Append(miIsPlotDimensionMatch & ", ") _
            .Append("IsRevisedLayoutReq = ").Append(miIsRevisedLayoutReq & ", ") _
            .Append("IsSubAmalgmationLayout = ").Append(miIsSubAmalgmationLayout & ", ") _
            .Append("SanctionNo = ").Append(GetQuote(msSanctionNo) & ", ") _
            .Append("SanctionDate = ").Append(GetQuote(mdtSanctionDate) & ", ") _
            .Append("IsSpecialCondition = ").Append(miIsSpecialCondition & ", ") _
            .Append("IsTownPlannigScheme = ").Append(miIsTownPlannigScheme & ", ") _
            .Append("FinalPlotNo = ").Append(GetQuote(msFinalPlotNo) & ", ") _
            .Append("IsBettermentChrgPaid = ").Append(miIsBettermentChrgPaid & ", ") _
            .Append("IsDevZonigMap = ").Append(miIsDevZonigMap & ", ") _
            .Append("DPopnionRemarks = ").Append(GetQuote(msDPopnionRemarks)) _
            .Append(" WHERE DPOpinoinID = ").Append(mlDPOpinoinID)

            lblnTrans = BeginTrans("TCDataSource")
            UpdateNTDPOpionion = UpdateData(lstr.ToString, "TCDataSource")
            CommitTrans(lblnTrans, "TCDataSource")
        Catch ex As Exception
            ' The failure is rolled back and logged. The untyped function result stays at its
            ' default Nothing, and the stored ID is not reset.
            RollBackTrans(lblnTrans, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDPOpinion", "UpdateNTDPOpionion", ex.Message)
        End Try
    End Function
#End Region

#Region "Save-Save NTDPOpinion  "

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Filename      :   NTDPOpinion.vb
    ' Desc          :   Save new/Existing NTDPOpinion record
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Function Save()
        ' The choice depends on the ID alone. For example, an object loaded with DPOpinoinID 7
        ' updates row 7, while one with ID 0 (new or not found) inserts and takes the ID from
        ' AddData. The chosen method's result is returned unchanged: the new ID or 0 after an
        ' insert, UpdateData's result or Nothing after an update.
        If mlDPOpinoinID > 0 Then
            Save = UpdateNTDPOpionion()
        Else
            Save = CreateNTDPOpinion()
        End If
    End Function
#End Region
End Class
#End Region
