' Holds one authority letter for a proposal in private fields behind properties, and moves it to
' and from the NT_AuthorityLetter table. Save inserts or updates depending on whether
' AuthorityLetterID is positive. GetNTAuthorityLetterByID fills a fresh instance from the first
' matching row through Initialise_NTAuthorityLetter. Each write builds its SQL text from the
' current fields, then runs it in a transaction on TCDataSource that commits on success and rolls
' back and logs on any exception.
Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Public Class NTAuthorityLetter

#Region "[Class level variables]"
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero means not yet stored, which makes Save insert; a successful insert puts the value
    ''' AddData returns here, so the next Save updates instead.
    ''' </summary>
    Private mlAuthorityLetterID As Long = 0
    Private mlArchitectID As Long = 0
    ''' <summary>
    ''' Kept as a Byte and written into the SQL as its bare number, unquoted.
    ''' </summary>
    Private mbIsStampProper As Byte = 0
    Private msLetterGivenBy As String = ""
    Private msAuthorityLetterRemarks As String = ""
    ''' <summary>
    ''' Defaults to 1/1/1900 instead of an empty date, and that value is saved as it is when the
    ''' caller never sets one.
    ''' </summary>
    Private mdAuthorityLetterDate As Date = #1/1/1900#

#End Region

#Region "[Properties]"
    Public Property AuthorityLetterID() As Long
        Get
            Return mlAuthorityLetterID
        End Get
        Set(ByVal value As Long)
            mlAuthorityLetterID = value
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal value As Long)
            mlProposalID = value
        End Set
    End Property

    Public Property IsStampProper() As Byte
        Get
            Return mbIsStampProper
        End Get
        Set(ByVal value As Byte)
            mbIsStampProper = value
        End Set
    End Property

    Public Property ArchitectID() As Long
        Get
            Return mlArchitectID
        End Get
        Set(ByVal value As Long)
            mlArchitectID = value
        End Set
    End Property

    Public Property LetterGivenBy() As String
        Get
            Return msLetterGivenBy
        End Get
        Set(ByVal value As String)
            msLetterGivenBy = value
        End Set
    End Property

    Public Property AuthorityLetterDate() As Date
        Get
            Return mdAuthorityLetterDate
        End Get
        Set(ByVal value As Date)
            mdAuthorityLetterDate = value
        End Set
    End Property

    Public Property AuthorityLetterRemarks() As String
        Get
            Return msAuthorityLetterRemarks
        End Get
        Set(ByVal value As String)
            msAuthorityLetterRemarks = value
        End Set
    End Property

#End Region

#Region "[Methods]"
    ''' <summary>
    ''' Columns and values are appended in the same order, so a new column must be added to both
    ''' lists at the same position. Numeric fields go in unquoted, while text and the date go
    ''' through GetQuote. On any exception both the result and mlAuthorityLetterID drop back to 0,
    ''' leaving the object in insert mode.
    ''' </summary>
    Private Function CreateNTAuthorityLetter() As Long
        Dim sSql As New StringBuilder
        Dim bIsTransPending As Boolean

        Try
            sSql.Append("INSERT INTO NT_AuthorityLetter")
            sSql.Append("(ProposalID, IsStampProper, LetterGivenBy,")
            sSql.Append("ArchitectID, LetterDate, LetterRemarks) ")
            sSql.Append("VALUES (")
            sSql.Append(mlProposalID & ", ")
            sSql.Append(mbIsStampProper & ", ")
            sSql.Append(GetQuote(msLetterGivenBy, False) & ", ")
            sSql.Append(mlArchitectID & ", ")
            ' The Date goes to GetQuote as invariant text, month first, whatever the culture.
            sSql.Append(GetQuote(mdAuthorityLetterDate.ToString(Globalization.CultureInfo.InvariantCulture), False) & ", ")
            sSql.Append(GetQuote(msAuthorityLetterRemarks, False) & ")")

            ' The transaction opens only after the statement is built, so if building throws,
            ' bIsTransPending is still False when it reaches RollBackTrans.
            bIsTransPending = BeginTrans(TCDataSource)
            mlAuthorityLetterID = AddData(sSql.ToString, "NT_AuthorityLetter", TCDataSource)
            CreateNTAuthorityLetter = mlAuthorityLetterID

            CommitTrans(bIsTransPending, TCDataSource)
        Catch ex As Exception
            ' Roll back the transaction if an exception occurs.
            RollBackTrans(bIsTransPending, TCDataSource)
            CreateNTAuthorityLetter = 0
            mlAuthorityLetterID = 0
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NTAuthorityLetter", "CreateNTAuthorityLetter", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns a new instance and leaves this one untouched. Example: (5) selects all letters of
    ''' proposal 5 and keeps the first row, while (5, 12) adds AND AuthorityLetterID = 12. With no
    ''' rows the result has only ProposalID set and an ID of 0, so its Save inserts. After a caught
    ''' exception the function returns Nothing.
    ''' </summary>
    Public Function GetNTAuthorityLetterByID(ByVal plProposalID As Long, Optional ByVal plAuthorityLetterID As Long = 0)
        Dim sSql As New StringBuilder
        Dim dtNTAuthorityLetter As DataTable
        Dim oNTAuthorityLetter As NTAuthorityLetter

        Try
            sSql.Append("SELECT ProposalID, AuthorityLetterID, IsStampProper,")
            sSql.Append("LetterGivenBy, ArchitectID, LetterDate,")
            sSql.Append("LetterRemarks ")
            sSql.Append("FROM NT_AuthorityLetter ")
            sSql.Append("WHERE ProposalID = ").Append(plProposalID)

            If plAuthorityLetterID <> 0 Then
                sSql.Append(" AND AuthorityLetterID = ").Append(plAuthorityLetterID)
            End If

            dtNTAuthorityLetter = GetData(sSql.ToString, "", Nothing, TCDataSource).Tables(0)
            oNTAuthorityLetter = New NTAuthorityLetter
            oNTAuthorityLetter.ProposalID = plProposalID

            ' The count converts to Boolean, so any nonzero count is true; with no ORDER BY, which
            ' row comes first is up to the database.
            If dtNTAuthorityLetter.Rows.Count Then
                Initialise_NTAuthorityLetter(oNTAuthorityLetter, dtNTAuthorityLetter.Rows(0))
            End If

            GetNTAuthorityLetterByID = oNTAuthorityLetter

        Catch ex As Exception
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NTAuthorityLetter", "GetNTAuthorityLetterByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Every column is copied through the property setters; a DBNull in any of them makes CType
    ''' throw, and the caller's Catch logs it and returns Nothing.
    ''' </summary>
    Private Sub Initialise_NTAuthorityLetter(ByRef pyNTAuthorityLetter As NTAuthorityLetter, ByVal pdtNTAuthorityLetter As DataRow)
        With pyNTAuthorityLetter
            .AuthorityLetterID = CType(pdtNTAuthorityLetter("AuthorityLetterID"), Long)
            .ProposalID = CType(pdtNTAuthorityLetter("ProposalID"), Long)
            .ArchitectID = CType(pdtNTAuthorityLetter("ArchitectID"), Long)
            .IsStampProper = CType(pdtNTAuthorityLetter("IsStampProper"), Byte)
            .AuthorityLetterDate = CType(pdtNTAuthorityLetter("LetterDate"), Date)
            .LetterGivenBy = CType(pdtNTAuthorityLetter("LetterGivenBy"), String)
            .AuthorityLetterRemarks = CType(pdtNTAuthorityLetter("LetterRemarks"), String)
        End With
    End Sub

    ''' <summary>
    ''' Rewrites every column, ProposalID included, of the row whose ID is mlAuthorityLetterID. The
    ''' result is UpdateData's value, or Nothing after a caught exception, and the ID is left as it
    ''' was either way.
    ''' </summary>
    Private Function UpdateNTAuthorityLetter()
        Dim sSql As New StringBuilder
        Dim bIsTransPending As Boolean

        Try
            sSql.Append("UPDATE NT_AuthorityLetter ")
            sSql.Append("SET ProposalID = ").Append(mlProposalID & ", ")
            sSql.Append("IsStampProper = ").Append(mbIsStampProper & ", ")
            sSql.Append("LetterGivenBy = ").Append(GetQuote(msLetterGivenBy, False) & ", ")
            sSql.Append("ArchitectID = ").Append(mlArchitectID & ", ")
            sSql.Append("LetterDate = ").Append(GetQuote(mdAuthorityLetterDate.ToString(Globalization.CultureInfo.InvariantCulture), False) & ", ")
            sSql.Append("LetterRemarks = ").Append(GetQuote(msAuthorityLetterRemarks, False))
            sSql.Append(" WHERE AuthorityLetterID  = ").Append(mlAuthorityLetterID)

            bIsTransPending = BeginTrans(TCDataSource)
            UpdateNTAuthorityLetter = UpdateData(sSql.ToString, TCDataSource)

            CommitTrans(bIsTransPending, TCDataSource)
        Catch ex As Exception
            ' Roll back the transaction if an exception occurs.
            RollBackTrans(bIsTransPending, TCDataSource)
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NTAuthorityLetter", "UpdateNTAuthorityLetter", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The branch rests on AuthorityLetterID alone: a positive ID updates, 0 or less inserts. The
    ''' result is the new ID from an insert or UpdateData's result from an update.
    ''' </summary>
    Public Function Save()
        If mlAuthorityLetterID > 0 Then
            Save = UpdateNTAuthorityLetter()
        Else
            Save = CreateNTAuthorityLetter()
        End If
    End Function

#End Region
End Class
