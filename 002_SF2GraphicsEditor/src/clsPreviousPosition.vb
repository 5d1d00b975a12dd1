Option Explicit On
Option Strict On

''' <summary>
''' Records, by index only, which position comes before a given position of a given character. No
''' check is made that either index exists.
''' </summary>
Public Class clsPreviousPosition
    ' Character index
    Protected cintCharacterIndex As Integer

    ' Position
    Protected cintPosition As Integer
    ' Previous position of this position
    Protected cintPreviousPosition As Integer

    ''' <summary>
    ''' Creates a previous position
    ''' </summary>
    ''' <param name="pintCharacterIndex">Character index</param>
    ''' <param name="pintPosition">Position</param>
    ''' <param name="pintPreviousPosition">Previous position of this position</param>
    Public Sub New(ByVal pintCharacterIndex As Integer, ByVal pintPosition As Integer, ByVal pintPreviousPosition As Integer)
        ' Values are fixed here, because every property is read-only.
        Me.cintCharacterIndex = pintCharacterIndex
        Me.cintPosition = pintPosition
        ' A value of -1 means there is no previous position, matching the default in clsPosition.
        Me.cintPreviousPosition = pintPreviousPosition
    End Sub

    ''' <summary>
    ''' Character index
    ''' </summary>
    ''' <value>Character index</value>
    ''' <returns>Character index</returns>
    Public ReadOnly Property CharacterIndex() As Integer
        Get
            Return Me.cintCharacterIndex
        End Get
    End Property

    ''' <summary>
    ''' Position
    ''' </summary>
    ''' <value>Position</value>
    ''' <returns>Position</returns>
    Public ReadOnly Property Position() As Integer
        Get
            Return Me.cintPosition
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
End Class
