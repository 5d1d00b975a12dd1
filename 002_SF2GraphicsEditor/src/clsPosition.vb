Option Explicit On
Option Strict On

''' <summary>
''' A named pose made of sprites. Tiles are found by searching every sprite in list order.
''' </summary>
Public Class clsPosition
    ' Name of the position
    Protected cstrName As String

    ' List of sprites in position
    Protected clstSprites As List(Of clsSprite)

    ' Previous position of this position
    Protected cintPreviousPosition As Integer

    ''' <summary>
    ''' Creates a position for a character
    ''' </summary>
    ''' <param name="pstrName">Name of the position</param>
    ''' <param name="plstSprites">List of sprites in position</param>
    ''' <param name="pintPreviousPosition">Previous position of this position</param>
    Public Sub New(ByVal pstrName As String, ByVal plstSprites As List(Of clsSprite), Optional ByVal pintPreviousPosition As Integer = -1)
        Me.cstrName = pstrName
        ' The list is kept as passed, not copied, so later changes to the caller's list show here.
        ' If it is Nothing, every tile lookup throws.
        Me.clstSprites = plstSprites
        Me.cintPreviousPosition = pintPreviousPosition
    End Sub

    ''' <summary>
    ''' Name of the position
    ''' </summary>
    ''' <value>Name of the position</value>
    ''' <returns>Name of the position</returns>
    Public ReadOnly Property Name() As String
        Get
            Return Me.cstrName
        End Get
    End Property

    ''' <summary>
    ''' Tiles of the position
    ''' </summary>
    ''' <value>Tiles of the position</value>
    ''' <returns>Tiles of the position</returns>
    ''' <remarks>Returns nothing if no tile can be found</remarks>
    Default Public ReadOnly Property Item(ByVal pintX As Integer, ByVal pintY As Integer) As clsTile
        Get
            For Each objSprite As clsSprite In Me.clstSprites
                For Each objTile As clsTile In objSprite.Tiles
                    ' If two tiles share a location, the first one in sprite order is returned.
                    If objTile.Location.X = pintX And objTile.Location.Y = pintY Then Return objTile
                Next
            Next

            ' Tile not found
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Tiles of the position
    ''' </summary>
    ''' <value>Tiles of the position</value>
    ''' <returns>Tiles of the position</returns>
    ''' <remarks>Returns nothing if no tile can be found</remarks>
    Default Public ReadOnly Property Item(ByVal plngTileIndex As Long) As clsTile
        Get
            ' The index counts tiles across all sprites in list order. For example, with sprites
            ' of 3 and 2 tiles, index 4 is the second tile of the second sprite. A negative or too
            ' large index gives Nothing.
            Dim lngCount As Long = 0

            For Each objSprite As clsSprite In Me.clstSprites
                For Each objTile As clsTile In objSprite.Tiles
                    If lngCount = plngTileIndex Then Return objTile
                    lngCount += 1
                Next
            Next

            ' Tile not found
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Sprites of the position
    ''' </summary>
    ''' <value>Sprites of the position</value>
    ''' <returns>Sprites of the position</returns>
    Public ReadOnly Property Sprites() As List(Of clsSprite)
        Get
            Return Me.clstSprites
        End Get
    End Property

    ''' <summary>
    ''' Previous position of this position
    ''' </summary>
    ''' <value>Previous position of this position</value>
    ''' <returns>Previous position of this position</returns>
    ''' <remarks>If value is -1 then there is no previous position for this position</remarks>
    Public ReadOnly Property PreviousPosition() As Integer
        Get
            Return Me.cintPreviousPosition
        End Get
    End Property

    ''' <summary>
    ''' Sprite at a tile index
    ''' </summary>
    ''' <param name="plngTileIndex">Tile index</param>
    ''' <returns>Sprite holding the tile at the specified tile index</returns>
    Public Function GetSprite(ByVal plngTileIndex As Long) As clsSprite
        ' The argument is a tile index, counted as in Tiles, not a sprite index. With sprites of 3
        ' and 2 tiles, index 4 returns the second sprite. A sprite with no tiles is never
        ' returned.
        Dim lngCount As Long = 0

        For Each objSprite As clsSprite In Me.clstSprites
            For Each objTile As clsTile In objSprite.Tiles
                If lngCount = plngTileIndex Then Return objSprite
                lngCount += 1
            Next
        Next

        ' Tile not found
        Return Nothing
    End Function
End Class
