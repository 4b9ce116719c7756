' Stands in for the MapWinGIS ActiveX map control: the enumerations its callers use.
Namespace MapWinGIS

    ''' <summary>Shape types, numbered as in the shapefile format.</summary>
    Public Enum ShpfileType
        SHP_POINT = 1
        SHP_POLYLINE = 3
        SHP_POLYGON = 5
        SHP_POINTZ = 11
        SHP_POLYLINEZ = 13
        SHP_POLYGONZ = 15
        SHP_POINTM = 21
        SHP_POLYLINEM = 23
        SHP_POLYGONM = 25
    End Enum

    Public Enum ImageType
        ''' <summary>The image format is found from the file's content (the name may say .png for JPEG bytes).</summary>
        USE_FILE_EXTENSION = 0
    End Enum

    Public Enum tkClassificationType
        ''' <summary>One category per distinct value of a field.</summary>
        ctUniqueValues = 0
    End Enum

End Namespace
