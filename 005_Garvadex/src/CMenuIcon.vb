' Describes menu icons and groups them. A CMenuIcon holds an id, a required level, a target, an
' image path and a title with no checks. CMenuIconGroup keeps these in an array that starts empty
' and grows by one for each AddIcon.
Option Strict On
Option Explicit On
Imports System


Public Class CMenuIcon

    Private xciconid As Integer
    Public Property cIconID() As Integer
        Get
            Return xciconid
        End Get
        Set(ByVal value As Integer)
            xciconid = value
        End Set
    End Property

    Private xnrqplevel As Integer
    Public Property nRqPlevel() As Integer
        Get
            Return xnrqplevel
        End Get
        Set(ByVal value As Integer)
            xnrqplevel = value
        End Set
    End Property

    Private xctarget As String
    Public Property cTarget() As String
        Get
            Return xctarget
        End Get
        Set(ByVal value As String)
            xctarget = value
        End Set
    End Property

    Private xciconpath As String
    Public Property cIconPath() As String
        Get
            Return xciconpath
        End Get
        Set(ByVal value As String)
            xciconpath = value
        End Set
    End Property

    Private xctitle As String
    Public Property cTitle() As String
        Get
            Return xctitle
        End Get
        Set(ByVal value As String)
            xctitle = value
        End Set
    End Property

End Class

Public Class CMenuIconGroup
    ''' <summary>
    ''' Public and never Nothing after construction: an empty group has Length 0 and UBound -1.
    ''' </summary>
    Public CMenuIcons() As CMenuIcon

    Sub New()
        ReDim CMenuIcons(-1)

    End Sub

    Public Sub AddIcon(ByVal c As CMenuIcon)
        ' On the first add, UBound of the empty array is -1, so the array grows to one element.
        ' Duplicates and Nothing are accepted as given.
        ReDim Preserve CMenuIcons(UBound(CMenuIcons) + 1)
        CMenuIcons(UBound(CMenuIcons)) = c

    End Sub

End Class
