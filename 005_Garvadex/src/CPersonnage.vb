''' <summary>
''' Pairs a character name with a race and gives that race's display name. The RaceID members have
''' fixed numbers 0 to 9. RaceString maps each of 1 to 9 to its text, giving Elevorne its accented
''' spelling. It returns an empty string both for None and for any number without a member, such as
''' a value 12 cast to RaceID.
''' </summary>
Public Class CPersonnage
    Public Personnage As String
    Public Enum RaceID
        None = 0
        Landolor = 1
        Elevorne = 2
        Naturilia = 3
        Histrion = 4
        Makadok = 5
        Orchilion = 6
        Spanius = 7
        Indarion = 8
        Noctarius = 9
    End Enum

    Private xRaceID As RaceID
    Public Property Race() As RaceID
        Get
            Return xRaceID
        End Get
        Set(ByVal value As RaceID)
            xRaceID = value
        End Set
    End Property

    Public ReadOnly Property RaceString() As String
        Get
            Select Case xRaceID
                Case RaceID.None
                    Return ""

                Case RaceID.Elevorne
                    Return "Élévorne"

                Case RaceID.Histrion
                    Return "Histrion"

                Case RaceID.Indarion
                    Return "Indarion"

                Case RaceID.Landolor
                    Return "Landolor"

                Case RaceID.Makadok
                    Return "Makadok"

                Case RaceID.Naturilia
                    Return "Naturilia"

                Case RaceID.Noctarius
                    Return "Noctarius"

                Case RaceID.Orchilion
                    Return "Orchilion"

                Case RaceID.Spanius
                    Return "Spanius"
            End Select

            Return ""
        End Get
    End Property
End Class
