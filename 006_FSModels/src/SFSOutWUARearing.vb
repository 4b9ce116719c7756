Imports DataMaster

Partial Public Class CReddDewater
    'Structure to package all data for the model together
    Public Structure SFSOutWUARearing
        ''' <summary>
        ''' RunID, LocationID, SpeciesID, DateOut and IsLifeHistoryRollup are marked as the key
        ''' fields.
        ''' </summary>
        Public RunID As Integer                                                 'SessionID (Key Field 1)
        Public LocationID As Integer                                            'Reach ID (Key Field 2)
        Public SpeciesID As Integer                                             'matches PMID (Key Field 3)
        Public DateOut As Date                                                  'Key Field 3
        Public IsLifeHistoryRollup As Boolean                                   'Key Field 4
        Public WaterYear As Integer
        ''' <summary>
        ''' Single here, while the model's Weight output column is Double.
        ''' </summary>
        Public Weight As Single
        Public WUA_SqFt As Single
        Public ColorID As MUtilitiesGeneral.enumSummaryOut_ThresholdColors      'Int
    End Structure
End Class
