Option Strict On
Option Explicit On

''' <summary>
''' A selector: the host hands it a context, shows it and reads the chosen values back.
''' </summary>
Public Interface ISelSelector

    ''' <summary>Raised when the selector needs a (new) context from its host.</summary>
    Delegate Sub ContextNeededEventHandler(ByVal iSender As Object)
    ''' <summary>Raised when the chosen values change.</summary>
    Delegate Sub SelectionChangedEventHandler(ByVal iSender As Object)

    Event ContextNeeded As ContextNeededEventHandler
    Event SelectionChanged As SelectionChangedEventHandler

    Property SelectorContext() As ISelContext
    Property Selections() As ISelFullSelectedValues
    Property IsEditable() As Boolean

    ''' <summary>Shows the selector; True when the user confirmed a selection.</summary>
    Function ShowSelector() As Boolean

End Interface
