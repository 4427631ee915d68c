''' <summary>
''' Tests whose users' personal data (history, favourites, settings) goes to a temporary folder of
''' their own, removed afterwards.
''' </summary>
Public MustInherit Class PersonalDataTests
    Implements IDisposable

    Private ReadOnly mFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "SelectorTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly mOldFolder As String = SelRfcInterface.PersonalDataFolder

    Protected Sub New()
        SelRfcInterface.PersonalDataFolder = mFolder
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        SelRfcInterface.PersonalDataFolder = mOldFolder
        If IO.Directory.Exists(mFolder) Then IO.Directory.Delete(mFolder, True)
    End Sub

End Class
