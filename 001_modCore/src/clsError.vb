''' <summary>
''' The result of a file or INI call: whether it failed, the exception caught, and the data read
''' or, on a failure, a message.
''' </summary>
Public Class clsError
    Protected cbolHasError As Boolean
    Protected cexException As Exception
    Protected cobjReturnData As Object

    ''' <summary>
    ''' Creates a result
    ''' </summary>
    ''' <param name="pbolHasError">True when the call failed</param>
    ''' <param name="pexException">Exception caught, or Nothing</param>
    ''' <param name="pobjReturnData">Data read, or a message on a failure</param>
    Public Sub New(ByVal pbolHasError As Boolean, ByVal pexException As Exception, ByVal pobjReturnData As Object)
        Me.cbolHasError = pbolHasError
        Me.cexException = pexException
        Me.cobjReturnData = pobjReturnData
    End Sub

    Public ReadOnly Property HasError() As Boolean
        Get
            Return Me.cbolHasError
        End Get
    End Property

    Public ReadOnly Property Exception() As Exception
        Get
            Return Me.cexException
        End Get
    End Property

    Public ReadOnly Property ReturnData() As Object
        Get
            Return Me.cobjReturnData
        End Get
    End Property
End Class
