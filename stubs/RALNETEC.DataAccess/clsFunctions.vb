' A small replacement of the maker's data-access library RALNETEC.DataAccess, which can't be had, over SQLite.
Public Module clsFunctions

    ''' <summary>
    ''' Trims, doubles quotes and wraps the value in quotes, with a trailing % for the wildcard.
    ''' Nothing or blank gives ''.
    ''' </summary>
    Public Function GetQuote(ByVal psValue As String, Optional ByVal pbWildCard As Boolean = False) As String
        Dim sValue As String = Trim(psValue)
        If sValue = "" Then Return "''"
        Return "'" & Replace(sValue, "'", "''") & IIf(pbWildCard, "%", "") & "'"
    End Function

    ''' <summary>Writes one line to standard error.</summary>
    Public Sub ErrorLog(ByVal pdtDate As Date, ByVal psAssembly As String, ByVal psClassName As String, ByVal psMethod As String, ByVal psMessage As String)
        Console.Error.WriteLine(pdtDate.ToString("yyyy-MM-dd") & " " & psAssembly & " " & psClassName & "." & psMethod & ": " & psMessage)
    End Sub

End Module
