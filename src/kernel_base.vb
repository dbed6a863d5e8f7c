''' <summary>
''' Times each instance from construction and, when disposed, adds the elapsed milliseconds to
''' hash_times under the concrete subclass's type name, so all instances of one subclass add into
''' one total; subclasses supply calc.
''' </summary>
Friend MustInherit Class kernel_base
    Implements IDisposable
    Dim start_time As DateTime = Now
    Friend MustOverride Sub calc()
    Friend Function get_time() As TimeSpan
        Return Now - start_time
    End Function
#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overloads Sub Dispose(disposing As Boolean)
        ' The guard makes repeated Dispose calls add the elapsed time only once.
        If Not Me.disposedValue Then
            If disposing Then
                If hash_times.ContainsKey(Me.GetType().Name) Then
                    hash_times(Me.GetType().Name) += Me.get_time().TotalMilliseconds
                Else
                    hash_times.Add(Me.GetType().Name, Me.get_time().TotalMilliseconds)
                End If
            End If

        End If
        Me.disposedValue = True
    End Sub

    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
