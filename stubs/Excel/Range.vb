' Stands in for Microsoft.Office.Interop.Excel's Range, Font and XlHAlign: a block of cells of a
' ClosedXML worksheet.
Imports ClosedXML.Excel

Public Enum XlHAlign
    xlHAlignLeft = -4131
End Enum

Public Class Range
    Private ReadOnly m_Sheet As IXLWorksheet
    Private ReadOnly m_nRow As Integer
    Private ReadOnly m_nCol As Integer
    Private ReadOnly m_nRows As Integer
    Private ReadOnly m_nCols As Integer

    Friend Sub New(ByVal ws As IXLWorksheet, ByVal nRow As Integer, ByVal nCol As Integer, ByVal nRows As Integer, ByVal nCols As Integer)
        m_Sheet = ws
        m_nRow = nRow
        m_nCol = nCol
        m_nRows = nRows
        m_nCols = nCols
    End Sub

    Private ReadOnly Property XLRange As IXLRange
        Get
            Return m_Sheet.Range(m_nRow, m_nCol, m_nRow + m_nRows - 1, m_nCol + m_nCols - 1)
        End Get
    End Property

    ''' <summary>The cell at (RowIndex, ColumnIndex), counted from this range's first cell.</summary>
    Default Public ReadOnly Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Range
        Get
            ' With one index this stub takes row n, column 1. Excel's Item(n) counts across each
            ' row in turn, so on a one-row range Item(3) is its third cell.
            Dim nCol As Integer = If(ColumnIndex Is Nothing, 1, CInt(ColumnIndex))
            Return New Range(m_Sheet, m_nRow + CInt(RowIndex) - 1, m_nCol + nCol - 1, 1, 1)
        End Get
    End Property

    Public Function Resize(Optional ByVal RowSize As Object = Nothing, Optional ByVal ColumnSize As Object = Nothing) As Range
        Return New Range(m_Sheet, m_nRow, m_nCol, If(RowSize Is Nothing, m_nRows, CInt(RowSize)), If(ColumnSize Is Nothing, m_nCols, CInt(ColumnSize)))
    End Function

    Public ReadOnly Property EntireColumn As Range
        Get
            Return New Range(m_Sheet, 1, m_nCol, XLHelper.MaxRowNumber, m_nCols)
        End Get
    End Property

    ''' <summary>
    ''' The first cell's value. Setting a two-dimensional array fills the range from it; setting
    ''' anything else puts it into every cell.
    ''' </summary>
    Public Property Value As Object
        Get
            ' Only the first cell is read; for a multi-cell range Excel returns a two-dimensional
            ' array.
            Dim v As Object = m_Sheet.Cell(m_nRow, m_nCol).Value
            If TypeOf v Is String AndAlso CStr(v).Length = 0 Then Return Nothing
            Return v
        End Get
        Set(ByVal value As Object)
            Dim arr As Array = TryCast(value, Array)
            If arr IsNot Nothing AndAlso arr.Rank = 2 Then
                Dim r0 As Integer = arr.GetLowerBound(0), c0 As Integer = arr.GetLowerBound(1)
                For r As Integer = 0 To Math.Min(m_nRows, arr.GetLength(0)) - 1
                    For c As Integer = 0 To Math.Min(m_nCols, arr.GetLength(1)) - 1
                        m_Sheet.Cell(m_nRow + r, m_nCol + c).Value = arr.GetValue(r0 + r, c0 + c)
                    Next
                Next
            Else
                For Each cell As IXLCell In XLRange.Cells()
                    cell.Value = value
                Next
            End If
        End Set
    End Property

    Public Property Value2 As Object
        Get
            ' Same as Value here; Excel's Value2 gives dates and currency as plain numbers.
            Return Value
        End Get
        Set(ByVal value As Object)
            Me.Value = value
        End Set
    End Property

    ''' <summary>The first cell's value as it is shown.</summary>
    Public ReadOnly Property Text As String
        Get
            Return m_Sheet.Cell(m_nRow, m_nCol).GetFormattedString()
        End Get
    End Property

    Public WriteOnly Property HorizontalAlignment As Object
        Set(ByVal value As Object)
            ' Any value but xlHAlignLeft becomes General here; Excel applies the alignment given.
            Dim align As XLAlignmentHorizontalValues = If(CInt(value) = XlHAlign.xlHAlignLeft, XLAlignmentHorizontalValues.Left, XLAlignmentHorizontalValues.General)
            If m_nRows = XLHelper.MaxRowNumber Then
                m_Sheet.Columns(m_nCol, m_nCol + m_nCols - 1).Style.Alignment.Horizontal = align
            Else
                XLRange.Style.Alignment.Horizontal = align
            End If
        End Set
    End Property

    Public ReadOnly Property Font As Font
        Get
            Return New Font(Me)
        End Get
    End Property

    Friend Function Style() As IXLStyle
        If m_nRows = XLHelper.MaxRowNumber Then Return m_Sheet.Columns(m_nCol, m_nCol + m_nCols - 1).Style
        Return XLRange.Style
    End Function

    ''' <summary>Fits the width of the range's columns to their contents.</summary>
    Public Function AutoFit() As Object
        m_Sheet.Columns(m_nCol, m_nCol + m_nCols - 1).AdjustToContents()
        Return Nothing
    End Function
End Class

Public Class Font
    Private ReadOnly m_Range As Range

    Friend Sub New(ByVal rng As Range)
        m_Range = rng
    End Sub

    ''' <summary>A colour of Excel's default palette, by its index (3 is red).</summary>
    Public WriteOnly Property ColorIndex As Object
        Set(ByVal value As Object)
            m_Range.Style().Font.FontColor = XLColor.FromIndex(CInt(value))
        End Set
    End Property
End Class
