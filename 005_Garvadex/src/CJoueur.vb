Imports System.Data.SqlClient

''' <summary>
''' Holds one player's display data as plain string properties, with no database access. The Race
''' and Page getters treat "0" or "00" (after trimming) as no value and return an empty string; any
''' other value comes back untrimmed. Because those getters call Trim on fields that start as
''' Nothing, reading them before a value is assigned throws NullReferenceException.
''' </summary>
Public Class CJoueur

#Region "DECLARATIONS ET PROPRIÉTÉS"

    Private xUID As String
    Private xNom As String
    Private xRace As String
    Private xPage As String
    Private xRegion As String

    Public Property UID() As String
        Get
            Return xUID
        End Get
        Set(ByVal Value As String)
            xUID = Value
        End Set
    End Property

    Public Property Nom() As String
        Get
            Return xNom
        End Get
        Set(ByVal Value As String)
            xNom = Value
        End Set
    End Property

    Public Property Race() As String
        Get
            If xRace.Trim = "0" = True Or _
                xRace.Trim = "00" = True _
            Then
                Return ""
            Else
                Return xRace
            End If
        End Get
        Set(ByVal Value As String)
            xRace = Value
        End Set
    End Property

    Public Property Page() As String
        Get
            If xPage.Trim = "0" = True Or _
                xPage.Trim = "00" = True _
            Then
                Return ""
            Else
                Return xPage
            End If
        End Get
        Set(ByVal Value As String)
            xPage = Value
        End Set
    End Property

    Public Property Region() As String
        Get
            Return xRegion
        End Get
        Set(ByVal Value As String)
            xRegion = Value
        End Set
    End Property

#End Region

End Class
