''' <summary>
''' Defines the Exception class for spatial visualization errors
''' </summary>
Public Class SpatialVisualizationException : Inherits ApplicationException

    ''' <summary>
    ''' The caught error is held here rather than handed to the base exception, so handlers read it
    ''' through the exception property.
    ''' </summary>
    Private _ex As Exception
    ''' <summary>
    ''' Both names default to empty strings and stay empty when only the single-argument constructor
    ''' is used.
    ''' </summary>
    Private _ModuleName As String = ""
    Private _MethodName As String = ""

    Public ReadOnly Property exception() As Exception
        Get
            Return _ex
        End Get
    End Property

    Public ReadOnly Property MethodName() As String
        Get
            Return _MethodName
        End Get
    End Property

    Public ReadOnly Property ModuleName() As String
        Get
            Return _ModuleName
        End Get
    End Property

    Public Sub New(ByVal ex As Exception)
        _ex = ex
    End Sub

    Public Sub New(ByVal ex As Exception, ByVal sModuleName As String, ByVal sMethodName As String)
        _ex = ex
        _ModuleName = sModuleName
        _MethodName = sMethodName
    End Sub

End Class
