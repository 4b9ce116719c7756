' Keeps nine display colors, each paired with a SolidBrush that its setter rebuilds, so painting
' code can take a ready brush from the matching read-only Brush property. A brush exists only
' after its color has been assigned at least once; before that the Brush property returns Nothing.
' The setters own the brushes: assigning a color disposes the previous brush, so a brush a caller
' fetched earlier must not be used once that color changes. Copy assigns every color on a new
' instance, which therefore gets its own brushes rather than sharing these.
Imports System.Drawing

Public Class ColorProvider

    ''' <summary>
    ''' Each color setter follows the same steps: store the color, dispose the old brush if one
    ''' exists, then create a new brush from the stored value.
    ''' </summary>
    Public Property ColorGridBackground() As Color
        Get
            Return m_ColorGridBackground
        End Get
        Set(ByVal Value As Color)
            ' The field must be set before the brush is created, because the new brush reads the
            ' color back through the getter; swapping the two steps would paint with the previous
            ' color.
            m_ColorGridBackground = Value
            ' The first assignment finds Nothing here and skips Dispose; later ones free the brush
            ' being replaced.
            If Not (m_BrushGridBackground Is Nothing) Then
                m_BrushGridBackground.Dispose()
            End If
            m_BrushGridBackground = New SolidBrush(ColorGridBackground)
        End Set
    End Property
    Private m_ColorGridBackground As Color


    Public Property ColorCellBackground() As Color
        Get
            Return m_ColorCellBackground
        End Get
        Set(ByVal Value As Color)
            m_ColorCellBackground = Value
            If Not (m_BrushCellBackground Is Nothing) Then
                m_BrushCellBackground.Dispose()
            End If
            m_BrushCellBackground = New SolidBrush(ColorCellBackground)
        End Set
    End Property
    Private m_ColorCellBackground As Color

    Public Property ColorHeaderCellBackground() As Color
        Get
            ' This property stores into m_ColorCellHeaders, and its brush is read through
            ' BrushCellHeaders rather than a name matching the property.
            Return m_ColorCellHeaders
        End Get
        Set(ByVal Value As Color)
            m_ColorCellHeaders = Value
            If Not (m_BrushCellHeaders Is Nothing) Then
                m_BrushCellHeaders.Dispose()
            End If
            m_BrushCellHeaders = New SolidBrush(ColorHeaderCellBackground)
        End Set
    End Property
    Private m_ColorCellHeaders As Color

    Public Property ColorThresholdBad() As Color
        Get
            Return m_ColorThresholdBad
        End Get
        Set(ByVal Value As Color)
            m_ColorThresholdBad = Value
            If Not (m_BrushThresholdBad Is Nothing) Then
                m_BrushThresholdBad.Dispose()
            End If
            m_BrushThresholdBad = New SolidBrush(ColorThresholdBad)
        End Set
    End Property
    Private m_ColorThresholdBad As Color

    Public Property ColorThresholdGood() As Color
        Get
            Return m_ColorThresholdGood
        End Get
        Set(ByVal Value As Color)
            m_ColorThresholdGood = Value
            If Not (m_BrushThresholdGood Is Nothing) Then
                m_BrushThresholdGood.Dispose()
            End If
            m_BrushThresholdGood = New SolidBrush(ColorThresholdGood)
        End Set
    End Property
    Private m_ColorThresholdGood As Color

    Public Property ColorThresholdWorrisome() As Color
        Get
            Return m_ColorThresholdWorrisome
        End Get
        Set(ByVal Value As Color)
            m_ColorThresholdWorrisome = Value
            If Not (m_BrushThresholdWorrisome Is Nothing) Then
                m_BrushThresholdWorrisome.Dispose()
            End If
            m_BrushThresholdWorrisome = New SolidBrush(ColorThresholdWorrisome)
        End Set
    End Property
    Private m_ColorThresholdWorrisome As Color

    ''' <summary>
    ''' This setter and the two after it follow the same pattern, each keeping its own brush field.
    ''' </summary>
    Public Property ColorPredictionNotPossible() As Color
        Get
            Return m_ColorPredictionNotPossible
        End Get
        Set(ByVal Value As Color)
            m_ColorPredictionNotPossible = Value
            If Not (m_BrushPredictionNotPossible Is Nothing) Then
                m_BrushPredictionNotPossible.Dispose()
            End If
            m_BrushPredictionNotPossible = New SolidBrush(ColorPredictionNotPossible)
        End Set
    End Property
    Private m_ColorPredictionNotPossible As Color

    Public Property ColorIndicatorDoesNotApply() As Color
        Get
            Return m_ColorIndicatorDoesNotApply
        End Get
        Set(ByVal Value As Color)
            m_ColorIndicatorDoesNotApply = Value
            If Not (m_BrushIndicatorDoesNotApply Is Nothing) Then
                m_BrushIndicatorDoesNotApply.Dispose()
            End If
            m_BrushIndicatorDoesNotApply = New SolidBrush(ColorIndicatorDoesNotApply)
        End Set
    End Property
    Private m_ColorIndicatorDoesNotApply As Color

    Public Property ColorNoDataAvailable() As Color
        Get
            Return m_ColorNoDataAvailable
        End Get
        Set(ByVal Value As Color)
            m_ColorNoDataAvailable = Value
            If Not (m_BrushNoDataAvailable Is Nothing) Then
                m_BrushNoDataAvailable.Dispose()
            End If
            m_BrushNoDataAvailable = New SolidBrush(ColorNoDataAvailable)
        End Set
    End Property
    Private m_ColorNoDataAvailable As Color

    ''' <summary>
    ''' Returns the brush built by the ColorGridBackground setter, or Nothing if that color was
    ''' never set; the same holds for each Brush property below and its color.
    ''' </summary>
    Public ReadOnly Property BrushGridBackground() As Brush
        Get
            Return m_BrushGridBackground
        End Get
    End Property
    Private m_BrushGridBackground As Brush

    Public ReadOnly Property BrushCellBackground() As Brush
        Get
            Return m_BrushCellBackground
        End Get
    End Property
    Private m_BrushCellBackground As Brush

    Public ReadOnly Property BrushCellHeaders() As Brush
        Get
            Return m_BrushCellHeaders
        End Get
    End Property
    Private m_BrushCellHeaders As Brush

    Public ReadOnly Property BrushThresholdBad() As Brush
        Get
            Return m_BrushThresholdBad
        End Get
    End Property
    Private m_BrushThresholdBad As Brush

    Public ReadOnly Property BrushThresholdGood() As Brush
        Get
            Return m_BrushThresholdGood
        End Get
    End Property
    Private m_BrushThresholdGood As Brush

    Public ReadOnly Property BrushThresholdWorrisome() As Brush
        Get
            Return m_BrushThresholdWorrisome
        End Get
    End Property
    Private m_BrushThresholdWorrisome As Brush

    Public ReadOnly Property BrushPredictionNotPossible() As Brush
        Get
            Return m_BrushPredictionNotPossible
        End Get
    End Property
    Private m_BrushPredictionNotPossible As Brush

    Public ReadOnly Property BrushIndicatorDoesNotApply() As Brush
        Get
            Return m_BrushIndicatorDoesNotApply
        End Get
    End Property
    Private m_BrushIndicatorDoesNotApply As Brush

    Public ReadOnly Property BrushNoDataAvailable() As Brush
        Get
            Return m_BrushNoDataAvailable
        End Get
    End Property
    Private m_BrushNoDataAvailable As Brush

    ''' <summary>
    ''' Assigns all nine colors to a fresh provider through its setters, so the copy gets new
    ''' SolidBrush objects and later color changes on one instance do not dispose the other's
    ''' brushes.
    ''' </summary>
    Public Function Copy() As ColorProvider
        Dim ResultProvider As New ColorProvider
        ' A color never set on this instance reads as Color.Empty, and the copy still builds a
        ' brush from it, so a copy has all nine brushes even where the source had Nothing.
        ResultProvider.ColorCellBackground = Me.ColorCellBackground
        ResultProvider.ColorGridBackground = Me.ColorGridBackground
        ResultProvider.ColorHeaderCellBackground = Me.ColorHeaderCellBackground
        ResultProvider.ColorIndicatorDoesNotApply = Me.ColorIndicatorDoesNotApply
        ResultProvider.ColorNoDataAvailable = Me.ColorNoDataAvailable
        ResultProvider.ColorPredictionNotPossible = Me.ColorPredictionNotPossible
        ResultProvider.ColorThresholdBad = Me.ColorThresholdBad
        ResultProvider.ColorThresholdGood = Me.ColorThresholdGood
        ResultProvider.ColorThresholdWorrisome = Me.ColorThresholdWorrisome
        Return ResultProvider
    End Function

End Class
