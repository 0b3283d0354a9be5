Imports System.Text
Imports RALNETEC.DataAccess

Public Class NTDevelopmentAgreement
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero marks a record not yet stored. Save looks only at this field, not at ProposalID, to
    ''' choose between an insert and an update.
    ''' </summary>
    Private mlDevAgreementID As Long = 0
    Private miIsAgrreementReg As Integer = 0
    Private mdAreaMentioned As Double = 0
    ''' <summary>
    ''' These three text fields have no initial value, so until a caller sets them they are Nothing
    ''' when handed to clsFunctions.GetQuote.
    ''' </summary>
    Private msNameOfDeveloper As String
    Private msAddressOfDeveloper As String
    Private msDevlopmentAgreementRemarks As String

    Public Property ProposalID() As Long
        Get
            ProposalID = mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
    Public Property DevAgreementID() As Long
        Get
            DevAgreementID = mlDevAgreementID
        End Get
        Set(ByVal Value As Long)
            mlDevAgreementID = Value
        End Set
    End Property
    Public Property IsAgrreementReg() As Integer
        Get
            IsAgrreementReg = miIsAgrreementReg
        End Get
        Set(ByVal Value As Integer)
            miIsAgrreementReg = Value
        End Set
    End Property
    Public Property AreaMentioned() As Double
        Get
            AreaMentioned = mdAreaMentioned
        End Get
        Set(ByVal Value As Double)
            mdAreaMentioned = Value
        End Set
    End Property
    Public Property NameOfDeveloper() As String
        Get
            NameOfDeveloper = msNameOfDeveloper
        End Get
        Set(ByVal Value As String)
            msNameOfDeveloper = Value
        End Set
    End Property
    Public Property AddressOfDeveloper() As String
        Get
            AddressOfDeveloper = msAddressOfDeveloper
        End Get
        Set(ByVal Value As String)
            msAddressOfDeveloper = Value
        End Set
    End Property
    Public Property DevlopmentAgreementRemarks() As String
        Get
            DevlopmentAgreementRemarks = msDevlopmentAgreementRemarks
        End Get
        Set(ByVal Value As String)
            msDevlopmentAgreementRemarks = Value
        End Set
    End Property
    ''' <summary>
    ''' Inserts the current field values as a new row in its own transaction on "TCDataSource". The
    ''' new key is not in the column list; it comes back from AddData and is kept in
    ''' mlDevAgreementID, so a later Save on this object updates that row instead of inserting
    ''' again.
    ''' </summary>
    Private Function CreateNTDevelopmentAgreement() As Long
        Dim lsSQL As New StringBuilder
        Dim lblnTransOn As Boolean
        Try

            ' Numeric fields are concatenated straight into the VALUES list, while the three text
            ' fields first pass through clsFunctions.GetQuote with False. The order of the values
            ' must match the column list above.
            lsSQL.Append("INSERT INTO NT_DevelopmentAgreement").Append( _
                        "(ProposalID, IsAgrreementReg,").Append( _
                         "AreaMentioned, NameOfDeveloper,").Append( _
                         "AddressOfDeveloper, DevlopmentAgreementRemarks) ").Append(
                        "VALUES (").Append(mlProposalID & ", ").Append(
                        miIsAgrreementReg & ", ").Append(
                        mdAreaMentioned & ", ").Append(
                        clsFunctions.GetQuote(msNameOfDeveloper, False) & ", ").Append(
                        clsFunctions.GetQuote(msAddressOfDeveloper, False) & ", ").Append(
                        clsFunctions.GetQuote(msDevlopmentAgreementRemarks, False) & ")")

            ' The flag BeginTrans returns is what CommitTrans and RollBackTrans receive. If
            ' BeginTrans itself throws, the flag is still False when the Catch block calls
            ' RollBackTrans.
            lblnTransOn = clsDataAccessFunctions.BeginTrans("TCDataSource")
            mlDevAgreementID = clsDataAccessFunctions.AddData(lsSQL.ToString(), "NT_DevelopmentAgreement", "TCDataSource")
            CreateNTDevelopmentAgreement = mlDevAgreementID
            clsDataAccessFunctions.CommitTrans(lblnTransOn, "TCDataSource")
        Catch ex As Exception
            ' On any failure the ID goes back to 0, so the object stays unsaved and the next Save
            ' tries an insert again. The error is logged, not rethrown.
            clsDataAccessFunctions.RollBackTrans(lblnTransOn, "TCDataSource")
            CreateNTDevelopmentAgreement = 0
            mlDevAgreementID = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentAgreement", "CreateNTDevelopmentAgreement", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads a record for a proposal and returns it as a new NTDevelopmentAgreement, leaving the
    ''' instance it is called on unchanged. With plDevAgreementID at 0 the query filters on the
    ''' proposal alone and the first returned row is used; there is no ORDER BY, so if several rows
    ''' match, the database decides which one that is. On an exception the error is logged and
    ''' Nothing is returned.
    ''' </summary>
    Public Function GetNTDevelopmentAgreementByID(ByVal plProposalID As Long, Optional ByVal plDevAgreementID As Long = 0)
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append("select ProposalID, DevAgreementID,").Append( _
                         "IsAgrreementReg, AreaMentioned,").Append( _
                         "NameOfDeveloper, AddressOfDeveloper,").Append( _
                         "DevlopmentAgreementRemarks").Append(
                         " FROM NT_DevelopmentAgreement").Append(
                         " WHERE proposalid = ").Append(plProposalID)
            If plDevAgreementID <> 0 Then
                lsSQL.Append(" AND DevAgreementID = ").Append(plDevAgreementID)
            End If
            Dim dtTable As DataTable
            dtTable = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            Dim lyNTDevelopmentAgreement As NTDevelopmentAgreement = New NTDevelopmentAgreement
            lyNTDevelopmentAgreement.ProposalID = plProposalID
            ' With no matching row the result is a blank object carrying only the proposal ID, and
            ' its DevAgreementID of 0 makes a Save on it insert. Example: proposal 15 with no
            ' agreement yields ProposalID 15, DevAgreementID 0.
            If dtTable.Rows.Count = 0 Then
                Return lyNTDevelopmentAgreement
            Else
                ' A fresh instance is built, and every field, ProposalID included, is taken from
                ' the row.
                lyNTDevelopmentAgreement = New NTDevelopmentAgreement
                Initialise_NTDevelopmentAgreement(lyNTDevelopmentAgreement, dtTable.Rows(0))
                Return lyNTDevelopmentAgreement
            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentAgreement", "GetNTDevelopmentAgreementByID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies one row into the given object column by column. CLng, CInt, CDbl and CStr throw on
    ''' DBNull, so a NULL in any of these columns sends the caller into its Catch, which logs the
    ''' error and returns Nothing.
    ''' </summary>
    Private Sub Initialise_NTDevelopmentAgreement(ByRef pyNTDevelopmentAgreement As NTDevelopmentAgreement, ByVal pdtNTDevelopmentAgreement As DataRow)
        With pyNTDevelopmentAgreement
            .ProposalID = CLng(pdtNTDevelopmentAgreement("ProposalID"))
            .DevAgreementID = CLng(pdtNTDevelopmentAgreement("DevAgreementID"))
            .IsAgrreementReg = CInt(pdtNTDevelopmentAgreement("IsAgrreementReg"))
            .AreaMentioned = CDbl(pdtNTDevelopmentAgreement("AreaMentioned"))
            .NameOfDeveloper = CStr(pdtNTDevelopmentAgreement("NameOfDeveloper"))
            .AddressOfDeveloper = CStr(pdtNTDevelopmentAgreement("AddressOfDeveloper"))
            .DevlopmentAgreementRemarks = CStr(pdtNTDevelopmentAgreement("DevlopmentAgreementRemarks"))
        End With
    End Sub
    ''' <summary>
    ''' Rewrites every stored column, ProposalID included, of the row whose DevAgreementID equals
    ''' mlDevAgreementID, and returns what UpdateData returns. If an exception occurs the return
    ''' value is never assigned, so the caller receives Nothing.
    ''' </summary>
    Private Function UpdateNTDevelopmentAgreement()
        Dim lsSQL As New StringBuilder
        Dim lblnTransOn As Boolean
        Try
            lsSQL.Append("Update NT_DevelopmentAgreement ").Append( _
                         "SET ProposalID = ").Append(mlProposalID & ", ").Append(
                         "IsAgrreementReg = ").Append(miIsAgrreementReg & ", ").Append(
                         "AreaMentioned = ").Append(mdAreaMentioned & ", ").Append(
                         "NameOfDeveloper = ").Append(clsFunctions.GetQuote(msNameOfDeveloper, False) & ", ").Append(
                         "AddressOfDeveloper = ").Append(clsFunctions.GetQuote(msAddressOfDeveloper, False) & ", ").Append(
                         "DevlopmentAgreementRemarks = ").Append(clsFunctions.GetQuote(msDevlopmentAgreementRemarks, False)).Append(
                         " WHERE DevAgreementID = ").Append(mlDevAgreementID)
            lblnTransOn = clsDataAccessFunctions.BeginTrans("TCDataSource")
            UpdateNTDevelopmentAgreement = clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lblnTransOn, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lblnTransOn, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentAgreement", "UpdateNTDevelopmentAgreement", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Picks the operation from mlDevAgreementID alone: above 0 means update, while 0 or a negative
    ''' value means insert. Example: a new object saves as an insert; if AddData returns 42, the ID
    ''' becomes 42 and the next Save updates row 42.
    ''' </summary>
    Public Function Save()
        If mlDevAgreementID > 0 Then
            Return UpdateNTDevelopmentAgreement()
        Else
            Return CreateNTDevelopmentAgreement()
        End If
    End Function
End Class
