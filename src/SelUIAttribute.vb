''' <summary>
''' Pairs an attribute type and a caption with an arbitrary tag object. All three are set by the
''' constructor and are read-only afterwards. ToString returns the caption, so list controls display
''' it.
''' </summary>
Friend Class SelUIAttribute

    Private pAttributeType As AttributeType
    Private pTag As Object
    Private pCaption As String

    Public Overrides Function ToString() As String
        Return pCaption
    End Function

    Public ReadOnly Property AttributeType() As AttributeType
        Get
            Return pAttributeType
        End Get
    End Property

    Public ReadOnly Property Tag() As Object
        Get
            Return pTag
        End Get
    End Property
    Public ReadOnly Property Caption() As String
        Get
            Return pCaption
        End Get
    End Property

    Public Sub New(ByVal iAttributeType As AttributeType, ByVal iCaption As String, ByVal iTag As Object)
        pAttributeType = iAttributeType
        pCaption = iCaption
        pTag = iTag
    End Sub

End Class
