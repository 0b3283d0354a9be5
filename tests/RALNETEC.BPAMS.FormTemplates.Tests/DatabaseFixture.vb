Imports System.Configuration
Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Creates the tests' SQLite database afresh from the library's Schema.sql, once a run.
''' </summary>
Public Class DatabaseFixture
    Public Sub New()
        File.Delete(Split(ConfigurationManager.AppSettings("DataSource"), "=")(1))
        RALNETEC.DataAccess.UpdateData(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schema.sql")))
    End Sub
End Class

<CollectionDefinition("Database")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of DatabaseFixture)
End Class

''' <summary>After each test, fails when a save left a transaction open on TCDataSource, and ends it.</summary>
Public MustInherit Class TCTransactionCheck
    Implements IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim bBegan As Boolean = RALNETEC.DataAccess.BeginTrans("TCDataSource")
        RALNETEC.DataAccess.RollBackTrans(True, "TCDataSource")
        Assert.True(bBegan, "A transaction was left open on TCDataSource.")
    End Sub
End Class

Public Module Cultures
    ''' <summary>Runs poAction under a copy of the invariant culture that poChange has altered.</summary>
    Public Sub UnderCulture(ByVal poChange As Action(Of Globalization.CultureInfo), ByVal poAction As Action)
        Dim oCulture As Globalization.CultureInfo = CType(Globalization.CultureInfo.InvariantCulture.Clone(), Globalization.CultureInfo)
        poChange(oCulture)
        Dim oOld As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = oCulture
        Try
            poAction()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oOld
        End Try
    End Sub
End Module
