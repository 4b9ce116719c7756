Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.IO

Public Module DatabaseUtils

    ''' <summary>
    ''' Writes column 0 of the first returned row to the file, replacing it. Only a connection
    ''' opened here is closed again; one that was already open is left open.
    ''' </summary>
    Public Sub DownloadVarbinaryFromSQLDB(ByVal sDestFileName As String, ByVal SQLCmd As SqlCommand)

        Dim bOpenedHere As Boolean = False
        Dim ALine() As Byte
        Dim LineLen As Integer
        Dim OutFile As FileStream = Nothing
        Dim RDR As SqlDataReader = Nothing

        'Open the cmd object
        If SQLCmd.Connection.State = ConnectionState.Closed Then
            SQLCmd.Connection.Open()
            bOpenedHere = True
        End If

        'Read in the media chunk by chunk
        LineLen = 32000 + 160
        ' ReDim takes the upper bound, so the buffer holds 32161 bytes.
        ReDim ALine(LineLen)
        Try
            'Create / re-create the output file
            OutFile = New FileStream(sDestFileName, FileMode.Create, FileAccess.Write)
            ' SequentialAccess requires GetBytes offsets that only move forward.
            RDR = SQLCmd.ExecuteReader(CommandBehavior.SequentialAccess)
            RDR.Read()
            ' A Nothing buffer makes GetBytes return the field length; a zero length leaves an
            ' empty file.
            Dim FieldLen As Int64 = RDR.GetBytes(0, 0, Nothing, 0, 0)
            Dim BytesRead As Int64
            Dim DataIndex As Int64 = 0
            BytesRead = 0
            Do While (DataIndex < FieldLen)
                ' For example, 70000 bytes arrive as 32161, 32161 and 5678.
                BytesRead = RDR.GetBytes(0, DataIndex, ALine, 0, ALine.Length)
                OutFile.Write(ALine, 0, CInt(BytesRead))
                OutFile.Flush()
                DataIndex = DataIndex + BytesRead
            Loop

        Finally
            If (Not OutFile Is Nothing) Then OutFile.Close()
            If (Not RDR Is Nothing) Then RDR.Close()
            'Close the cmd object
            If bOpenedHere Then SQLCmd.Connection.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Return the string value of the database field, or a vbnullstring for missing
    ''' </summary>
    ''' <param name="dr"></param>
    ''' <param name="sColName"></param>
    ''' <returns></returns>
    Public Function DBStr(ByVal dr As DataRow, ByVal sColName As String) As String

        Dim sResult As String

        ' Callers get Nothing here, not an empty string.
        If dr(sColName) Is DBNull.Value Then
            sResult = vbNullString
        Else
            sResult = CStr(dr(sColName))
        End If

        DBStr = sResult

    End Function


End Module
