' Reads and writes rows of CALRERA_ChallanBudgetDetails keyed by the pair ChallanId and BudgetID,
' and keeps a list of loaded rows inside the same object. Save, Delete and the count query all
' build their WHERE clause from the current ChallanId and BudgetID, so those two must be set
' first. GetByID and GetAllChallans fill objects through Ini_CALRERABudgetChallanDetails.
' GetAllChallans appends each new object to mAL, where Item, Contains, Remove and IndexOf find it
' by a "ChallanId,BudgetID" string.
Imports System.Text
Imports System.Data
Imports RALNETEC.DataAccess

''' <summary>
''' Holds one row of CALRERA_ChallanBudgetDetails, identified by the pair ChallanId and BudgetID. It
''' also serves as a list of such rows through Add and GetAllChallans.
''' </summary>
Public Class CALRERABudgetChallanDetails
    Implements IDisposable

    Private mdArea As Double = 0
    Private mlChallanId As Long = 0
    Private mlBudgetID As Long = 0
    Private mdAmount As Double = 0
    ''' <summary>
    ''' Filled only by Ini_CALRERABudgetChallanDetails; Save does not read it and asks the database
    ''' again instead.
    ''' </summary>
    Private miCallCount As Long = 0

    Property Area() As Double
        Get
            Area = mdArea
        End Get
        Set(ByVal value As Double)
            mdArea = value
        End Set
    End Property

    Property ChallanId() As Long
        Get
            ChallanId = mlChallanId
        End Get
        Set(ByVal Value As Long)
            mlChallanId = Value
        End Set
    End Property

    Property BudgetID() As Long
        Get
            BudgetID = mlBudgetID
        End Get
        Set(ByVal Value As Long)
            mlBudgetID = Value
        End Set
    End Property

    Property Amount() As Double
        Get
            Amount = mdAmount
        End Get
        Set(ByVal Value As Double)
            mdAmount = Value
        End Set
    End Property


    Property CallCount() As Long
        Get
            CallCount = miCallCount
        End Get
        Set(ByVal Value As Long)
            miCallCount = Value
        End Set
    End Property


    ''' <summary>
    ''' The choice between UPDATE and INSERT comes from a fresh count on the current pair, not from
    ''' CallCount. For ChallanId 6101 and BudgetID 6002 with a stored row, the text ends WHERE
    ''' ChallanID = 6101 AND BudgetID = 6002. With no stored row it becomes
    ''' VALUES(6101,6002,Amount,Area).
    ''' </summary>
    Sub Save()
        Dim lsSql As New System.Text.StringBuilder

        Try
            If getCallCount() > 0 Then
                lsSql.Append(" UPDATE  CALRERA_ChallanBudgetDetails SET")
                lsSql.Append(" Amount =").Append(Amount).Append(","c)
                lsSql.Append(" Area =").Append(Area)
                lsSql.Append(" WHERE ChallanID = ").Append(ChallanId)
                lsSql.Append(" AND ")
                lsSql.Append(" BudgetID = ").Append(BudgetID)
                clsDataAccessFunctions.UpdateData(lsSql.ToString, "DataSource")
            Else
                lsSql.Append(" INSERT INTO CALRERA_ChallanBudgetDetails(ChallanID ,BudgetID,Amount, Area) ")
                lsSql.Append(" VALUES(").Append(ChallanId).Append(","c).Append(BudgetID)
                lsSql.Append(","c).Append(Amount).Append(","c).Append(Area).Append(")"c)
                clsDataAccessFunctions.AddData(lsSql.ToString, "CALRERA_ChallanBudgetDetails", "DataSource")
            End If
        Catch ex As Exception
            ' A failure is only written to the error log, and Save returns normally either way.
            clsFunctions.ErrorLog(Date.Now, "csFormsTemplates", "CALRERABudgetChallanDetails", "Save", ex.Message)
        Finally
            lsSql = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Loads the single row for the given pair into this instance. When nothing matches, Rows(0)
    ''' throws and the empty catch leaves every field with its earlier value.
    ''' </summary>
    Sub GetByID(ByVal plChallanID As Long, ByVal plBudgetID As Long)

        Dim lsSql As New System.Text.StringBuilder
        Dim ds As System.Data.DataSet


        Try
            lsSql.Append("SELECT ChallanID, BudgetID, Amount, Area from CALRERA_ChallanBudgetDetails ")
            lsSql.Append(" WHERE ChallanID = ").Append(plChallanID)
            lsSql.Append(" AND ")
            lsSql.Append(" BudgetID = ").Append(plBudgetID)
            ds = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "DataSource")
            Ini_CALRERABudgetChallanDetails(ds.Tables(0).Rows(0))


        Catch ex As Exception

        Finally
            lsSql = Nothing
            ds = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Copies the four columns and then runs the count query on the pair just set, so each loaded
    ''' object costs one more query. Values convert implicitly, so a DBNull in any column throws to
    ''' the caller.
    ''' </summary>
    Friend Sub Ini_CALRERABudgetChallanDetails(ByVal pyDataRow As System.Data.DataRow)
        ChallanId = pyDataRow.Item("ChallanID")
        BudgetID = pyDataRow.Item("BudgetID")
        Amount = pyDataRow.Item("Amount")
        Area = pyDataRow.Item("Area")
        CallCount = getCallCount()

    End Sub

    ''' <summary>
    ''' Save treats any count above 0 as an existing row. If the query fails, control leaves the
    ''' catch and the function returns the Integer default, 0.
    ''' </summary>
    Private Function getCallCount() As Integer
        Dim miCount As Integer
        Dim lsSql As New System.Text.StringBuilder
        Dim dsCount As DataSet

        Try
            lsSql.Append("Select count(*) as callCount from CALRERA_ChallanBudgetDetails")
            lsSql.Append(" WHERE ChallanID = ").Append(ChallanId)
            lsSql.Append(" AND ")
            lsSql.Append(" BudgetID = ").Append(BudgetID)
            dsCount = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "DataSource")
            miCount = dsCount.Tables(0).Rows(0).Item("callcount")
            Return miCount
        Catch ex As Exception

        Finally
            lsSql = Nothing
            dsCount = Nothing
        End Try

    End Function
   
    ''' <summary>
    ''' Holds the loaded rows for this instance; it is separate from this object's own row fields.
    ''' </summary>
    Private mAL As New ArrayList
    Public Sub Add(ByVal value As CALRERABudgetChallanDetails)
        ' Adds an element to the ITEMS collection.
        mAL.Add(value)


    End Sub

    ''' <summary>Removes the element keyed "ChallanId,BudgetID", as Contains finds it; True when one was removed.</summary>
    Public Function Remove(ByVal key As String) As Boolean
        ' Removes an element from the Items collection.
        Dim bIsDefined As Boolean = Contains(key)
        ' Contains and IndexOf each scan the list, and only the first matching element is removed,
        ' so a pair loaded twice leaves one copy behind.
        Try
            If bIsDefined Then
                mAL.RemoveAt(IndexOf(key))
            End If
            Return bIsDefined
        Catch ex As Exception
            clsFunctions.ErrorLog(Date.Now, "SOR", "clsResGrops", "Remove", ex.Message)
            Return False
        Finally

        End Try
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            ' Return the count of Items in the Items collection.
            Return mAL.Count

        End Get
    End Property

    ''' <summary>
    ''' ArrayList returns Object, so the element is converted late-bound; an index outside 0 to
    ''' Count - 1 throws.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As CALRERABudgetChallanDetails
        Get
            Return mAL(index)
        End Get
    End Property

    Public Sub Clear()
        mAL.Clear()
    End Sub

    ''' <summary>An element's key is its ChallanId and BudgetID with a comma between, such as "6101,6002".</summary>
    Public Overloads Function Contains(ByVal key As String) As Boolean
        ' Checks presence of an Item object in the Items collection.
        Return IndexOf(key) >= 0
    End Function

    ''' <summary>
    ''' Compares ChallanId, a comma and BudgetID as text against key and returns the first match or
    ''' -1. An element with 6101 and 6002 matches only "6101,6002", with no spaces.
    ''' </summary>
    Private Function IndexOf(ByVal key As String) As Integer
        For i As Integer = 0 To mAL.Count - 1
            If mAL(i).ChallanId & "," & mAL(i).BudgetID = key Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' A value of zero or below, including the default -1, leaves that filter out, and "1 = 1" lets
    ''' each optional filter begin with AND. For example, 6101 alone gives WHERE 1 = 1 AND ChallanId
    ''' = 6101. Rows are appended without clearing mAL, so call Clear first to drop earlier
    ''' elements.
    ''' </summary>
    Public Sub GetAllChallans(Optional ByVal plChallanID As Long = -1, Optional ByVal plBudgetID As Long = -1)
        Dim lo As CALRERABudgetChallanDetails
        Dim dRow As DataRow
        Dim lsSql As New System.Text.StringBuilder

        Try
            lsSql.Append("SELECT ChallanID, BudgetID, Amount, Area from CALRERA_ChallanBudgetDetails ")
            lsSql.Append(" Where 1 = 1 ")
            lsSql.Append(IIf(plChallanID > 0, " AND ChallanId = " & plChallanID, " "))
            lsSql.Append(IIf(plBudgetID > 0, " AND BudgetID = " & plBudgetID, " "))
            Dim ds As DataSet = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "Datasource")
            For Each dRow In ds.Tables(0).Rows()
                lo = New CALRERABudgetChallanDetails
                lo.Ini_CALRERABudgetChallanDetails(dRow)
                Me.Add(lo)
            Next
        Catch ex As Exception

        Finally
            lsSql = Nothing
            dRow = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Deletes the stored row for the current pair; elements in mAL are left as they are.
    ''' </summary>
    Sub Delete()
        Dim lsSQL As New System.Text.StringBuilder
        Try
            lsSQL.Append(" DELETE FROM CALRERA_ChallanBudgetDetails WHERE ChallanId = ").Append(ChallanId)
            lsSQL.Append(" AND BudgetID = ").Append(BudgetID)
            clsDataAccessFunctions.DeleteData(lsSQL.ToString, "DataSource")
        Catch ex As Exception
        Finally
            lsSQL = Nothing
        End Try
    End Sub

    Sub New()

    End Sub

    ''' <summary>
    ''' Only suppresses finalization and releases nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub
End Class
