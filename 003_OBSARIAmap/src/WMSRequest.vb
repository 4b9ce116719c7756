''' <summary>
''' Collects the parameters of a WMS map request and joins them into one request string. Every
''' setter is write-once: string fields accept a value only while they are Nothing, Height and Width
''' only while they are zero, and Transparent only while it is False, so any later assignment is
''' silently ignored. There is no way to reset a field; a different request needs a new instance.
''' GetRequest reads the fields directly and emits them in a fixed order, with unset strings
''' appearing as empty values.
''' </summary>
Public Class WMSRequest
#Region "Members"
    Private _server As String = Nothing
    Private _request As String = Nothing
    Private _service As String = Nothing
    Private _version As String = Nothing
    Private _layers As String = Nothing
    Private _styles As String = Nothing
    Private _format As String = Nothing
    Private _srs As String = Nothing
    Private _boundingBox As String = Nothing
    Private _height As Integer = 0
    Private _width As Integer = 0
    Private _transparent As Boolean = False
#End Region

#Region "Properties"
    Public Property Server() As String
        Get
            Return _server
        End Get
        Set(ByVal value As String)
            ' Once assigned a non-Nothing value, the server stays fixed; assigning Nothing leaves
            ' it open for a later value.
            If _server Is Nothing Then _server = value
        End Set
    End Property

    Public Property Request() As String
        Get
            Return _request
        End Get
        Set(ByVal value As String)
            If _request Is Nothing Then _request = value
        End Set
    End Property

    Public Property Service() As String
        Get
            Return _service
        End Get
        Set(ByVal value As String)
            If _service Is Nothing Then _service = value
        End Set
    End Property

    Public Property Version() As String
        Get
            Return _version
        End Get
        Set(ByVal value As String)
            If _version Is Nothing Then _version = value
        End Set
    End Property

    Public Property Layers() As String
        Get
            Return _layers
        End Get
        Set(ByVal value As String)
            If _layers Is Nothing Then _layers = value
        End Set
    End Property

    Public Property Styles() As String
        Get
            Return _styles
        End Get
        Set(ByVal value As String)
            If _styles Is Nothing Then _styles = value
        End Set
    End Property

    Public Property Format() As String
        Get
            Return _format
        End Get
        Set(ByVal value As String)
            If _format Is Nothing Then _format = value
        End Set
    End Property

    Public Property Srs() As String
        Get
            Return _srs
        End Get
        Set(ByVal value As String)
            If _srs Is Nothing Then _srs = value
        End Set
    End Property

    Public Property BoundingBox() As String
        Get
            Return _boundingBox
        End Get
        Set(ByVal value As String)
            If _boundingBox Is Nothing Then _boundingBox = value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return _height
        End Get
        Set(ByVal value As Integer)
            ' Comparing an Integer with Nothing compares it with 0, so a height can be set only
            ' while it is still 0; setting 0 keeps it open.
            If _height = Nothing Then _height = value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return _width
        End Get
        Set(ByVal value As Integer)
            If _width = Nothing Then _width = value
        End Set
    End Property

    Public Property Transparent() As Boolean
        Get
            Return _transparent
        End Get
        Set(ByVal value As Boolean)
            ' Nothing as a Boolean is False, so this accepts a value only while False; once True
            ' it can never be turned back off.
            If _transparent = Nothing Then _transparent = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Formats a string to be sent to the server in HTTP request for a map image
    ''' </summary>
    ''' <returns>A formatted server request as a string</returns>
    ''' <remarks>May be a redundant method as Image URL already has GetRequestUrl(). Better suited for where a WMS Request is consumed</remarks>
    Public Function GetRequest() As String
        ' Server is prefixed with no separator, so it must already end in "?" or "&", and no value
        ' is URL-encoded. Width 256 and Height 256 yield "&WIDTH=256&HEIGHT=256", and
        ' TRANSPARENT=TRUE is appended only when Transparent is True.
        GetRequest = _server & _
                  "REQUEST=" & _request & _
                  "&SERVICE=" & _service & _
                  "&VERSION=" & _version & _
                  "&LAYERS=" & _layers & _
                  "&STYLES=" & _styles & _
                  "&WIDTH=" & _width & _
                  "&HEIGHT=" & _height & _
                  "&FORMAT=" & _format & _
                  "&SRS=" & _srs & _
                  "&BBOX=" & _boundingBox & _
                  If(_transparent, "&TRANSPARENT=TRUE", "")
    End Function
#End Region

End Class
