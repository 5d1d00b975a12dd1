' Holds one character's data: its name, its positions, three palettes each paired with an integer
' address, and two header addresses. Every property reads or writes its backing field directly
' with no checks, so callers fill the object in after creating it.
Option Explicit On
Option Strict On

Public Class clsCharacter
    Protected cstrName As String

    ''' <summary>
    ''' No constructor sets anything, so this list and the three palette lists stay Nothing until a
    ''' caller assigns them. Code that reads Positions or a palette must assign it first.
    ''' </summary>
    Protected clstPositions As List(Of clsPosition)

    ''' <summary>
    ''' Each palette address is kept apart from its color list, so setting one never updates the
    ''' other.
    ''' </summary>
    Protected cintPaletteAAddress As Integer
    Protected cintPaletteBAddress As Integer
    Protected cintPaletteCAddress As Integer
    Protected clstclrPaletteA As List(Of Color)
    Protected clstclrPaletteB As List(Of Color)
    Protected clstclrPaletteC As List(Of Color)

    ''' <summary>
    ''' Both header addresses stay 0 until a caller sets them.
    ''' </summary>
    Protected cintOAMHeaderAddress As Integer
    Protected cintGraphicsHeaderAddress As Integer

    Public Property CharacterName() As String
        Get
            Return Me.cstrName
        End Get
        Set(ByVal value As String)
            Me.cstrName = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored list itself, so adding or removing positions through it
    ''' changes this character.
    ''' </summary>
    Public Property Positions() As List(Of clsPosition)
        Get
            Return Me.clstPositions
        End Get
        Set(ByVal value As List(Of clsPosition))
            Me.clstPositions = value
        End Set
    End Property

    Public Property PaletteAAddress() As Integer
        Get
            Return Me.cintPaletteAAddress
        End Get
        Set(ByVal value As Integer)
            Me.cintPaletteAAddress = value
        End Set
    End Property
    ''' <summary>
    ''' Lists returned by the palette getters are the stored ones too, so editing their colors
    ''' changes this character's palette.
    ''' </summary>
    Public Property PaletteA() As List(Of Color)
        Get
            Return Me.clstclrPaletteA
        End Get
        Set(ByVal value As List(Of Color))
            Me.clstclrPaletteA = value
        End Set
    End Property
    Public Property PaletteBAddress() As Integer
        Get
            Return Me.cintPaletteBAddress
        End Get
        Set(ByVal value As Integer)
            Me.cintPaletteBAddress = value
        End Set
    End Property
    Public Property PaletteB() As List(Of Color)
        Get
            Return Me.clstclrPaletteB
        End Get
        Set(ByVal value As List(Of Color))
            Me.clstclrPaletteB = value
        End Set
    End Property
    Public Property PaletteCAddress() As Integer
        Get
            Return Me.cintPaletteCAddress
        End Get
        Set(ByVal value As Integer)
            Me.cintPaletteCAddress = value
        End Set
    End Property
    Public Property PaletteC() As List(Of Color)
        Get
            Return Me.clstclrPaletteC
        End Get
        Set(ByVal value As List(Of Color))
            Me.clstclrPaletteC = value
        End Set
    End Property

    Public Property OAMHeaderAddress() As Integer
        Get
            Return Me.cintOAMHeaderAddress
        End Get
        Set(ByVal value As Integer)
            Me.cintOAMHeaderAddress = value
        End Set
    End Property

    Public Property GraphicsHeaderAddress() As Integer
        Get
            Return Me.cintGraphicsHeaderAddress
        End Get
        Set(ByVal value As Integer)
            Me.cintGraphicsHeaderAddress = value
        End Set
    End Property
End Class
