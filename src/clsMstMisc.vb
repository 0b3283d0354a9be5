''' <summary>
''' Stateless disposable class; Dispose only suppresses finalization.
''' </summary>
Public Class clsMstMisc
    Implements IDisposable


    Sub Dispose() Implements System.IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub
End Class
