' Stand-in for the element types of System.Windows.Forms.DataVisualization.Charting (areas, axes, series,
' points, legends, titles and their collections): only the members OBSARIA.map's GraphControl, PopupChart
' and cPopupLayer use. Changes repaint the owning Chart.

Public Enum GradientStyle
    None
    TopBottom
End Enum

Public Enum ChartDashStyle
    NotSet
    Solid
End Enum

Public Enum SeriesChartType
    Point
    Line
End Enum

Public Enum ChartValueType
    Auto
    [Double]
    DateTime
End Enum

''' <summary>Anything a chart holds; a change repaints the chart it belongs to.</summary>
Public MustInherit Class ChartElement
    Friend Owner As Chart

    Friend Overridable Sub Attach(chart As Chart)
        Owner = chart
    End Sub

    ''' <summary>
    ''' Only the Name, Title and Text setters and DataBindXY reach this repaint here. Setting
    ''' colours, widths, styles or fonts does not repaint, whereas the library also invalidates the
    ''' chart for such property changes.
    ''' </summary>
    Protected Sub Changed()
        If Owner IsNot Nothing Then Owner.Invalidate()
    End Sub
End Class

Public MustInherit Class ChartNamedElement
    Inherits ChartElement
    Private _name As String = ""

    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
            Changed()
        End Set
    End Property
End Class

Public Class Grid
    Inherits ChartElement
    Public Property LineColor As Color = Color.Black
End Class

Public Class Axis
    Inherits ChartElement
    Private _title As String = ""
    Public Property TitleFont As Font
    Public Property TitleForeColor As Color = Color.Black
    Public ReadOnly Property MajorGrid As New Grid

    Public Property Title As String
        Get
            Return _title
        End Get
        Set(value As String)
            _title = value
            Changed()
        End Set
    End Property
End Class

Public Class ChartArea
    Inherits ChartNamedElement
    Public Property BorderColor As Color = Color.Black
    Public Property BorderWidth As Integer = 1
    Public Property BorderDashStyle As ChartDashStyle = ChartDashStyle.NotSet
    Public Property ShadowOffset As Integer
    Public ReadOnly Property AxisX As New Axis
    Public ReadOnly Property AxisY As New Axis

    Friend Overrides Sub Attach(chart As Chart)
        MyBase.Attach(chart)
        AxisX.Attach(chart)
        AxisY.Attach(chart)
    End Sub
End Class

Public Class Legend
    Inherits ChartNamedElement
End Class

Public Class Title
    Inherits ChartNamedElement
    Private _text As String = ""
    Public Property Font As Font

    Public Sub New()
    End Sub

    Public Sub New(text As String)
        _text = text
    End Sub

    Public Property Text As String
        Get
            Return _text
        End Get
        Set(value As String)
            _text = value
            Changed()
        End Set
    End Property
End Class

Public Class DataPoint
    Public Property XValue As Double
    Public Property YValues As Double()

    Public Sub New(xValue As Double, yValues As Double())
        Me.XValue = xValue
        Me.YValues = yValues
    End Sub
End Class

Public Class DataPointCollection
    Inherits Collection(Of DataPoint)
    Private ReadOnly _series As Series

    Friend Sub New(series As Series)
        _series = series
    End Sub

    ''' <summary>
    ''' Replaces the points with one per X value, taking the matching item of each Y sequence. Dates
    ''' become OLE automation dates (and mark the X values as dates); other values are converted to Double.
    ''' </summary>
    Public Sub DataBindXY(xValue As IEnumerable, ParamArray yValues As IEnumerable())
        Clear()
        Dim ys As IEnumerator() = yValues.Select(Function(y) y.GetEnumerator()).ToArray()
        For Each x As Object In xValue
            Dim yv(ys.Length - 1) As Double
            For i As Integer = 0 To ys.Length - 1
                If Not ys(i).MoveNext() Then Throw New ArgumentOutOfRangeException(NameOf(yValues), "Fewer Y values than X values.")
                yv(i) = Convert.ToDouble(ys(i).Current, Globalization.CultureInfo.InvariantCulture)
            Next
            Dim xd As Double
            If TypeOf x Is Date Then
                xd = CDate(x).ToOADate()
                If _series.XValueType = ChartValueType.Auto Then _series.XValueType = ChartValueType.DateTime
            Else
                xd = Convert.ToDouble(x, Globalization.CultureInfo.InvariantCulture)
            End If
            Add(New DataPoint(xd, yv))
        Next
        _series.NotifyChanged()
    End Sub
End Class

Public Class Series
    Inherits ChartNamedElement
    Public Property ChartArea As String = ""
    Public Property Legend As String = ""
    ''' <summary>
    ''' Line is this stub's default chart type; the library's Series starts as Column.
    ''' </summary>
    Public Property ChartType As SeriesChartType = SeriesChartType.Line
    Public Property BorderWidth As Integer = 1
    Public Property ShadowOffset As Integer
    Public Property XValueType As ChartValueType = ChartValueType.Auto
    Public Property YValueType As ChartValueType = ChartValueType.Auto
    Public Property IsVisibleInLegend As Boolean = True
    Public ReadOnly Property Points As DataPointCollection

    Public Sub New()
        Points = New DataPointCollection(Me)
    End Sub

    Friend Sub NotifyChanged()
        Changed()
    End Sub
End Class

''' <summary>A list of chart elements, also reachable by name.</summary>
Public Class ChartNamedElementCollection(Of T As ChartNamedElement)
    Inherits Collection(Of T)
    Private ReadOnly _owner As Chart

    Friend Sub New(owner As Chart)
        _owner = owner
    End Sub

    Default Public Overloads ReadOnly Property Item(name As String) As T
        Get
            For Each e As T In Me
                If e.Name = name Then Return e
            Next
            Throw New ArgumentException("No chart element named '" & name & "'.", NameOf(name))
        End Get
    End Property

    ''' <summary>
    ''' Here any name is accepted, empty or repeated, and a lookup by name returns the first match.
    ''' The library gives an unnamed element a unique name and throws ArgumentException for a name
    ''' already in use.
    ''' </summary>
    Protected Overrides Sub InsertItem(index As Integer, item As T)
        item.Attach(_owner)
        MyBase.InsertItem(index, item)
        _owner.Invalidate()
    End Sub
End Class

Public Class TitleCollection
    Inherits ChartNamedElementCollection(Of Title)

    Friend Sub New(owner As Chart)
        MyBase.New(owner)
    End Sub

    Public Overloads Function Add(text As String) As Title
        Dim t As New Title(text)
        Add(t)
        Return t
    End Function
End Class

Public Class ChartAreaCollection
    Inherits ChartNamedElementCollection(Of ChartArea)

    Friend Sub New(owner As Chart)
        MyBase.New(owner)
    End Sub
End Class

Public Class LegendCollection
    Inherits ChartNamedElementCollection(Of Legend)

    Friend Sub New(owner As Chart)
        MyBase.New(owner)
    End Sub
End Class

Public Class SeriesCollection
    Inherits ChartNamedElementCollection(Of Series)

    Friend Sub New(owner As Chart)
        MyBase.New(owner)
    End Sub
End Class
