Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

''' <summary>
''' Holds one NT_NAOrder row with its areas, number, date and remarks, and stores it on
''' "TCDataSource". GetNAOrderByID loads an instance, and Save inserts it or updates it depending on
''' NAOrderID.
''' </summary>
Public Class NTNAOrder
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero means the order has not been saved. Save's branch depends on this value, and
    ''' CreateNTNAOrder fills it with the key returned by AddData.
    ''' </summary>
    Private mlNAOrderID As Long = 0
    Private msNAOrderNO As String
    ''' <summary>
    ''' The date defaults to 1/1/1900, so an order saved without a date stores that value.
    ''' </summary>
    Private mdtNAOrderDate As Date = #1/1/1900#
    ''' <summary>
    ''' The three area fields start at 0 and are written as bare numbers, so an unset area is stored
    ''' as 0 rather than left empty.
    ''' </summary>
    Private mdLandArea As Double = 0
    Private msAreaForNAOrder As String
    Private mdResiArea As Double = 0
    Private mdCommercailArea As Double = 0
    Private msNAOrderRemarks As String

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
    Public Property NAOrderID() As Long
        Get
            Return mlNAOrderID
        End Get
        Set(ByVal Value As Long)
            mlNAOrderID = Value
        End Set
    End Property
    Public Property NAOrderNO() As String
        Get
            Return msNAOrderNO
        End Get
        Set(ByVal Value As String)
            msNAOrderNO = Value
        End Set
    End Property
    Public Property NAOrderDate() As Date
        Get
            Return mdtNAOrderDate
        End Get
        Set(ByVal Value As Date)
            mdtNAOrderDate = Value
        End Set
    End Property

    Public Property LandArea() As Double
        Get
            Return mdLandArea
        End Get
        Set(ByVal Value As Double)
            mdLandArea = Value
        End Set
    End Property
    Public Property AreaForNAOrder() As String
        Get
            Return msAreaForNAOrder
        End Get
        Set(ByVal Value As String)
            msAreaForNAOrder = Value
        End Set
    End Property

    Public Property ResiArea() As Double
        Get
            Return mdResiArea
        End Get
        Set(ByVal Value As Double)
            mdResiArea = Value
        End Set
    End Property

    Public Property CommercailArea() As Double
        Get
            Return mdCommercailArea
        End Get
        Set(ByVal Value As Double)
            mdCommercailArea = Value
        End Set
    End Property

    Public Property NAOrderRemarks() As String
        Get
            Return msNAOrderRemarks
        End Get
        Set(ByVal Value As String)
            msNAOrderRemarks = Value
        End Set
    End Property
    ' ***************************************************************
    ' Purpose : 	To create Notice NA Order details
    ' Parameters:	Objects
    ' Returns :		NA Order ID 
    '      No./mlNAOrderID
    ' ***************************************************************
    Private Function CreateNTNAOrder() As Long

        Dim lsSQL As New System.Text.StringBuilder 'Query
        Dim lblnTransStarted As Boolean
        Try
            ' NAOrderID is omitted so that AddData can supply it. Text and date values pass
            ' through GetQuote while the Double areas are appended directly. For example, LandArea
            ' 2.5 and ResiArea 0 appear in the statement as "2.5, ..., 0".
            lsSQL.Append("insert into NT_NAOrder").Append("(ProposalID, NAOrderNO,").Append("NAOrderDate, LandArea,").Append("AreaForNAOrder, ResiArea,").Append("CommercailArea, NAOrderRemarks) ").Append("Values (").Append(mlProposalID).Append(", ").Append(GetQuote(NAOrderNO)).Append(", ").Append(GetQuote(NAOrderDate)).Append(", ").Append(mdLandArea).Append(", ").Append(GetQuote(msAreaForNAOrder)).Append(", ").Append(mdResiArea).Append(", ").Append(mdCommercailArea).Append(", ").Append(GetQuote(NAOrderRemarks)).Append(")")
            ' Both the commit and the rollback receive this flag. Any exception raised while the
            ' statement is being built happens before this line, so the flag is still False.
            lblnTransStarted = BeginTrans("TCDataSource")
            mlNAOrderID = AddData(lsSQL.ToString, "NT_NAOrder", "TCDataSource")

            ' The key is assigned before the commit. A failing CommitTrans therefore still ends in
            ' the catch block, which sets the result and the key to 0.
            CreateNTNAOrder = mlNAOrderID
            CommitTrans(lblnTransStarted, "TCDataSource")

        Catch lex As Exception
            RollBackTrans(lblnTransStarted, "TCDataSource")
            CreateNTNAOrder = 0
            ' Resetting the key keeps the object in its unsaved state, so the next Save attempts
            ' an insert again.
            mlNAOrderID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTNAOrder", "CreateNTNAOrder", lex.Message)
        End Try
    End Function

    ' ***************************************************************
    ' Purpose : 	To get Notice to NA Order details based on selected key(s) 
    ' Parameters:	Long,Long
    ' Returns :		Object
    ' ***************************************************************
    Public Function GetNAOrderByID(ByVal plProposalID As Long, Optional ByVal plNAOrderID As Long = 0) As Object

        Dim lsSQL As New System.Text.StringBuilder 'Query
        Try
            lsSQL.Append("SELECT ProposalID, NAOrderID,").Append("NAOrderNo, NAOrderDate,").Append("LandArea, AreaForNAOrder,").Append("ResiArea, CommercailArea,").Append("NAOrderRemarks").Append(" FROM NT_NAOrder").Append(" WHERE proposalid = ").Append(plProposalID)

            ' A zero plNAOrderID drops the key filter. (42) selects every order of proposal 42,
            ' while (42, 7) adds " AND NAOrderID = 7".
            If plNAOrderID <> 0 Then
                lsSQL.Append(" AND NAOrderID = ").Append(plNAOrderID)
            End If

            Dim ldtbNAOrder As DataTable = GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            Dim lobjNAOrder As New NTNAOrder
            lobjNAOrder.ProposalID = plProposalID
            ' Only Rows(0) is used. An empty result still returns a new object whose NAOrderID is
            ' 0 and whose other fields hold their defaults, so saving it inserts a fresh order.
            If ldtbNAOrder.Rows.Count <> 0 Then
                Initialise_NTNAOrder(lobjNAOrder, ldtbNAOrder.Rows(0))
            End If
            Return lobjNAOrder
        Catch lex As Exception
            ' On this path the function assigns no value and returns Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_MAHADALeaseDeed", "GetNT_MAHADALeaseDeedByID", lex.Message)
        End Try
    End Function

    ' ***************************************************************
    ' Purpose : 	To Initialise Notice to NA Order object with database values
    ' Parameters:	Agreement object
    '              DataRow
    ' Returns :		None 
    ' ***************************************************************
    Private Sub Initialise_NTNAOrder(ByRef pyNTNAOrder As NTNAOrder, ByVal pdtNTNAOrder As DataRow)

        With pyNTNAOrder
            ' Option Strict Off lets each Object column convert implicitly to the property's type.
            ' A failed conversion throws back into GetNAOrderByID's Try.
            .ProposalID = pdtNTNAOrder("ProposalID")
            .NAOrderID = pdtNTNAOrder("NAOrderID")
            .NAOrderNO = pdtNTNAOrder("NAOrderNO")
            .NAOrderDate = pdtNTNAOrder("NAOrderDate")
            .LandArea = pdtNTNAOrder("LandArea")
            .AreaForNAOrder = pdtNTNAOrder("AreaForNAOrder")
            .ResiArea = pdtNTNAOrder("ResiArea")
            .CommercailArea = pdtNTNAOrder("CommercailArea")
            .NAOrderRemarks = pdtNTNAOrder("NAOrderRemarks")
        End With

    End Sub

    ' ***************************************************************
    ' Purpose : 	To update Notice to NA Order details 
    ' Parameters:	None
    ' Returns :		Records affected by the update
    ' ***************************************************************
    Private Function UpdateNTNAOrder()
        Dim lsSQL As New System.Text.StringBuilder
        Dim lblnTransStarted As Boolean

        Try
            ' ProposalID is not in the SET list, so an update leaves the stored proposal unchanged
            ' and matches the row by NAOrderID only.
            lsSQL.Append("Update NT_NAOrder ").Append("SET NAOrderNO = ").Append(GetQuote(msNAOrderNO)).Append(", ").Append("NAOrderDate = ").Append(GetQuote(mdtNAOrderDate)).Append(", ").Append("LandArea = ").Append(mdLandArea).Append(", ").Append("AreaForNAOrder = ").Append(GetQuote(msAreaForNAOrder)).Append(", ").Append("ResiArea = ").Append(mdResiArea).Append(", ").Append("CommercailArea = ").Append(mdCommercailArea).Append(", ").Append("NAOrderRemarks = ").Append(GetQuote(msNAOrderRemarks)).Append(" WHERE NAOrderID = ").Append(mlNAOrderID)

            lblnTransStarted = BeginTrans("TCDataSource")
            ' The value from UpdateData becomes the untyped Object result. An exception leaves the
            ' result unassigned, so the caller receives Nothing.
            UpdateNTNAOrder = UpdateData(lsSQL.ToString, "TCDataSource")

            CommitTrans(lblnTransStarted, "TCDataSource")

        Catch lex As Exception
            RollBackTrans(lblnTransStarted, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTNAOrder", "UpdateNTNAOrder", lex.Message)
        End Try
    End Function

    ' ***************************************************************
    ' Purpose : 	To insert/update Notice to NA Order 
    ' Parameters:	None
    ' Returns :		New NAOrderID or records affected by the update
    ' NOTE:A record will be inserted if 
    '      NAORderID is 0 else the existing record will be updated
    ' ***************************************************************
    Public Function Save()

        ' A positive key means an update and anything else means an insert. The caller therefore
        ' gets the new key or 0 from one path and UpdateData's result from the other.
        If mlNAOrderID > 0 Then
            Save = UpdateNTNAOrder()
        Else
            Save = CreateNTNAOrder()
        End If
    End Function
End Class
