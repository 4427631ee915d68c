''' <summary>
''' Forms of the library that read their icon from their own resources.
''' </summary>
Public Class BuildTests

    <Fact>
    Public Sub FormResourcesHoldTheIcon()
        Dim lResources As New System.ComponentModel.ComponentResourceManager(GetType(SelUIFormSaveSelection))
        Assert.IsType(Of System.Drawing.Icon)(lResources.GetObject("$this.Icon"))
    End Sub

End Class
