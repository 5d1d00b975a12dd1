Option Explicit On
Option Strict On

''' <summary>
''' A sprite of a position: its record and its one or four tiles. The mirror flags are bits of the
''' record's attribute byte.
''' </summary>
Public Class clsSprite
    ' Record of the sprite
    Protected cobjSpriteData As clsSpriteData

    ' Address of its first tile
    Protected cintMemoryAddress As Integer

    ' Tiles of the sprite
    Protected clstTiles As List(Of clsTile)

    ''' <summary>
    ''' Creates a sprite
    ''' </summary>
    ''' <param name="pobjSpriteData">Record of the sprite</param>
    ''' <param name="pintMemoryAddress">Address of its first tile</param>
    ''' <param name="plstTiles">Tiles of the sprite</param>
    Public Sub New(ByVal pobjSpriteData As clsSpriteData, ByVal pintMemoryAddress As Integer, ByVal plstTiles As List(Of clsTile))
        Me.cobjSpriteData = pobjSpriteData
        Me.cintMemoryAddress = pintMemoryAddress
        Me.clstTiles = plstTiles
    End Sub

    Public ReadOnly Property SpriteData() As clsSpriteData
        Get
            Return Me.cobjSpriteData
        End Get
    End Property

    Public ReadOnly Property Tiles() As List(Of clsTile)
        Get
            Return Me.clstTiles
        End Get
    End Property

    ''' <summary>
    ''' Bit 64 of the attribute byte
    ''' </summary>
    Public Property MirrorHorizontal() As Boolean
        Get
            Return (Me.cobjSpriteData.Attribute And 64) = 64
        End Get
        Set(ByVal value As Boolean)
            Me.cobjSpriteData.Attribute = CByte(IIf(value, Me.cobjSpriteData.Attribute Or 64, Me.cobjSpriteData.Attribute And Not 64))
        End Set
    End Property

    ''' <summary>
    ''' Bit 128 of the attribute byte
    ''' </summary>
    Public Property MirrorVertical() As Boolean
        Get
            Return (Me.cobjSpriteData.Attribute And 128) = 128
        End Get
        Set(ByVal value As Boolean)
            Me.cobjSpriteData.Attribute = CByte(IIf(value, Me.cobjSpriteData.Attribute Or 128, Me.cobjSpriteData.Attribute And Not 128))
        End Set
    End Property
End Class
