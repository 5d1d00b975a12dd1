Option Explicit On
Option Strict On

''' <summary>
''' One 4-byte sprite record of a position: X, Y, tile and attribute, with the record's address in
''' the image so that edits can be written back to it.
''' </summary>
Public Class clsSpriteData
    ' Address of the record's first byte
    Protected cintMemoryAddress As Integer

    ' Location as read by ReadCharacterSpriteData
    Protected cintX As Integer
    Protected cintY As Integer

    ' First tile number and attribute byte
    Protected cbytTile As Byte
    Protected cbytAttribute As Byte

    ' Middle of the whole position's extent
    Protected cpntCenter As Point

    ''' <summary>
    ''' Creates the data of a sprite
    ''' </summary>
    ''' <param name="pintMemoryAddress">Address of the record</param>
    ''' <param name="pintX">X of the sprite</param>
    ''' <param name="pintY">Y of the sprite</param>
    ''' <param name="pbytTile">First tile number</param>
    ''' <param name="pbytAttribute">Attribute byte</param>
    ''' <param name="ppntExtent">Width and height of the whole position</param>
    Public Sub New(ByVal pintMemoryAddress As Integer, ByVal pintX As Integer, ByVal pintY As Integer, ByVal pbytTile As Byte, ByVal pbytAttribute As Byte, ByVal ppntExtent As Point)
        Me.cintMemoryAddress = pintMemoryAddress
        Me.cintX = pintX
        Me.cintY = pintY
        Me.cbytTile = pbytTile
        Me.cbytAttribute = pbytAttribute
        Me.cpntCenter = New Point(ppntExtent.X \ 2, ppntExtent.Y \ 2)
    End Sub

    Public ReadOnly Property MemoryAddress() As Integer
        Get
            Return Me.cintMemoryAddress
        End Get
    End Property

    Public ReadOnly Property X() As Integer
        Get
            Return Me.cintX
        End Get
    End Property

    Public ReadOnly Property Y() As Integer
        Get
            Return Me.cintY
        End Get
    End Property

    Public ReadOnly Property Tile() As Byte
        Get
            Return Me.cbytTile
        End Get
    End Property

    ''' <summary>
    ''' Attribute byte: bit 0 marks a 16x16 sprite, bit 64 horizontal and bit 128 vertical mirroring
    ''' </summary>
    Public Property Attribute() As Byte
        Get
            Return Me.cbytAttribute
        End Get
        Set(ByVal value As Byte)
            Me.cbytAttribute = value
        End Set
    End Property

    ''' <summary>
    ''' Middle of the position's extent, which the sprite sheets put at the middle of each cell
    ''' </summary>
    Public ReadOnly Property Center() As Point
        Get
            Return Me.cpntCenter
        End Get
    End Property
End Class
