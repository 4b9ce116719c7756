''' <summary>
''' Top-level tree node for one eco-region; its icon is chosen once, from the region ID, when it is
''' built. The ID is cast to EcoRegionType, and any ID that is not one of the three named types gets
''' the same "SacEFTImageKey" icon as SacEFTOnly.
''' </summary>
Friend Class SREcoRegionNode
    Inherits SREcoRegionBaseNode


    Public Sub New(ByVal ecoRegionID As Integer, ByVal ecoRegionDisplayName As String, ByVal ecoRegionDescription As String)

        MyBase.New(ecoRegionID, ecoRegionDisplayName, ecoRegionDescription)

        SetEcoRegionImageKeyName()
    End Sub

    Private Sub SetEcoRegionImageKeyName()

        Select Case CType(EcoRegionID, InternalGlobals.EcoRegionType)

            Case InternalGlobals.EcoRegionType.SacEFTOnly
                SetImagesByKey("SacEFTImageKey")
            Case InternalGlobals.EcoRegionType.DeltaEFTOnly
                SetImagesByKey("DeltaEFTImageKey")
            Case InternalGlobals.EcoRegionType.SacDeltaEFT
                SetImagesByKey("SacDeltaEFTImageKey")
            Case Else
                SetImagesByKey("SacEFTImageKey")
        End Select

    End Sub

End Class
