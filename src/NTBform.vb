' Holds one B-form record for a proposal, with plot, town-plan scheme, challan and remarks
' details, and moves it between its fields and the NT_Bform table. Save picks insert or update
' from BFormID. GetNTBFormByID builds a fresh instance from the first row for a proposal through
' Initialise_NTBform. Each write builds its SQL from the current fields, then runs it in a
' transaction on TCDataSource that commits on success and rolls back and logs on any exception.
Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Public Class NTBform

#Region "[Class level variables]"
    Private mlProposalID As Long = 0
    Private mlBFormID As Long = 0
    ''' <summary>
    ''' OutWordNo has no initialiser, so it is Nothing until it is set or loaded, unlike the other
    ''' text fields.
    ''' </summary>
    Private msOutWordNo As String
    Private mdtBFormDate As Date = #1/1/1900#
    ''' <summary>
    ''' These text defaults are a single space, not an empty string.
    ''' </summary>
    Private msFinalPlotNo As String = " "
    Private mdFinalPlotArea As Double = 0
    Private msTownPlanScheme As String = " "
    ''' <summary>
    ''' Starts at 2, not 0, so a form saved without setting it stores 2.
    ''' </summary>
    Private miIsBetterMentReq As Integer = 2
    Private msChallanNo As String = " "
    ''' <summary>
    ''' Both dates default to 1/1/1900 and are saved as they are when never set.
    ''' </summary>
    Private mdtChallanDate As Date = #1/1/1900#
    Private msBFormRemaks As String = " "

#End Region

#Region "[Properties]"
    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal value As Long)
            mlProposalID = value
        End Set
    End Property

    Public Property BFormID() As Long
        Get
            Return mlBFormID
        End Get
        Set(ByVal value As Long)
            mlBFormID = value
        End Set
    End Property
    Public Property OutWordNo() As String
        Get
            Return msOutWordNo
        End Get
        Set(ByVal value As String)
            msOutWordNo = value
        End Set
    End Property
    Public Property BFormDate() As Date
        Get
            Return mdtBFormDate
        End Get
        Set(ByVal value As Date)
            mdtBFormDate = value
        End Set
    End Property

    Public Property FinalPlotNo() As String
        Get
            Return msFinalPlotNo
        End Get
        Set(ByVal value As String)
            msFinalPlotNo = value
        End Set
    End Property

    Public Property FinalPlotArea() As Double
        Get
            Return mdFinalPlotArea
        End Get
        Set(ByVal value As Double)
            mdFinalPlotArea = value
        End Set
    End Property
    Public Property TownPlanScheme() As String
        Get
            Return msTownPlanScheme
        End Get
        Set(ByVal value As String)
            msTownPlanScheme = value
        End Set
    End Property
    Public Property IsBetterMentReq() As Integer
        Get
            Return miIsBetterMentReq
        End Get
        Set(ByVal value As Integer)
            miIsBetterMentReq = value
        End Set
    End Property

    Public Property BFormRemaks() As String
        Get
            Return msBFormRemaks
        End Get
        Set(ByVal value As String)
            msBFormRemaks = value
        End Set
    End Property

    Public Property ChallanNo() As String
        Get
            Return msChallanNo
        End Get
        Set(ByVal value As String)
            msChallanNo = value
        End Set
    End Property

    Public Property ChallanDate() As Date
        Get
            Return mdtChallanDate
        End Get
        Set(ByVal value As Date)
            mdtChallanDate = value
        End Set
    End Property



#End Region

#Region "[Methods]"
    ''' <summary>
    ''' Columns and values follow the same order. Unlike the authority letter, both dates are handed
    ''' to GetQuote with no format given here. The value AddData returns becomes BFormID and the
    ''' result; on an exception both fall back to 0.
    ''' </summary>
    Private Function CreateNTBForm() As Long
        Dim bIsTransPending As Boolean
        Dim sSql As New StringBuilder

        Try
            sSql.Append("Insert Into NT_Bform")
            sSql.Append("(ProposalID, OutWordNo,")
            sSql.Append("BFormDate, FinalPlotNo,")
            sSql.Append("FinalPlotArea, TownPlanScheme,")
            sSql.Append("IsBetterMentReq, ChallanNo,")
            sSql.Append("ChallanDate, BFormRemaks) ")
            sSql.Append("Values (")
            sSql.Append(mlProposalID & ", ")
            sSql.Append(GetQuote(msOutWordNo, False) & ", ")
            sSql.Append(GetQuote(mdtBFormDate, False) & ", ")
            sSql.Append(GetQuote(msFinalPlotNo, False) & ", ")
            ' The Double is written unquoted, with a point before its decimals whatever the culture.
            sSql.Append(mdFinalPlotArea.ToString(Globalization.CultureInfo.InvariantCulture) & ", ")
            sSql.Append(GetQuote(msTownPlanScheme, False) & ", ")
            sSql.Append(miIsBetterMentReq & ", ")
            sSql.Append(GetQuote(msChallanNo, False) & ", ")
            sSql.Append(GetQuote(mdtChallanDate, False) & ", ")
            sSql.Append(GetQuote(msBFormRemaks, False) & ")")

            ' The transaction opens after the statement is complete, so a throw while building
            ' leaves bIsTransPending False for RollBackTrans.
            bIsTransPending = BeginTrans(TCDataSource)
            mlBFormID = AddData(sSql.ToString, "NT_Bform", TCDataSource)
            CreateNTBForm = mlBFormID

            CommitTrans(bIsTransPending, TCDataSource)
        Catch ex As Exception
            ' Roll back the transaction if an exception occurs.
            RollBackTrans(bIsTransPending, TCDataSource)
            CreateNTBForm = 0
            mlBFormID = 0
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NTBform", "CreateNTBform", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns a new instance. Example: (7) reads proposal 7's B-forms and keeps the first row,
    ''' while (7, 3) adds AND BformID = 3. Without a row the object has only ProposalID set, so its
    ''' BFormID is 0 and Save would insert. A caught exception is logged and the function returns
    ''' Nothing.
    ''' </summary>
    Public Function GetNTBFormByID(ByVal plProposalID As Long, Optional ByVal plBFormID As Long = 0)
        Dim sSql As New StringBuilder
        Dim dtNTBForm As DataTable
        Dim oNTBForm As NTBform

        Try
            sSql.Append("SELECT ProposalID, BformID,")
            sSql.Append("OutWordNo, BFormDate,")
            sSql.Append("FinalPlotNo, FinalPlotArea,")
            sSql.Append("TownPlanScheme, IsBetterMentReq,")
            sSql.Append("ChallanNo, ChallanDate,")
            sSql.Append("BFormRemaks")
            sSql.Append(" FROM NT_Bform")
            sSql.Append(" WHERE proposalID = ").Append(plProposalID)

            If plBFormID <> 0 Then
                sSql.Append(" AND BformID = ").Append(plBFormID)
            End If

            dtNTBForm = GetData(sSql.ToString, "", Nothing, TCDataSource).Tables(0)
            oNTBForm = New NTBform
            oNTBForm.ProposalID = plProposalID

            ' Any nonzero count is true; only the first row is used, and with no ORDER BY the
            ' database decides which row that is.
            If dtNTBForm.Rows.Count Then
                Initialise_NTBform(oNTBForm, dtNTBForm.Rows(0))
            End If

            Return oNTBForm

        Catch ex As Exception
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NTBform", "GetNTBform", ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' DataRow lookups by column name ignore case, so BFormID finds the BformID column of the
    ''' SELECT. A DBNull in any column makes CType throw into the caller's Catch.
    ''' </summary>
    Private Sub Initialise_NTBform(ByRef pyNTBform As NTBform, ByVal pdtNTBform As DataRow)
        With pyNTBform
            .ProposalID = CType(pdtNTBform("ProposalID"), Long)
            .BFormID = CType(pdtNTBform("BFormID"), Long)
            .OutWordNo = CType(pdtNTBform("OutWordNo"), String)
            .BFormDate = CType(pdtNTBform("BFormDate"), Date)
            .FinalPlotNo = CType(pdtNTBform("FinalPlotNo"), String)
            .FinalPlotArea = CType(pdtNTBform("FinalPlotArea"), Double)
            .TownPlanScheme = CType(pdtNTBform("TownPlanScheme"), String)
            .IsBetterMentReq = CType(pdtNTBform("IsBetterMentReq"), Integer)
            .ChallanNo = CType(pdtNTBform("ChallanNo"), String)
            .ChallanDate = CType(pdtNTBform("ChallanDate"), Date)
            .BFormRemaks = CType(pdtNTBform("BFormRemaks"), String)
        End With
    End Sub

    ''' <summary>
    ''' Rewrites every column except ProposalID of the row keyed by BFormID, so only an insert
    ''' stores ProposalID. The result is UpdateData's value, or Nothing after a caught exception.
    ''' </summary>
    Private Function UpdateNTBForm()
        Dim sSql As New StringBuilder
        Dim bIsTransPending As Boolean

        Try
            sSql.Append("UPDATE NT_BForm ")
            sSql.Append("SET OutWordNo = ").Append(GetQuote(msOutWordNo, False) & ", ")
            sSql.Append("BFormDate = ").Append(GetQuote(mdtBFormDate, False) & ", ")
            sSql.Append("FinalPlotNo = ").Append(GetQuote(msFinalPlotNo, False) & ", ")
            ' Same invariant formatting as the insert, so both statements write the area alike.
            sSql.Append("FinalPlotArea = ").Append(mdFinalPlotArea.ToString(Globalization.CultureInfo.InvariantCulture) & ", ")
            sSql.Append("TownPlanScheme = ").Append(GetQuote(msTownPlanScheme, False) & ", ")
            sSql.Append("IsBetterMentReq = ").Append(miIsBetterMentReq & ", ")
            sSql.Append("ChallanNo = ").Append(GetQuote(msChallanNo, False) & ", ")
            sSql.Append("ChallanDate = ").Append(GetQuote(mdtChallanDate, False) & ", ")
            sSql.Append("BFormRemaks = ").Append(GetQuote(msBFormRemaks, False))
            sSql.Append(" WHERE BFormID = ").Append(mlBFormID)

            bIsTransPending = BeginTrans(TCDataSource)
            UpdateNTBForm = UpdateData(sSql.ToString, TCDataSource)
            CommitTrans(bIsTransPending, TCDataSource)
        Catch ex As Exception
            ' Roll back the transaction if an exception occurs.
            RollBackTrans(bIsTransPending, TCDataSource)
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NTBform", "UpdateNTBform", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Decides by BFormID alone: a positive ID updates, otherwise it inserts. A failed insert
    ''' leaves the ID at 0, so the next Save tries to insert again.
    ''' </summary>
    Public Function Save()
        If mlBFormID > 0 Then
            Save = UpdateNTBForm()
        Else
            Save = CreateNTBForm()
        End If
    End Function

#End Region
End Class
