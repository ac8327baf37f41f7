''' <summary>
''' Holds pages, each a named list of Warrant objects, and records which page and which warrant are
''' currently active. The flash handler reads ActivePage.Warrants to decide whether a warrant's cell
''' is still on screen.
''' </summary>
Public Class ListOfWarrant
    Private _Name As String
    Private _Warrants As New List(Of Warrant)

    Public Property Warrants() As List(Of Warrant)
        Get
            Return _Warrants
        End Get
        Set(ByVal value As List(Of Warrant))
            _Warrants = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
End Class

Public Class PagesCollection
    Private _ListOfWarrants As New List(Of ListOfWarrant)

    ''' <summary>
    ''' Nothing here checks that the active page is one of ListOfWarrants, and it stays Nothing
    ''' until assigned, so callers must set it before anything reads its Warrants.
    ''' </summary>
    Private _ActivePage As ListOfWarrant
    Private _ActiveWarrant As Warrant

    Public Property ActiveWarrant() As Warrant
        Get
            Return _ActiveWarrant
        End Get
        Set(ByVal value As Warrant)
            _ActiveWarrant = value
        End Set
    End Property

    Public Property ActivePage() As ListOfWarrant
        Get
            Return _ActivePage
        End Get
        Set(ByVal value As ListOfWarrant)
            _ActivePage = value
        End Set
    End Property

    Public Property ListOfWarrants() As List(Of ListOfWarrant)
        Get
            Return _ListOfWarrants
        End Get
        Set(ByVal value As List(Of ListOfWarrant))
            _ListOfWarrants = value
        End Set
    End Property
End Class
