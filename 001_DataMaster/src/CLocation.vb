''' <summary>
''' Models a position along a route measure as either a single point or a start–end segment, and
''' CLocationComparer orders such locations by how far their PointRM lies from a target measure.
''' Segments take part in that comparison through their midpoint, so a segment 2–6 and a point at 4
''' sit equally far from any target.
''' </summary>
Friend Class CLocation
  Protected m_nID As Integer
  Protected m_bIsPoint As Boolean
  Protected m_fPointRM As Single
  Protected m_fRMStart As Single
  Protected m_fRMEnd As Single

  Public Sub New(nID As Integer, fPointRM As Single)
    m_nID = nID
    m_bIsPoint = True
    m_fPointRM = fPointRM
    ' Points keep zero start and end, so SegmentLength reports 0 for them.
    m_fRMStart = 0
    m_fRMEnd = 0
  End Sub

  Public Sub New(nID As Integer, fRMStart As Single, fRMEnd As Single)
    m_nID = nID
    m_bIsPoint = False
    ' The stored point value stays 0 for segments because PointRM computes their midpoint instead.
    m_fPointRM = 0
    m_fRMStart = fRMStart
    m_fRMEnd = fRMEnd
  End Sub

  Public ReadOnly Property ID As Integer
    Get
      Return m_nID
    End Get
  End Property

  Public ReadOnly Property IsPoint As Boolean
    Get
      Return m_bIsPoint
    End Get
  End Property

  Public ReadOnly Property PointRM As Single
    Get
      ' Segments report their midpoint. Example: start 2, end 6 gives 4.
      If m_bIsPoint Then
        Return m_fPointRM
      Else
        Return (m_fRMStart + m_fRMEnd) / 2
      End If
    End Get
  End Property

  Public ReadOnly Property RMStart As Single
    Get
      Return m_fRMStart
    End Get
  End Property

  Public ReadOnly Property RMEnd As Single
    Get
      Return m_fRMEnd
    End Get
  End Property

  Public ReadOnly Property SegmentLength As Single
    Get
      ' Start and end are not ordered on construction, so start 6, end 2 gives -4.
      Return m_fRMEnd - m_fRMStart
    End Get
  End Property


End Class

Friend Class CLocationComparer
  Implements IComparer

  ''' <summary>
  ''' Every distance in Compare is measured from this value.
  ''' </summary>
  Protected m_fTargetRM As Single
  Protected m_eDirection As MLocation.enumLookDirection

  Public Sub New(fTargetRM As Single, eDirection As MLocation.enumLookDirection)
    m_fTargetRM = fTargetRM
    m_eDirection = eDirection
  End Sub

  ''' <summary>
  ''' Orders locations by absolute distance from the target; equal distances compare as 0. Both
  ''' arguments must be CLocation or CType throws.
  ''' </summary>
  Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
    Dim loc1 As CLocation = CType(x, CLocation)
    Dim loc2 As CLocation = CType(y, CLocation)

    ' Example: target 5, a point at 3 and a segment 6–10 give distances 2 and 3, so the point
    ' sorts first.
    Dim fDist1 As Single = Math.Abs(loc1.PointRM - m_fTargetRM)
    Dim fDist2 As Single = Math.Abs(loc2.PointRM - m_fTargetRM)

    If fDist1 < fDist2 Then Return -1

    If fDist1 > fDist2 Then Return 1

    Return 0
  End Function
End Class
