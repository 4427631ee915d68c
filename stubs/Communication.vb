Option Explicit On
Option Strict On

' Stand-in for the host program's server communication assembly com.sap.bi.et.Communication:
' CommunicationFactory (the connection to the server, which here exists only when the host sets
' one, and then answers from the settings the host gave it) and BExTextPool (texts by message
' class and number, which here are the default texts with their placeholders filled in).

Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace com.sap.bi.et.Communication

    ''' <summary>
    ''' The host's connection to its server.
    ''' </summary>
    Public NotInheritable Class CommunicationFactory

        Private Shared mSAPConnection As ServerConnection

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The connection the host has set, or Nothing while it has set none.
        ''' </summary>
        Public Shared Property SAPConnection() As ServerConnection
            Get
                Return mSAPConnection
            End Get
            Set(ByVal value As ServerConnection)
                mSAPConnection = value
            End Set
        End Property

        Public Shared ReadOnly Property Connected() As Boolean
            Get
                Return mSAPConnection IsNot Nothing
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A connection's user settings as the host gives them: the date mask (a .NET date pattern
    ''' such as dd.MM.yyyy) and the custom properties by name.
    ''' </summary>
    Public Class ServerConnection

        Private ReadOnly mDateMask As String
        Private ReadOnly mCustomProperties As New Dictionary(Of String, String)(StringComparer.Ordinal)

        Public Sub New(ByVal pDateMask As String, ByVal pCustomProperties As IDictionary(Of String, String))
            MyBase.New()
            mDateMask = pDateMask
            If pCustomProperties IsNot Nothing Then
                For Each lProperty As KeyValuePair(Of String, String) In pCustomProperties
                    mCustomProperties(lProperty.Key) = lProperty.Value
                Next
            End If
        End Sub

        Public ReadOnly Property DateMask() As String
            Get
                Return mDateMask
            End Get
        End Property

        ''' <summary>
        ''' The custom property's value, or Nothing when the host gave none of that name.
        ''' </summary>
        Public Function CustomPropertyGet(ByVal pName As String) As String
            Dim lValue As String = Nothing
            If pName IsNot Nothing AndAlso mCustomProperties.TryGetValue(pName, lValue) Then
                Return lValue
            End If
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' Texts of the server's text pool.
    ''' </summary>
    Public NotInheritable Class BExTextPool

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The text of message pNumber in class pClass: here always pDefaultText, with &amp;1,
        ''' &amp;2 ... replaced by the arguments in order. Placeholders without an argument stay.
        ''' </summary>
        Public Shared Function BWTextReport(ByVal pClass As String, ByVal pNumber As String, ByVal pDefaultText As String, ByVal ParamArray pArguments() As String) As String
            If pDefaultText Is Nothing OrElse pArguments Is Nothing Then Return pDefaultText
            ' One pass, so that an argument holding "&2" is not filled in again.
            Return Regex.Replace(pDefaultText, "&(\d+)", _
                Function(pMatch As Match) As String
                    Dim lNumber As Integer = Integer.Parse(pMatch.Groups(1).Value, CultureInfo.InvariantCulture)
                    If lNumber < 1 OrElse lNumber > pArguments.Length Then Return pMatch.Value
                    Return If(pArguments(lNumber - 1), String.Empty)
                End Function)
        End Function

    End Class

End Namespace
