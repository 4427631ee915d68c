Option Strict On
Option Explicit On

''' <summary>
''' Data read from the backend, shared by all value sources and kept until ClearCache.
''' </summary>
Public Class SELDataCache

    Private Shared ReadOnly psEntries As New Dictionary(Of String, Object)

    ''' <summary>Drops everything cached, so the next reads go to the backend again.</summary>
    Public Shared Sub ClearCache()
        SyncLock psEntries
            psEntries.Clear()
        End SyncLock
    End Sub

    ''' <summary>The data cached under iKey, or Nothing.</summary>
    Friend Shared Function GetEntry(ByVal iKey As String) As Object
        Dim lEntry As Object = Nothing
        SyncLock psEntries
            psEntries.TryGetValue(iKey, lEntry)
        End SyncLock
        Return lEntry
    End Function

    Friend Shared Sub SetEntry(ByVal iKey As String, ByVal iEntry As Object)
        SyncLock psEntries
            psEntries(iKey) = iEntry
        End SyncLock
    End Sub

End Class
