Option Strict On
Option Explicit On

''' <summary>
''' The project's settings class, read through My.Settings. The project keeps no settings of its
''' own; its Default instance is the one My.Settings returns.
''' </summary>
<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
Partial Friend NotInheritable Class Settings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As Settings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New Settings()), Settings)

    Public Shared ReadOnly Property [Default]() As Settings
        Get
            Return defaultInstance
        End Get
    End Property
End Class
