' Shares the TCDataSource name used by the form classes, plus helpers for quoted comma lists and
' per-table counters. GetNextID keeps one counter row per table name in ClassIdentity on
' DataSource and starts it at 1.
Imports System
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Module mdlFunctions

    Public Const TCDataSource As String = "TCDataSource"

    ''' <summary>
    ''' Items are neither escaped nor trimmed one by one: "a, b" gives 'a',' b'.
    ''' </summary>
    Public Function GetComma(ByVal psInputString As String) As String
        Dim sString As String
        psInputString = Trim(psInputString)
        sString = "'" & Replace(psInputString, ",", "','") & "'"
        Return sString
    End Function

    ''' <summary>
    ''' A new counter row gets a ClsId one below the current minimum, or -1 when the table is empty,
    ''' and the function returns 1. An exception inside Try is logged and the function returns 0.
    ''' </summary>
    Public Function GetNextID(ByVal psTableName As String, Optional ByVal psFieldName As String = "") As Long

        Dim lNextId As Long
        Dim sSql As String = "SELECT Id FROM ClassIdentity" & " WHERE " & _
            "TableName = " & RALNETEC.DataAccess.clsFunctions.GetQuote(psTableName, False)

        Dim dt As DataTable = GetData(sSql, "", Nothing, "DataSource").Tables(0)
        Try
            If dt.Rows.Count = 0 Then
                lNextId = 1

                sSql = "DECLARE @aiMinCnt INT " & vbCrLf & _
                " SET @aiMinCnt = (SELECT ISNULL(MIN(ClsId), 0) FROM ClassIdentity) " & vbCrLf & _
                " SET @aiMinCnt = @aiMinCnt - 1 " & vbCrLf & _
                " INSERT INTO ClassIdentity(ClsId, TableName, Id) VALUES(@aiMinCnt, " & _
                RALNETEC.DataAccess.clsFunctions.GetQuote(psTableName, False) & ", " & lNextId & ")"

                AddData(sSql, "ClassIdentity", "DataSource")
            Else
                ' A stored Id of 41 is raised to 42 where it is stored, and 42 is read back, so a
                ' second caller's update waits for the first caller's transaction and gets 43.
                sSql = "UPDATE ClassIdentity SET Id = Id + 1 WHERE " & _
                        "TableName = " & RALNETEC.DataAccess.clsFunctions.GetQuote(psTableName, False)
                UpdateData(sSql, "DataSource")
                lNextId = GetData("SELECT Id FROM ClassIdentity WHERE TableName = @TableName", "", New Dictionary(Of String, Object) From {{"@TableName", psTableName}}, "DataSource").Tables(0).Rows(0)(0)

            End If
            GetNextID = lNextId
        Catch excep As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "GetNextId", excep.Message)
        Finally
            dt = Nothing
        End Try

    End Function


End Module
