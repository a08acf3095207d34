''' <summary>
''' Keeps a float Buffer and a use count for one input. Request adds one, Release subtracts one but
''' never goes below zero, and Init reallocates Buffer with BufferSize+1 elements.
''' </summary>
Public Class ASIOReferenceCounter
    Public MessageToHost As AE.Delegate_MessageToHost
    Private wReferenceCounter As Integer
    Public Buffer() As Single
    Public Sub Init(ByVal BufferSize As Integer)
        ReDim Buffer(BufferSize)
    End Sub
    Public ReadOnly Property ReferenceCounter() As Integer
        Get
            Return Me.wReferenceCounter
        End Get
    End Property

    Public Sub Request()
        wReferenceCounter += 1

    End Sub
    Public Sub Release()
        wReferenceCounter -= 1
        If wReferenceCounter < 0 Then wReferenceCounter = 0
    End Sub

End Class
