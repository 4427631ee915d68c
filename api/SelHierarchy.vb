Option Strict On
Option Explicit On

''' <summary>
''' A hierarchy of a characteristic, known by name and version.
''' </summary>
Public Class SelHierarchy
    Implements ISelHierarchy

#Region "Member fields"
    ''' <summary>
    ''' Name the hierarchy is known by; with mVersion it is set only by the constructor, since
    ''' neither property has a setter.
    ''' </summary>
    Private mTechName As String
    Private mVersion As String
#End Region

    ''' <summary>
    ''' Both values are stored as given with no check, so empty or Nothing passes straight through
    ''' to TechName and Version.
    ''' </summary>
    Public Sub New(ByVal iTechName As String, ByVal iVersion As String)
        mTechName = iTechName
        mVersion = iVersion
    End Sub

    Public ReadOnly Property TechName() As String Implements ISelHierarchy.TechName
        Get
            Return mTechName
        End Get
    End Property

    Public ReadOnly Property Version() As String Implements ISelHierarchy.Version
        Get
            Return mVersion
        End Get
    End Property

    Public Property DisplayText As String Implements ISelHierarchy.DisplayText

    ''' <summary>The date the hierarchy is valid to, internal (yyyyMMdd).</summary>
    Public Property DateTo As String Implements ISelHierarchy.DateTo
    ''' <summary>
    ''' Set apart from DateTo; nothing in this class derives one from the other or keeps them in
    ''' step.
    ''' </summary>
    Public Property DateToExt As String Implements ISelHierarchy.DateToExt
    Public Property TempHierValue As String Implements ISelHierarchy.TempHierValue
    Public Property UseKeyDate As Boolean Implements ISelHierarchy.UseKeyDate
    Public Property HierSID As String Implements ISelHierarchy.HierSID
    Public Property TextDate As String Implements ISelHierarchy.TextDate

End Class

''' <summary>
''' The hierarchies of a characteristic, zero-based.
''' </summary>
Public Class SelHierarchies
    Implements ISelHierarchies

    ''' <summary>
    ''' Entries keep the order they were added in, and duplicates are not rejected.
    ''' </summary>
    Private mHierarchies As New List(Of ISelHierarchy)

    Public ReadOnly Property Count() As Integer Implements ISelHierarchies.Count
        Get
            Return mHierarchies.Count
        End Get
    End Property

    ''' <summary>
    ''' The index is zero-based; a value below zero or at or past Count makes the underlying list
    ''' throw ArgumentOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As ISelHierarchy Implements ISelHierarchies.Item
        Get
            Return mHierarchies(iIndex)
        End Get
    End Property

    Public Sub Add(ByVal iHierarchy As ISelHierarchy)
        mHierarchies.Add(iHierarchy)
    End Sub

    ''' <summary>
    ''' Removes every entry, after which Count is 0 and any index fails.
    ''' </summary>
    Public Sub Clear()
        mHierarchies.Clear()
    End Sub

    ''' <summary>
    ''' Enumerates the live list in insertion order; calling Add or Clear during a For Each over it
    ''' makes the enumerator throw InvalidOperationException.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mHierarchies.GetEnumerator()
    End Function

End Class
