' Chiude da un altro thread le finestre modali (MsgBox) che il codice apre durante un test,
' e conta quante ne ha chiuse.
Friend Class cls_ChiudiMessaggi
    Implements IDisposable

    Private tmrChiudi As Threading.Timer
    Public iChiusi As Integer

    Public Sub New()
        tmrChiudi = New Threading.Timer(AddressOf Chiudi, Nothing, 300, 300)
    End Sub

    Private Sub Chiudi(stato As Object)
        Try
            For Each frm As Form In Application.OpenForms.Cast(Of Form).ToArray()
                ' conta prima di chiudere: il test legge iChiusi appena la finestra si chiude
                Threading.Interlocked.Increment(iChiusi)
                frm.BeginInvoke(New MethodInvoker(AddressOf frm.Close))
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tmrChiudi.Dispose()
    End Sub
End Class
