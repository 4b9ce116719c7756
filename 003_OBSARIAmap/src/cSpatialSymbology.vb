''' <summary>
''' This class maintains spatial symbology information such as fill and line color, transparency, and size
''' </summary>
Public Class cSpatialSymbology

    ''' <summary>
    ''' The name is set by the constructor; the setter below only fills it when the constructor
    ''' received Nothing.
    ''' </summary>
    Private _symbologyName As String
    ''' <summary>
    ''' Every field starts at 0 or False, and each setter writes only while the field still holds
    ''' that default, so values are effectively write-once.
    ''' </summary>
    Private _symbologyID As Integer = 0
    Private _fillRed As Integer = 0
    Private _fillGreen As Integer = 0
    Private _fillBlue As Integer = 0
    Private _fillAlpha As Integer = 0
    ''' <summary>
    ''' Border colour components follow the same write-once rule as the fill components.
    ''' </summary>
    Private _borderRed As Integer = 0
    Private _borderGreen As Integer = 0
    Private _borderBlue As Integer = 0
    Private _borderAlpha As Integer = 0
    ''' <summary>
    ''' Minimum and maximum sizes each pair with a scale; nothing in this class checks that SizeMin
    ''' is below SizeMax or relates the two scales.
    ''' </summary>
    Private _sizeMin As Double = 0
    Private _sizeMinScale As Double = 0
    Private _sizeMax As Double = 0
    Private _sizeMaxScale As Double = 0
    Private _displayDropShadow As Boolean = False

    Public Sub New(ByVal sName As String)
        _symbologyName = sName
    End Sub

    Public Property SymbologyID() As Integer
        Get
            Return _symbologyID
        End Get
        Set(ByVal value As Integer)
            ' A second assignment is ignored: SymbologyID = 4 then SymbologyID = 9 leaves 4, while
            ' assigning 0 changes nothing and leaves the slot open.
            If _symbologyID = 0 Then _symbologyID = value
        End Set
    End Property

    Public Property SymbologyName() As String
        Get
            Return _symbologyName
        End Get
        Set(ByVal value As String)
            If _symbologyName Is Nothing Then _symbologyName = value
        End Set
    End Property

    Public Property FillRed() As Integer
        Get
            Return _fillRed
        End Get
        Set(ByVal value As Integer)
            ' Zero doubles as not yet set, so FillRed = 0 followed by FillRed = 200 ends at 200,
            ' while 200 followed by 0 stays 200.
            If _fillRed = 0 Then _fillRed = value
        End Set
    End Property

    Public Property FillGreen() As Integer
        Get
            Return _fillGreen
        End Get
        Set(ByVal value As Integer)
            If _fillGreen = 0 Then _fillGreen = value
        End Set
    End Property

    Public Property FillBlue() As Integer
        Get
            Return _fillBlue
        End Get
        Set(ByVal value As Integer)
            If _fillBlue = 0 Then _fillBlue = value
        End Set
    End Property

    Public Property FillAlpha() As Integer
        Get
            Return _fillAlpha
        End Get
        Set(ByVal value As Integer)
            ' No range check is made; any integer, including a negative one, is stored on the
            ' first nonzero assignment.
            If _fillAlpha = 0 Then _fillAlpha = value
        End Set
    End Property

    Public Property BorderRed() As Integer
        Get
            Return _borderRed
        End Get
        Set(ByVal value As Integer)
            If _borderRed = 0 Then _borderRed = value
        End Set
    End Property

    Public Property BorderGreen() As Integer
        Get
            Return _borderGreen
        End Get
        Set(ByVal value As Integer)
            If _borderGreen = 0 Then _borderGreen = value
        End Set
    End Property

    Public Property BorderBlue() As Integer
        Get
            Return _borderBlue
        End Get
        Set(ByVal value As Integer)
            If _borderBlue = 0 Then _borderBlue = value
        End Set
    End Property

    Public Property BorderAlpha() As Integer
        Get
            Return _borderAlpha
        End Get
        Set(ByVal value As Integer)
            If _borderAlpha = 0 Then _borderAlpha = value
        End Set
    End Property

    Public Property SizeMin() As Double
        Get
            Return _sizeMin
        End Get
        Set(ByVal value As Double)
            ' The same write-once rule holds for all four size values, so once one is nonzero it
            ' can no longer be reset to 0.
            If _sizeMin = 0 Then _sizeMin = value
        End Set
    End Property

    Public Property SizeMinScale() As Double
        Get
            Return _sizeMinScale
        End Get
        Set(ByVal value As Double)
            If _sizeMinScale = 0 Then _sizeMinScale = value
        End Set
    End Property

    Public Property SizeMax() As Double
        Get
            Return _sizeMax
        End Get
        Set(ByVal value As Double)
            If _sizeMax = 0 Then _sizeMax = value
        End Set
    End Property

    Public Property SizeMaxScale() As Double
        Get
            Return _sizeMaxScale
        End Get
        Set(ByVal value As Double)
            If _sizeMaxScale = 0 Then _sizeMaxScale = value
        End Set
    End Property

    Public Property DisplayDropShadow() As Boolean
        Get
            Return _displayDropShadow
        End Get
        Set(ByVal value As Boolean)
            ' Once True the flag can never return to False, because the guard only lets a write
            ' through while it is still False.
            If _displayDropShadow = False Then _displayDropShadow = value
        End Set
    End Property

End Class
