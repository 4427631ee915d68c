Option Strict On
Option Explicit On

''' <summary>
''' Builds contexts: a new info object of the given name whose values come from the backend
''' (SelGetMetaData over SelRfcInterface).
''' </summary>
Public Class SELContextFactory

    Private Shared psContextQDIsFilterArea As Boolean

    ''' <summary>A fresh context for the characteristic iInfoObjectName.</summary>
    ''' <param name="iCaller">Who asks; every caller gets the same kind of context.</param>
    Public Shared Function GetDefaultContext(ByVal iCaller As SELTCaller, ByVal iInfoObjectName As String) As ISelContext
        Return New SelContext(New SelInfoObject(iInfoObjectName), New SelGetMetaData(New SelRfcInterface))
    End Function

    ''' <summary>
    ''' A fresh context whose characteristic is selected in the given hierarchy: the hierarchy
    ''' becomes its ActiveHierarchy, to be matched against the loaded hierarchies.
    ''' </summary>
    ''' <param name="iHierarchyDate">Valid-to date of the hierarchy as yyyy-MM-dd; empty for none.</param>
    Public Shared Function GetDefaultContext(ByVal iCaller As SELTCaller, ByVal iInfoObjectName As String, ByVal iInfoProviderName As String, ByVal iHierarchyName As String, ByVal iHierarchyVersion As String, ByVal iHierarchyDate As String) As ISelContext
        Dim lContext As ISelContext = GetDefaultContext(iCaller, iInfoObjectName)
        Dim lHierarchy As New SelHierarchy(iHierarchyName, iHierarchyVersion)

        If iHierarchyDate IsNot Nothing AndAlso iHierarchyDate <> "" Then
            lHierarchy.DateTo = SELConvert.ToDateFormat(iHierarchyDate, "yyyyMMdd")
        End If
        lContext.SelectionObject.InfoProviderName = iInfoProviderName
        lContext.SelectionObject.ActiveHierarchy = lHierarchy
        Return lContext
    End Function

    ''' <summary>
    ''' True while the host edits the filter area of a query; new variables are then created for
    ''' that area.
    ''' </summary>
    Public Shared Property ContextQDIsFilterArea() As Boolean
        Get
            Return psContextQDIsFilterArea
        End Get
        Set(ByVal iValue As Boolean)
            psContextQDIsFilterArea = iValue
        End Set
    End Property

End Class
