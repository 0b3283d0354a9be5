' Holds the sanction figures of one proposal from BPPMC_TemplateSanctions and reads or writes them
' as a single row keyed by ProposalID. GetSanctionDetailsRecord builds a SELECT from a flag
' condition and copies the first row into this instance through Ini_LORRETORSacnctionDetails.
' UpdateSanctionDetails writes the current values back inside a transaction. Both log errors
' rather than throwing them, so a caller sees a failure only as values that did not change.
Imports System.Data
Imports RALNETEC.DataAccess

Public Class LORRETORSanctionDetails

    ''' <summary>
    ''' msCCNo has no initializer, so it is Nothing until it is set or loaded, unlike the numeric
    ''' fields, which start at zero.
    ''' </summary>
    Private msCCNo As String
    Private mlProposalID As Long = 0
    Private mdtCCDate As Date = New Date(1900, 1, 1)
    ''' <summary>
    ''' Areas, height and the counts are all Doubles. TotalArea is stored and saved exactly as set;
    ''' nothing here computes it from the other areas.
    ''' </summary>
    Private mdCoverageArea As Double = 0.0
    Private mdBuildingHeight As Double = 0.0
    Private mdResidentialArea As Double = 0.0
    Private mdNonResidentialArea As Double = 0.0
    Private mdTenaments As Double = 0.0
    Private mdProfOffices As Double = 0.0
    Private mdShops As Double = 0.0
    Private mdOffices As Double = 0.0
    Private mdUnits As Double = 0.0
    Private mdTotalArea As Double = 0.0

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property CCNo() As String
        Get
            Return msCCNo
        End Get
        Set(ByVal Value As String)
            msCCNo = Value
        End Set
    End Property

    Public Property CCDate() As Date
        Get
            Return mdtCCDate
        End Get
        Set(ByVal Value As Date)
            mdtCCDate = Value
        End Set
    End Property

    Public Property CoverageArea() As Double
        Get
            Return mdCoverageArea
        End Get
        Set(ByVal Value As Double)
            mdCoverageArea = Value
        End Set
    End Property

    Public Property BuildingHeight() As Double
        Get
            Return mdBuildingHeight
        End Get
        Set(ByVal Value As Double)
            mdBuildingHeight = Value
        End Set
    End Property

    Public Property ResidentialArea() As Double
        Get
            Return mdResidentialArea
        End Get
        Set(ByVal Value As Double)
            mdResidentialArea = Value
        End Set
    End Property

    Public Property NonResidentialArea() As Double
        Get
            Return mdNonResidentialArea
        End Get
        Set(ByVal Value As Double)
            mdNonResidentialArea = Value
        End Set
    End Property

    Public Property Tenaments() As Double
        Get
            Return mdTenaments
        End Get
        Set(ByVal Value As Double)
            mdTenaments = Value
        End Set
    End Property

    Public Property ProfOffices() As Double
        Get
            Return mdProfOffices
        End Get
        Set(ByVal Value As Double)
            mdProfOffices = Value
        End Set
    End Property

    Public Property Shops() As Double
        Get
            Return mdShops
        End Get
        Set(ByVal Value As Double)
            mdShops = Value
        End Set
    End Property

    Public Property Offices() As Double
        Get
            Return mdOffices
        End Get
        Set(ByVal Value As Double)
            mdOffices = Value
        End Set
    End Property

    Public Property Units() As Double
        Get
            Return mdUnits
        End Get
        Set(ByVal Value As Double)
            mdUnits = Value
        End Set
    End Property

    Public Property TotalArea() As Double
        Get
            Return mdTotalArea
        End Get
        Set(ByVal Value As Double)
            mdTotalArea = Value
        End Set
    End Property

    ''' <summary>
    ''' Fills this instance from the first row matching the flag condition and returns Nothing. A
    ''' missing row, an unknown flag or a failing conversion is logged, and any fields assigned
    ''' before the failure keep their new values.
    ''' </summary>
    Public Function GetSanctionDetailsRecord(ByVal plFlag As Long, ByVal ParamArray pvFlagValue() As Object)

        Dim lsSql As String
        Dim lyDataset As DataSet
        Try

            lsSql = "SELECT   ProposalID, CCNo, CCDate, CoverageArea, BuildingHeight, " & vbCrLf & _
           " ResidentialArea, NonResidentialArea, Tenaments, ProfOffices, Shops, " & vbCrLf & _
           " Offices, Units, TotalArea "

            ' Only flag 1 is defined; for example, GetSanctionDetailsRecord(1, 42) selects the row
            ' with ProposalID = 42.
            lsSql = lsSql & " FROM BPPMC_TemplateSanctions WHERE " & GetSanctionDetailsSQLCondition(plFlag, pvFlagValue)
            lyDataset = GetData(lsSql, "", Nothing, "DataSource")
            Call Ini_LORRETORSacnctionDetails(lyDataset.Tables(0).Rows(0))
        Catch ex As Exception
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctionDetails", "GetSanctiondetails", ex.Message)
        Finally
            ' lyDataset is still Nothing if GetData threw, which is why it is checked before
            ' Dispose.
            If Not lyDataset Is Nothing Then lyDataset.Dispose()
            lyDataset = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Flag 1 with a first value of "42" yields "ProposalID = 42" after CLng; any other flag
    ''' returns Nothing.
    ''' </summary>
    Private Function GetSanctionDetailsSQLCondition(ByVal plFlag As Long, ByVal pvFlagValue As Object) As String

        Select Case plFlag

            Case 1
                GetSanctionDetailsSQLCondition = "ProposalID = " & CLng(pvFlagValue(0))
        End Select
    End Function

    ''' <summary>
    ''' Assigns through the properties rather than the fields, which has the same effect here
    ''' because the setters only store the value. Every column in the SELECT must be present in the
    ''' row.
    ''' </summary>
    Friend Sub Ini_LORRETORSacnctionDetails(ByVal pyDataRow As DataRow)
        With Me
            .ProposalID = pyDataRow("ProposalID")
            .CCNo = pyDataRow("CCNo")
            .CCDate = pyDataRow("CCDate")
            .CoverageArea = pyDataRow("CoverageArea")
            .BuildingHeight = pyDataRow("BuildingHeight")
            .ResidentialArea = pyDataRow("ResidentialArea")
            .NonResidentialArea = pyDataRow("NonResidentialArea")
            .Tenaments = pyDataRow("Tenaments")
            .ProfOffices = pyDataRow("ProfOffices")
            .Shops = pyDataRow("Shops")
            .Offices = pyDataRow("Offices")
            .Units = pyDataRow("Units")
            .TotalArea = pyDataRow("TotalArea")

        End With
    End Sub

    ''' <summary>
    ''' Saves every field except ProposalID, which picks the row, so set or load ProposalID first.
    ''' It only updates and never inserts, so a proposal with no row still has none afterwards.
    ''' Failures are rolled back and logged, not rethrown.
    ''' </summary>
    Public Function UpdateSanctionDetails()

        Dim lbTransBegun As Boolean
        Dim lsSql As String
        Try
            lbTransBegun = BeginTrans("DataSource")
            lsSql = "UPDATE BPPMC_TemplateSanctions " & _
            "SET "

            ' Strings and dates pass through GetQuote, while the Doubles are concatenated in their
            ' default string form.
            lsSql = lsSql & " CCNo =  " & GetQuote(msCCNo, False)
            lsSql = lsSql & " , CCDate =  " & GetQuote(mdtCCDate, False)
            lsSql = lsSql & " , CoverageArea =  " & mdCoverageArea
            lsSql = lsSql & " , BuildingHeight =  " & mdBuildingHeight
            lsSql = lsSql & " , ResidentialArea =  " & mdResidentialArea
            lsSql = lsSql & " , NonResidentialArea =  " & mdNonResidentialArea
            lsSql = lsSql & " , Tenaments =  " & mdTenaments
            lsSql = lsSql & " , ProfOffices =  " & mdProfOffices
            lsSql = lsSql & " , Shops =  " & mdShops
            lsSql = lsSql & " , Offices =  " & mdOffices
            lsSql = lsSql & " , Units =  " & mdUnits
            lsSql = lsSql & " , TotalArea =  " & mdTotalArea
            lsSql = lsSql & " where ProposalID =" & mlProposalID

            UpdateData(lsSql, "DataSource")
            CommitTrans(lbTransBegun, "DataSource")
        Catch ex As Exception
            Call RollBackTrans(lbTransBegun, "DataSource")
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctionDetails", "UpdateSanctionDetails", ex.Message)
        Finally
        End Try
    End Function
End Class
