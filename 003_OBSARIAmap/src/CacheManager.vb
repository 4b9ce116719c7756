' Keeps a tile cache folder under a size limit by deleting tiles on a thread-pool timer. Each run
' rescans the folder tree for .pgw files, pairs each with its .png and sums their sizes. If the
' total exceeds the limit, whole zoom levels are removed from the highest down until the total
' falls below three quarters of the limit. Tiles listed in any registered in-use list are not
' deleted. An exception during a run is reported through SpatialVisualizationExceptionThrown
' instead of being thrown.
Imports System.Threading
Imports System.Text.RegularExpressions
Imports System.IO

Public Class CacheManager

	Private _CacheFolder As String
	Private _MaxCacheSize As Long
	Private _CachedTiles As List(Of TileFile) = New List(Of TileFile)
	''' <summary>
	''' Cleaning stops once the size drops below this fraction of the limit; e.g. a limit of 100
	''' gives 100,000,000 bytes and a 75,000,000-byte target.
	''' </summary>
	Private _CacheSizeTargetFraction As Single = 0.75
	''' <summary>
	''' Seconds between runs; the initial delay below is also in seconds.
	''' </summary>
	Private _CleanInterval As Integer = 600
	Private _InitialCleanDelay As Integer = 10

	Private _timer As Timer
	Private _AllTilesInUse As List(Of List(Of String)) = New List(Of List(Of String))

	Public Event SpatialVisualizationExceptionThrown(ByVal exception As SpatialVisualizationException)

	Public Property CleanInterval As Integer
		Get
			Return Me._CleanInterval
		End Get
		Set(value As Integer)
			' Read only when Initialize creates the timer, so a new value changes timing only if
			' Initialize runs again.
			Me._CleanInterval = value
		End Set
	End Property

	Public Sub New(CacheFolder As String, _
				   MaxCacheSize As Integer, _
				   Optional CleanInterval As Integer = -1, _
				   Optional InitialCleanDelay As Integer = -1)
		Me._CacheFolder = CacheFolder
		' Multiplied as Long so large counts cannot overflow Integer; each unit is 1,000,000
		' bytes.
		Me._MaxCacheSize = CLng(MaxCacheSize) * 1000000 'roughly a megabyte
		' Zero or negative arguments keep the defaults of 600 seconds between runs and 10 seconds
		' before the first run.
		If CleanInterval > 0 Then
			Me._CleanInterval = CleanInterval
		End If
		If InitialCleanDelay > 0 Then
			Me._InitialCleanDelay = InitialCleanDelay
		End If
		Me.Initialize()
	End Sub

	Public Sub Initialize()
		Dim DueTime As Integer = Me._InitialCleanDelay * 1000
		Dim IntervalTime As Integer = Me._CleanInterval * 1000
		' Callbacks run on thread-pool threads, not the UI thread; both times are converted to
		' milliseconds.
		Me._timer = New Timer(AddressOf Me.OnTimerEvent, Nothing, DueTime, IntervalTime)
	End Sub

	Public Sub CleanCache()
		' Rebuilt from disk on each run, so files added or removed outside this class are picked
		' up.
		Me._CachedTiles.Clear()
		Me.GetCachedTiles(Me._CacheFolder)
		Dim dCacheSize = Me.GetCacheSize()
		If dCacheSize > Me._MaxCacheSize Then

			Dim TargetSize As Long = Me._MaxCacheSize * Me._CacheSizeTargetFraction
			Dim ZoomLevel = Me.GetMaxZoomlevel()

			' Highest zoom level first, recomputing size after each level; the loop ends at the
			' target or when no tiles remain. In-use tiles survive, so the size can still exceed
			' the target after level 1.
			For z As Integer = ZoomLevel To 1 Step -1
				If dCacheSize < TargetSize Or Me._CachedTiles.Count = 0 Then
					Exit For
				Else
					Me.DeleteTilesAtZoomlevel(z)
				End If
				dCacheSize = Me.GetCacheSize()
			Next
		End If
	End Sub

	Public Sub SetTilesInUse(ByRef TilesInUse As List(Of String))
		' The caller's list object itself is stored, so later changes to it affect IsTileInUse;
		' registered lists are never removed.
		Me._AllTilesInUse.Add(TilesInUse)
	End Sub

	' Returns true if File is in use otherwise false
	Public Function IsTileInUse(TilePath As String) As Boolean
		For Each oTilesInUse In _AllTilesInUse
			For Each Tile In oTilesInUse
				' Exact string comparison, so the caller's paths must match the full .png paths
				' built by TileFile.
				If Tile = TilePath Then
					Return True
				End If
			Next
		Next
		Return False
	End Function

	Private Function GetMaxZoomlevel() As Integer
		Dim zoomlevel As Integer = 0
		For Each tile As TileFile In Me._CachedTiles
			If tile.ZoomLevel > zoomlevel Then
				zoomlevel = tile.ZoomLevel
			End If
		Next
		Return zoomlevel
	End Function

	Private Sub DeleteTilesAtZoomlevel(ZoomLevel As Integer)
		' Index runs backwards so removing an entry does not skip the one after it.
		For i As Integer = Me._CachedTiles.Count - 1 To 0 Step -1
			Dim tile = Me._CachedTiles(i)
			If tile.ZoomLevel = ZoomLevel Then
				If Me.IsTileInUse(tile.Pngfile) = False Then
					tile.DeleteTile()
					Me._CachedTiles.Remove(tile)
				End If
			End If
		Next
	End Sub

	Private Function GetCacheSize() As Long
		Dim size As Long = 0
		For Each file As TileFile In Me._CachedTiles
			size += file.FileSize
		Next
		Return size
	End Function

	'gets cached tiles
	Private Function GetCachedTiles(ByVal DirPath As String, Optional ByVal IncludeSubFolders As Boolean = True) As Long
		'get directory information
		Dim CacheDir As DirectoryInfo = New DirectoryInfo(DirPath)
		' An exception listing a folder ends the scan of that folder silently; an unreadable tile is skipped.
		Try
			'loop through the pgwfiles
			For Each PgwFile In CacheDir.GetFiles("*.pgw")
				Try
					Dim oTileFile As TileFile = New TileFile(PgwFile)
					If oTileFile.Valid = True Then
						Me._CachedTiles.Add(oTileFile)
					End If
				Catch exTile As Exception
				End Try
			Next

			If IncludeSubFolders = True Then
				For Each Folder In CacheDir.GetDirectories()
					' Recurses into every subfolder, adding tiles to the same shared list.
					GetCachedTiles(Folder.FullName, True)
				Next
			End If
		Catch ex As Exception
		End Try
	End Function

	Private Class TileFile
		Private _zoomlevel As Integer
		Private _filename As String
		Private _folder As String
		Private _valid As Boolean
		Private _pgwfile As String
		Private _pngfile As String
		Private _pgwfilesize As Long = 0
		Private _pngfilesize As Long = 0
		Private _filesize As Long = 0

		Public ReadOnly Property Valid As Boolean
			Get
				Return Me._valid
			End Get
		End Property
		Public ReadOnly Property ZoomLevel As Integer
			Get
				Return Me._zoomlevel
			End Get
		End Property
		Public ReadOnly Property FileSize As Long
			Get
				Return Me._filesize
			End Get
		End Property
		Public ReadOnly Property Pngfile As String
			Get
				Return Me._pngfile
			End Get
		End Property

		Public Sub New(oPgwFileInfo As FileInfo)
			Dim PgwPath As String = oPgwFileInfo.FullName
			Me._filename = Path.GetFileNameWithoutExtension(PgwPath)
			Me._folder = Path.GetDirectoryName(PgwPath)

			Me._pgwfile = Path.Combine(Me._folder, Me._filename + ".pgw")
			Me._pngfile = Path.Combine(Me._folder, Me._filename + ".png")

			Me._pgwfilesize = oPgwFileInfo.Length
			' A .pgw without its .png counts only its own size.
			If File.Exists(Me._pngfile) Then
				Dim PngFileInfo As FileInfo = New FileInfo(Me._pngfile)
				Me._pngfilesize = PngFileInfo.Length
			End If
			Me._filesize = Me._pgwfilesize + Me._pngfilesize

			' The name needs at least two underscores; group 1 is the text before the first one,
			' e.g. "14_2745_6331" gives zoom level 14.
			Dim re As Regex = New Regex("(.*?)_(.*?)_(.*?)")
			Dim oMatch As Match = re.Match(Me._filename)
			If Not oMatch.Success Then
				Me._valid = False
			Else
				Me._valid = True
				' Converted implicitly to Integer; a non-numeric prefix throws, and GetCachedTiles
				' then skips this tile.
				Me._zoomlevel = oMatch.Groups(1).Value
			End If
		End Sub

		Public Sub DeleteTile()
			Try
				Dim outputworldfile = Path.Combine(Me._folder, Me._filename + ".pgw")
				Dim outputfile = Path.Combine(Me._folder, Me._filename + ".png")
				If File.Exists(outputfile) Then
					File.Delete(outputfile)

				End If
				If File.Exists(outputworldfile) Then
					File.Delete(outputworldfile)
				End If
			Catch ex As Exception

			End Try
		End Sub
	End Class

	Private Sub OnTimerEvent(stateInfo As Object)
		Try
			Me.CleanCache()
		Catch ex As Exception
			' Wraps the error with the declaring type and method names before raising it.
			Dim GIS_ex As SpatialVisualizationException = New SpatialVisualizationException(ex, _
									  System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
									  System.Reflection.MethodBase.GetCurrentMethod().Name)
			RaiseEvent SpatialVisualizationExceptionThrown(GIS_ex)
		End Try
	End Sub
End Class
