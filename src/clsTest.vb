Imports RALNETEC.DataAccess.clsDataAccessFunctions

Public Class clsTest
    Implements IDisposable
    Private mlAmount As Long
    Dim dtTest As New DataTable

    ''' <summary>
    ''' Loads the whole table into dtTest and budget 2's amount into mlAmount. The function returns no
    ''' value.
    ''' </summary>
    Public Function getDataFromTable()

        dtTest = GetData("Select * from CALRERA_ChallanBudgetDetails", "", Nothing, "DataSource").Tables(0)

        mlAmount = CType(GetValue("select amount from CALRERA_ChallanBudgetDetails where budgetid = 2", "DataSource"), Long)


    End Function

    Sub Dispose() Implements System.IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub
End Class
