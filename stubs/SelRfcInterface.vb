' Stands in for the backend server the selector reads its data from (values, hierarchies,
' variables, history, favourites and settings). Only the type exists so far; its data and
' calls are filled in later.
Namespace com.sap.bi.et.selector.api

    Public Class SelRfcInterface
    End Class

End Namespace
