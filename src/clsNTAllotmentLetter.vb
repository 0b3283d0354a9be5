' Maps one row of NT_AllotmentLetterSociety on the TCDataSource connection to properties and
' writes it back. Save picks the path by AllotmentLetterID: zero or below inserts through
' CreateNTAllotmentLetter and keeps the returned key, and above zero updates the row with that
' key. Both writes build the SQL text first, then run it between BeginTrans and CommitTrans,
' rolling back and logging on failure. GetNTAllotmentLetterByID reads into a new instance through
' Initialise_NTAllotmentLetter, not into the object it is called on.
Imports System.Text
Imports RALNETEC.DataAccess
#Region "Public Enums"
Public Enum SortOrderEnum
  ASCENDING
  DESCENDING
End Enum
#End Region
Public Class NTAllotmentLetter

    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero means the letter is not yet stored. Save inserts while it stays 0, and
    ''' CreateNTAllotmentLetter sets it to the key from AddData.
    ''' </summary>
    Private mlAllotmentLetterID As Long = 0
    Private mdAllotmentArea As Double = 0
    Private msAddress As String = ""
    Private msPersonToAllot As String = ""
    Private msNameOfSociety As String = ""
    Private msConditionInLetter As String = ""
    Private msAllotmentLetterRemarks As String = ""
    ''' <summary>
    ''' This value is written by an insert when AllotmentDate was never set.
    ''' </summary>
    Private mdAllotmentDate As Date = #1/1/1900#

    Public Property AllotmentLetterID() As Long
        Get
            Return mlAllotmentLetterID
        End Get
        Set(ByVal Value As Long)
            mlAllotmentLetterID = Value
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

    Public Property AllotmentArea() As Double
        Get
            Return mdAllotmentArea
        End Get
        Set(ByVal Value As Double)
            mdAllotmentArea = Value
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

    Public Property NameOfSociety() As String
        Get
            Return msNameOfSociety
        End Get
        Set(ByVal Value As String)
            msNameOfSociety = Value
        End Set
    End Property

    Public Property ConditionInLetter() As String
        Get
            Return msConditionInLetter
        End Get
        Set(ByVal Value As String)
            msConditionInLetter = Value
        End Set
    End Property

    Public Property PersonToAllot() As String
        Get
            Return msPersonToAllot
        End Get
        Set(ByVal Value As String)
            msPersonToAllot = Value
        End Set
    End Property

    Public Property AllotmentDate() As Date
        Get
            Return mdAllotmentDate
        End Get
        Set(ByVal Value As Date)
            mdAllotmentDate = Value
        End Set
    End Property

    Public Property AllotmentLetterRemarks() As String
        Get
            Return msAllotmentLetterRemarks
        End Get
        Set(ByVal Value As String)
            msAllotmentLetterRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Strings and the date pass through clsFunctions.GetQuote, while ProposalID and the area are
    ''' appended as bare numbers. The new key from AddData is kept in mlAllotmentLetterID, so the
    ''' next Save takes the update path. On failure the transaction is rolled back and both the
    ''' return value and the key go back to 0, so the object will try to insert again.
    ''' </summary>
    Private Function CreateNTAllotmentLetter() As Long
        Dim lsSql As New StringBuilder
        Dim lbTransBegun As Boolean
        Try
            lsSql.Append("INSERT INTO NT_AllotmentLetterSociety").Append("(ProposalID, NameOfSociety, AllotmentDate,").Append("Address, Area, PersonToAllot, ConditionInLetter,").Append("AllotmentLetterRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(clsFunctions.GetQuote(msNameOfSociety, False) & ", ").Append(clsFunctions.GetQuote(mdAllotmentDate, False) & ", ").Append(clsFunctions.GetQuote(msAddress, False) & ", ").Append(mdAllotmentArea & ", ").Append(clsFunctions.GetQuote(msPersonToAllot, False) & ", ").Append(clsFunctions.GetQuote(msConditionInLetter, False) & ", ").Append(clsFunctions.GetQuote(msAllotmentLetterRemarks, False) & ")")
            ' The flag returned by BeginTrans is passed to CommitTrans here and to RollBackTrans
            ' in the catch.
            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            mlAllotmentLetterID = clsDataAccessFunctions.AddData(lsSql.ToString, "NT_AllotmentLetterSociety", "TCDataSource")
            CreateNTAllotmentLetter = mlAllotmentLetterID
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            CreateNTAllotmentLetter = Nothing
            mlAllotmentLetterID = Nothing
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTAllotmentLetter", "CreateNTAllotmentLetter", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns a fresh NTAllotmentLetter and leaves the calling instance unchanged. With
    ''' plAllotmentLetterID 0 only ProposalID filters, so for ProposalID 42 the first row of WHERE
    ''' ProposalID = 42 is used. A nonzero ID adds AND AllotmentLetterID = that ID. When nothing
    ''' matches, the result carries only ProposalID and AllotmentLetterID 0, so its Save inserts. If
    ''' the query throws, the error is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetNTAllotmentLetterByID(ByVal plProposalID As Long, Optional ByVal plAllotmentLetterID As Long = 0)
        Dim lsSql As New StringBuilder
        Dim ldt As DataTable
        Dim lyNTAllotmentLetter As NTAllotmentLetter

        Try
            lsSql.Append("SELECT AllotmentLetterID, ProposalID, NameOfSociety, AllotmentDate,").Append("Address, Area, PersonToAllot, ConditionInLetter,").Append("AllotmentLetterRemarks").Append(" FROM NT_AllotmentLetterSociety").Append(" WHERE ProposalID = " & plProposalID)
            If plAllotmentLetterID <> 0 Then
                lsSql.Append(" AND AllotmentLetterID = ").Append(plAllotmentLetterID)
            End If
            ldt = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource").Tables(0)
            lyNTAllotmentLetter = New NTAllotmentLetter
            lyNTAllotmentLetter.ProposalID = plProposalID
            ' Rows.Count is read as a Boolean, so any nonzero count loads row 0 only.
            If ldt.Rows.Count Then
                Call Initialise_NTAllotmentLetter(lyNTAllotmentLetter, ldt.Rows(0))
            End If
            Return lyNTAllotmentLetter
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTAllotmentLetter", "GetNTAllotmentLetterByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Column Area feeds AllotmentArea, and every other column matches its property name. Values
    ''' convert implicitly, so a DBNull in any column throws, and the caller's catch logs it.
    ''' </summary>
    Private Sub Initialise_NTAllotmentLetter(ByRef pyNTAllotmentLetter As NTAllotmentLetter, ByVal pdtNTAllotmentLetter As DataRow)
        With pyNTAllotmentLetter
            .AllotmentLetterID = pdtNTAllotmentLetter("AllotmentLetterID")
            .ProposalID = pdtNTAllotmentLetter("ProposalID")
            .NameOfSociety = pdtNTAllotmentLetter("NameOfSociety")
            .AllotmentDate = pdtNTAllotmentLetter("AllotmentDate")
            .Address = pdtNTAllotmentLetter("Address")
            .AllotmentArea = pdtNTAllotmentLetter("Area")
            .PersonToAllot = pdtNTAllotmentLetter("PersonToAllot")
            .ConditionInLetter = pdtNTAllotmentLetter("ConditionInLetter")
            .AllotmentLetterRemarks = pdtNTAllotmentLetter("AllotmentLetterRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Rewrites every column, ProposalID included, for the row keyed by mlAllotmentLetterID, and
    ''' returns whatever UpdateData returns. After a failure it rolls back, logs and returns
    ''' Nothing.
    ''' </summary>
    Private Function UpdateNTAllotmentLetter()
        Dim lsSql As New StringBuilder
        Dim lbTransBegun As Boolean
        Try
            lsSql.Append("UPDATE NT_AllotmentLetterSociety ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("NameOfSociety = ").Append(clsFunctions.GetQuote(msNameOfSociety, False) & ", ").Append("AllotmentDate = ").Append(clsFunctions.GetQuote(mdAllotmentDate, False) & ", ").Append("Address = ").Append(clsFunctions.GetQuote(msAddress, False) & ", ").Append("Area = ").Append(mdAllotmentArea & ", ").Append("PersonToAllot = ").Append(clsFunctions.GetQuote(msPersonToAllot, False) & ", ").Append("ConditionInLetter = ").Append(clsFunctions.GetQuote(msConditionInLetter, False) & ", ").Append("AllotmentLetterRemarks = ").Append(clsFunctions.GetQuote(msAllotmentLetterRemarks, False)).Append(" WHERE AllotmentLetterID  = ").Append(mlAllotmentLetterID)
            lbTransBegun = clsDataAccessFunctions.BeginTrans("TCDataSource")
            UpdateNTAllotmentLetter = clsDataAccessFunctions.UpdateData(lsSql.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTransBegun, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransBegun, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTAllotmentLetter", "UpdateNTAllotmentLetter", ex.Message)
        End Try
    End Function

    Public Function Save()
        ' The update path returns UpdateData's result. The insert path returns the new key, or 0
        ' after a failed insert.
        If mlAllotmentLetterID > 0 Then
            Return UpdateNTAllotmentLetter()
        Else
            Return CreateNTAllotmentLetter()
        End If
    End Function

   
End Class
