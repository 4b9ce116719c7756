' Defines integer range keys for a two-level lookup: CXCoord covers an X range and holds an array
' of CYZCoord entries, and each of those covers a Y range with a Z value. Each type has a range
' constructor and a single-value search constructor. CompareTo makes a search key equal to any
' range that contains it, so a sorted array of ranges can be searched with one value. Ranges are
' half-open, with the low end included and the high end excluded.
Option Strict Off
Option Explicit On
Imports DataMaster.MUtilitiesGeneral

Friend Module TableLookup
    Public Class CXCoord
        Implements IComparable(Of CXCoord)
#Region "Fields"
        Public m_nXLow As Integer
        Public m_nXHigh As Integer
        Public m_aYZCoords() As CYZCoord
        Public m_bSearch As Boolean
#End Region

#Region "Methods"
        ''' <summary>
        ''' Allocates nYZSize slots but leaves them empty for the caller to fill; a size of 0 gives
        ''' an empty array.
        ''' </summary>
        Public Sub New(ByVal nXLow As Integer, ByVal nXHigh As Integer, ByVal nYZSize As Integer)
            m_nXLow = nXLow
            m_nXHigh = nXHigh
            ReDim m_aYZCoords(nYZSize - 1)
            m_bSearch = False
        End Sub

        ''' <summary>
        ''' Search key: low and high both equal nX, and no Y/Z array is allocated.
        ''' </summary>
        Public Sub New(ByVal nX As Integer)
            m_nXLow = nX
            m_nXHigh = nX
            m_bSearch = True
        End Sub

        ''' <summary>
        ''' True when oCoord's low value lies in [m_nXLow, m_nXHigh); with a range of 10 to 20, 10
        ''' and 19 are inside and 20 is not.
        ''' </summary>
        Public Function Within(ByVal oCoord As CXCoord) As Boolean
            If m_nXLow <= oCoord.m_nXLow AndAlso oCoord.m_nXLow < m_nXHigh Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' A search key compared with a range that contains it returns 0; otherwise the order falls
        ''' back to the low values. Against a range of 10 to 20, key 25 gives -1 and key 5 gives 1.
        ''' Two search keys always compare equal.
        ''' </summary>
        Public Function CompareTo(ByVal oCoord As CXCoord) As Integer Implements IComparable(Of CXCoord).CompareTo
            If oCoord Is Nothing Then Return 1
            If Me.Equals(oCoord) Then Return 0
            If m_bSearch AndAlso oCoord.m_bSearch Then
                Return 0
            ElseIf m_bSearch OrElse oCoord.m_bSearch Then
                If m_bSearch Then
                    If oCoord.Within(Me) Then
                        Return 0
                    End If
                Else
                    If Me.Within(oCoord) Then
                        Return 0
                    End If
                End If
            End If
            If (m_nXLow < oCoord.m_nXLow) Then
                Return -1
            ElseIf (m_nXLow > oCoord.m_nXLow) Then
                Return 1
            Else
                Return 0
            End If
        End Function
#End Region
    End Class

    Public Class CYZCoord
        Implements IComparable(Of CYZCoord)
#Region "Fields"
        Public m_bSearch As Boolean
        Public m_nYLow As Integer
        Public m_nYHigh As Integer
        Public m_dZ As Double
#End Region

#Region "Methods"
        Public Sub New(ByVal nYLow As Integer, ByVal nYHigh As Integer, ByVal dZ As Double)
            m_nYLow = nYLow
            m_nYHigh = nYHigh
            m_dZ = dZ
            m_bSearch = False
        End Sub

        ''' <summary>
        ''' Search key: only m_nYLow is set, since Within reads only the key's low value; m_nYHigh
        ''' stays 0.
        ''' </summary>
        Public Sub New(ByVal nY As Integer)
            m_nYLow = nY
            m_bSearch = True
        End Sub

        Public Function Within(ByVal oCoord As CYZCoord) As Boolean
            If m_nYLow <= oCoord.m_nYLow AndAlso oCoord.m_nYLow < m_nYHigh Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function CompareTo(ByVal oCoord As CYZCoord) As Integer Implements IComparable(Of CYZCoord).CompareTo
            If oCoord Is Nothing Then Return 1
            If Me.Equals(oCoord) Then Return 0
            If m_bSearch AndAlso oCoord.m_bSearch Then
                Return 0
            ElseIf m_bSearch OrElse oCoord.m_bSearch Then
                If m_bSearch Then
                    If oCoord.Within(Me) Then
                        Return 0
                    End If
                Else
                    If Me.Within(oCoord) Then
                        Return 0
                    End If
                End If
            End If
            If (m_nYLow < oCoord.m_nYLow) Then
                Return -1
            ElseIf (m_nYLow > oCoord.m_nYLow) Then
                Return 1
            Else
                Return 0
            End If
        End Function
#End Region
    End Class
End Module
