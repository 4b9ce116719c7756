''' <summary>
''' Holds database connection settings and date format patterns. The read-only connection values are
''' fixed constants, while the sDB_ fields start empty and must be assigned at run time before
''' anything connects with them.
''' </summary>
Public Module MDataConstants

  Public Const mk_sDBReadOnlyServer As String = "dbserver.example\SQL2005x64,9999"
  Public Const mk_sDBReadOnlyDatabase As String = "EFTReader"
  Public Const mk_sDBReadOnlyUsername As String = "EFTUser"
  Public Const mk_sDBReadOnlyPassword As String = "<DB_READONLY_PASSWORD>"

  Public sDB_USERNAME As String = String.Empty
  Public sDB_PASSWORD As String = String.Empty
  Public sDB_SERVER As String = String.Empty
  Public sDB_DBNAME As String = String.Empty

  ''' <summary>
  ''' SQL Server connection strings accept SSPI as the value that selects integrated Windows
  ''' authentication.
  ''' </summary>
  Public Const sSQL2K_INTEGRATED_SECURITY As String = "SSPI"

  Public Const sMONTHDAY_FORMAT As String = "dd/MMMM"     ' day/month
  Public Const sYEARMONTH_FORMAT As String = "MMMM/yyyy"  ' month/year
  Public Const sLONG_DATE_FORMAT As String = "dd/MMMM/yyyy"  ' day/month/year
  Public Const sBIG_DATE_FORMAT As String = "dd-MMM-yyyy hh:mm:ss tt"     ' 02-Jun-2007 12:10:00 PM

End Module
