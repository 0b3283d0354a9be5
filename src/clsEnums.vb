''' <summary>
''' Groups enumerations for calls and enquiries, each built from 0 and powers of two, with shared
''' helpers that build SQL fragments. GetQuote escapes and wraps literals, and
''' GetDateRangeFilteration and GetQuoteForIn both rely on it.
''' </summary>
Public Class clsEnums

    Public Enum Call_Grades
        NONE = 0
        HOT = 1
        WARM = 2
        COLD = 4
    End Enum


    Public Enum Call_Status
        NONE = 0
        PENDING = 1
        CLOSED = 2
    End Enum

    Public Enum Enquiry_Status
        NONE = 0
        HOT = 1
        WARM = 2
        COLD = 4
        CONVERTED = 8
    End Enum

    Public Enum Enquiry_Mode
        NONE = 0
        TELEENQUIRY = 1
        INVITATION = 2
        WALK_IN = 4
        OTHER = 8
    End Enum


    Public Enum Dasboard_EmpFilter
        ALL = 0
        MY = 1
        OTHERS = 2

    End Enum

    Public Enum Call_Mediums
        NONE = 0
        PHONE = 1
        IN_PERSON = 2
        FAX = 4
        COURIER = 8
        EMAIL = 16
        OTHER = 32
    End Enum


    Public Enum Call_Stages
        NONE = 0
        TELEENQUIRY = 1
        RECALL = 2
        WALK_IN = 4
        REVISIT = 8
        BOOKING = 16
        OTHER = 32
    End Enum

    ''' <summary>
    ''' Example: ("Name,Date", False) gives " Order By Name DESC , Date DESC ". Blank input leaves
    ''' the result unassigned, and a Nothing input throws on Trim and is swallowed, so both return
    ''' Nothing.
    ''' </summary>
    Public Function MkSortClause(ByVal psSortCols As String, Optional ByVal pbAscending As Boolean = True) As String

        Dim sSortClause As String
        Try
            If psSortCols.Trim <> "" Then
                Dim sAscDesc As String = ""
                sAscDesc = IIf(pbAscending = True, " ASC ", " DESC ")
                sSortClause = Replace(psSortCols, ",", sAscDesc & ", ") & sAscDesc
                MkSortClause = " Order By " & sSortClause
            End If

        Catch ex As Exception

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Given dates are formatted yyyy-MM-dd, so the text does not depend on culture, and GetQuote's
    ''' Trim drops the leading space of the start sentinel. The trailing vbNewLine lets another
    ''' clause follow.
    ''' </summary>
    Public Shared Function GetDateRangeFilteration(ByVal pdtStartDate As Date, ByVal pdtEndDate As Date, ByVal psDatabaseFieldName As String, Optional ByVal psOperator As String = " AND ", Optional ByVal psRangeOperator As String = " BETWEEN ") As String
        Dim sSql As String = ""
        Dim dtNoDate As Date = #1/1/1900#
        ' dtNoDate is the 1900 sentinel. A filter is emitted only when either date differs from
        ' 1/1/1900. It starts with psOperator so it can follow an existing condition. An unset
        ' start becomes 1900-1-1 and an unset end the unquoted Date(GetDate()) expression.
        If pdtStartDate <> dtNoDate Or pdtEndDate <> dtNoDate Then
            sSql = sSql & " " & psOperator & psDatabaseFieldName & " " & psRangeOperator & " " & GetQuote(IIf(pdtStartDate = dtNoDate, " 1900-1-1", pdtStartDate.ToString("yyyy-MM-dd"))) & " AND " & IIf(pdtEndDate = dtNoDate, " Date(GetDate()) ", GetQuote(pdtEndDate.ToString("yyyy-MM-dd"))) & vbNewLine
        End If
        Return sSql
    End Function

    ''' <summary>
    ''' Example: " it's " becomes 'it''s', and "ab" with the wildcard becomes 'ab%'. All-space input
    ''' gives ''. A Nothing input throws on Trim, is swallowed, and returns Nothing.
    ''' </summary>
    Public Shared Function GetQuote(ByVal psInputString As String, Optional ByVal pbIncludeWildCard As Boolean = False) As String

        Dim sbTempString As New System.Text.StringBuilder, sTempInputString As String

        Try

            sTempInputString = psInputString

            sTempInputString = sTempInputString.Trim

            If sTempInputString.Length > 0 Then
                sbTempString.Append("'").Append(Replace(sTempInputString, "'", "''")).Append(IIf(pbIncludeWildCard = True, "%", "")).Append("'")
            Else
                sbTempString.Append("''")
            End If

            GetQuote = sbTempString.ToString
        Catch excep As Exception

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Example: "a, b,c" is quoted to 'a, b,c', tightened to 'a,b,c', then split into 'a', 'b',
    ''' 'c'. Blank input comes back unchanged.
    ''' </summary>
    Public Shared Function GetQuoteForIn(ByVal psVal As String)
        If Trim(psVal) <> "" Then
            psVal = GetQuote(psVal)
            psVal = Replace(psVal, ", ", ",")
            psVal = Replace(psVal, ",", "', '")
        End If
        Return psVal
    End Function

End Class
