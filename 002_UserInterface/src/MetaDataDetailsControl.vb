Public Class MetaDataDetailsControl

  'True whilst the form is loading/initialising/populating
  Private m_IsLoading As Boolean = False
  ''' <summary>
  ''' True whilst the form is loading/initialising/populating
  ''' </summary>
  Public Property IsLoading() As Boolean
    Get
      Return m_IsLoading
    End Get
    Set(value As Boolean)
      m_IsLoading = value
    End Set
  End Property

  'Records if any data on the form changes. If it does then prompt for a save before exit (if necessary).
  Private m_HasChanges As Boolean = False
  ''' <summary>
  ''' Records if any data on the form changes. If it does then prompt for a save before exit (if necessary).
  ''' </summary>
  Public Property HasChanges() As Boolean
    Get
      Return m_HasChanges
    End Get
    Set(value As Boolean)
      m_HasChanges = value
    End Set
  End Property

  Private Sub OnChildControlDataChanged()
    ' Text set from code also raises TextChanged, so the host must set IsLoading to True while
    ' filling the boxes, or loading alone would mark the panel as changed.
    If (Not m_IsLoading) Then
      ' This is the only place that sets the flag, and it only ever sets it to True, so the host
      ' must clear HasChanges itself after saving.
      m_HasChanges = True
    End If
  End Sub


  ''' <summary>
  ''' All six boxes route through OnChildControlDataChanged; a new field needs the same handler to
  ''' count as an edit.
  ''' </summary>
  Private Sub TextBoxDetailsEmbeddedOptions_TextChanged(sender As Object, e As System.EventArgs) Handles TextBoxDetailsEmbeddedOptions.TextChanged
    OnChildControlDataChanged()
  End Sub

  Private Sub TextBoxDetailsKeyUncertainties_TextChanged(sender As Object, e As System.EventArgs) Handles TextBoxDetailsKeyUncertainties.TextChanged
    OnChildControlDataChanged()
  End Sub

  Private Sub TextBoxDetailsKeyAssumptions_TextChanged(sender As Object, e As System.EventArgs) Handles TextBoxDetailsKeyAssumptions.TextChanged
    OnChildControlDataChanged()
  End Sub

  Private Sub TextBoxDetailsIsReferencedBy_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxDetailsIsReferencedBy.TextChanged
    OnChildControlDataChanged()
  End Sub

  Private Sub TextBoxDetailsReferenceURL_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxDetailsReferenceURL.TextChanged
    OnChildControlDataChanged()
  End Sub

  Private Sub TextBoxDetailsVersion_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxDetailsVersion.TextChanged
    OnChildControlDataChanged()
  End Sub

End Class
