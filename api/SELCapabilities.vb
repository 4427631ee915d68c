Option Strict On
Option Explicit On

''' <summary>
''' Features of this selector API that the dialogs may offer.
''' </summary>
Public Class SELCapabilities

    ''' <summary>
    ''' True: the API validates pasted and uploaded text (ValidateInputString), so cut, copy and
    ''' paste of selections are offered.
    ''' </summary>
    Public Shared ReadOnly Property isEHP1() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
