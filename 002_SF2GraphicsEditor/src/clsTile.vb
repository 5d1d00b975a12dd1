Option Explicit On
Option Strict On

''' <summary>
''' One 8x8 tile of a sprite: where it is drawn, its 32 bytes and the address they come from.
''' </summary>
Public Class clsTile
    ' Location in the position
    Protected cpntLocation As Point

    ' Tile number and address of its 32 bytes
    Protected cintTileNumber As Integer
    Protected cintMemoryAddress As Integer

    ' Mirror flags
    Protected cbolMirrorHorizontal As Boolean
    Protected cbolMirrorVertical As Boolean

    ' 4 bits per pixel data of the tile
    Protected cabytData As Byte()

    ' Set once the tile has been edited
    Protected cbolChanged As Boolean

    ''' <summary>
    ''' Creates a tile
    ''' </summary>
    ''' <param name="ppntLocation">Location in the position</param>
    ''' <param name="pintTileNumber">Tile number</param>
    ''' <param name="pintMemoryAddress">Address of its 32 bytes</param>
    ''' <param name="pbolMirrorHorizontal">Mirrored horizontally</param>
    ''' <param name="pbolMirrorVertical">Mirrored vertically</param>
    Public Sub New(ByVal ppntLocation As Point, ByVal pintTileNumber As Integer, ByVal pintMemoryAddress As Integer, ByVal pbolMirrorHorizontal As Boolean, ByVal pbolMirrorVertical As Boolean)
        Me.cpntLocation = ppntLocation
        Me.cintTileNumber = pintTileNumber
        Me.cintMemoryAddress = pintMemoryAddress
        Me.cbolMirrorHorizontal = pbolMirrorHorizontal
        Me.cbolMirrorVertical = pbolMirrorVertical
    End Sub

    Public Property Location() As Point
        Get
            Return Me.cpntLocation
        End Get
        Set(ByVal value As Point)
            Me.cpntLocation = value
        End Set
    End Property

    Public ReadOnly Property TileNumber() As Integer
        Get
            Return Me.cintTileNumber
        End Get
    End Property

    Public ReadOnly Property MemoryAddress() As Integer
        Get
            Return Me.cintMemoryAddress
        End Get
    End Property

    Public Property MirrorHorizontal() As Boolean
        Get
            Return Me.cbolMirrorHorizontal
        End Get
        Set(ByVal value As Boolean)
            Me.cbolMirrorHorizontal = value
        End Set
    End Property

    Public Property MirrorVertical() As Boolean
        Get
            Return Me.cbolMirrorVertical
        End Get
        Set(ByVal value As Boolean)
            Me.cbolMirrorVertical = value
        End Set
    End Property

    ''' <summary>
    ''' The 32 bytes themselves, not a copy, so writing an element changes the tile
    ''' </summary>
    Public Property Data() As Byte()
        Get
            Return Me.cabytData
        End Get
        Set(ByVal value As Byte())
            Me.cabytData = value
        End Set
    End Property

    Public Property Changed() As Boolean
        Get
            Return Me.cbolChanged
        End Get
        Set(ByVal value As Boolean)
            Me.cbolChanged = value
        End Set
    End Property
End Class
