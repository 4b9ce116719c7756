Public Class MovieFrame
    Implements IDisposable

    Private disposed As Boolean = False
    Public m_bmpImg As Bitmap = Nothing
    Public m_nYear As Integer
    Public m_nAWYear As Integer

    Public Sub New(bmpImg As Bitmap, nYear As Integer, nAWYear As Integer)

        m_bmpImg = bmpImg
        m_nYear = nYear
        m_nAWYear = nAWYear

    End Sub

    ''' <summary>
    ''' Calling this more than once is harmless, because the disposed flag limits the bitmap release
    ''' to the first call.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me.CleanUp(True)

        ' System.GC.SuppressFinalize tells the Garbage Collector to not call
        ' this object's finalizer.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The frame takes ownership of the bitmap it was given. After Dispose, callers must not use
    ''' that bitmap.
    ''' </summary>
    Protected Overridable Sub CleanUp(ByVal disposing As Boolean)
        ' Call cleanup code when the user calls Dispose()
        If Not Me.disposed Then
            If disposing Then
                If m_bmpImg IsNot Nothing Then
                    m_bmpImg.Dispose()
                    m_bmpImg = Nothing
                End If
            End If
        End If
        disposed = True
    End Sub

End Class
