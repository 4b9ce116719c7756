Imports System.Windows.Forms


''' <summary>
''' Double buffering is off from a left press in a column header until the next mouse-up. Call
''' InitializeDoubleBufferedGrid to turn it on at first.
''' </summary>
Public Class DoubleBufferedDataGrid
    Inherits DataGridView

#Region "Public Methods"
    Public Sub InitializeDoubleBufferedGrid()
        DoubleBuffered = True
    End Sub
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' True if the mouse is down in the column headers
    ''' </summary>
    ''' <value>True or False</value>
    ''' <returns>True if the mouse is down in the column headers</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MouseDownInHeaders() As Boolean
        Get
            Return m_bMouseDownInHeaders
        End Get
    End Property
#End Region

#Region "Private Data Members "
    ''' <summary>
    ''' Set to true when the mouse is down in the column headers.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_bMouseDownInHeaders As Boolean = False
#End Region


#Region "Overridden Methods"

    ''' <summary>
    ''' Handle the on mouse down event
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim Hti As DataGridView.HitTestInfo = HitTest(e.X, e.Y)
        If (Hti.Type = DataGridViewHitTestType.ColumnHeader) Then
            ' Might need this only when resize
            Dim bLeftButton As Boolean = (e.Button = Windows.Forms.MouseButtons.Left)
            ' Other buttons, and presses outside the column headers, leave buffering as it is.
            If bLeftButton Then
                DoubleBuffered = False
                m_bMouseDownInHeaders = True
            End If
        End If
        ' The flag is set before the base call, so MouseDown handlers already see
        ' MouseDownInHeaders as True.
        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' Handle the on mouse up event
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Any mouse-up turns buffering on, even if InitializeDoubleBufferedGrid was never called.
        m_bMouseDownInHeaders = False
        DoubleBuffered = True
        MyBase.OnMouseUp(e)
    End Sub
#End Region


End Class
