''' <summary>
''' Bundles a set of hierarchies with a flag for variable selection, both supplied at construction,
''' exposes the hierarchies read-only, and compares contexts by instance.
''' </summary>
Friend Class SelUIHierarchySelectorContext

#Region "private Attributes"
    Private mHierarchies As SelUIHierarchies
    Private mAllowVariableSelection As Boolean
#End Region

#Region "constructors"
    ''' <summary>
    ''' Neither value can change after construction, because the class has no setter or other method
    ''' that assigns the fields.
    ''' </summary>
    Public Sub New(ByVal pHierarchies As SelUIHierarchies, ByVal pAllowVariableSelection As Boolean)
        MyBase.New()
        mHierarchies = pHierarchies
        mAllowVariableSelection = pAllowVariableSelection
    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property Hierarchies() As SelUIHierarchies
        Get
            Hierarchies = mHierarchies
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Reference identity: two contexts over the same hierarchies and flag are still not equal.
    ''' </summary>
    Public Function IsEqual(ByVal pOther As SelUIHierarchySelectorContext) As Boolean
        IsEqual = (pOther Is Me)
    End Function
#End Region

End Class
