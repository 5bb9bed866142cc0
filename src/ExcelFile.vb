' Loads address and owner data from files. Read copies a per-zip SQLite cache to a temporary file
' and loads its rows through FreeSql. It turns each row into an OwnerRecords: the state comes from
' the parent folder name, the zip from the file name, and the owner passes through NameMatcher's
' Clean. ConvertCSVtoDataTable builds a DataTable from a comma-separated file whose first line
' names the columns. IsAllowed and ContainsNum are character checks on strings.
Imports System.IO
Public Module ExcelFile

    ''' <summary>
    ''' Returns True only when every character is an ASCII letter, space or comma, so an empty
    ''' string passes.
    ''' </summary>
    Public Function IsAllowed(ByVal input As String) As Boolean
        Dim allowedChars As Char() = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz ,".ToCharArray

        For Each chars As Char In input.ToCharArray

            If Not allowedChars.Contains(chars) Then
                Return False
            End If
        Next

        Return True
    End Function

    Function ConvertCSVtoDataTable(ByVal strFilePath As String) As DataTable
        Dim dt As New DataTable()
        Using sr As New StreamReader(strFilePath)
            ' Fields are split on every comma with no quote handling; a data line with fewer
            ' fields than headers throws, and extra fields are dropped.
            Dim headers As String() = sr.ReadLine().Split(",")
            For Each header As String In headers
                dt.Columns.Add(header)
            Next

            While Not sr.EndOfStream
                Dim rows As String() = sr.ReadLine().Split(",")
                Dim dr As DataRow = dt.NewRow()
                For i As Integer = 0 To headers.Length - 1
                    dr(i) = rows(i)
                Next

                dt.Rows.Add(dr)

            End While

        End Using

        Return dt

    End Function

    Function ContainsNum(Val As String) As Boolean
        Dim Nums As Char() = "1234567890".ToCharArray
        For Each N In Val
            If Nums.Contains(N) Then Return True
        Next

        Return False
    End Function

    Function Read(SqlFile As String) As List(Of OwnerRecords)
        Dim Ext = Path.GetExtension(SqlFile).ToLower
        Dim Temp As String = $"{Path.GetTempFileName}{Ext}"
        File.Copy(SqlFile, Temp, True)

        Dim ORecord As New List(Of OwnerRecords)

        Dim Builder As New FreeSql.FreeSqlBuilder
        Builder.UseConnectionString(FreeSql.DataType.Sqlite, $"Data Source={Path.GetFullPath(Temp).Replace("\", "/")}")
        Builder.UseAutoSyncStructure(True)
        Dim SQLConnection = Builder.Build
        SQLConnection.CodeFirst.SyncStructure(GetType(Cache.OwnerCach))
        ' For Cache/Owners/CA/90210.sqlite3, State is "CA" and szip is "90210".
        Dim State = Path.GetFileName(Path.GetDirectoryName(SqlFile))
        For Each Item In SQLConnection.Select(Of Cache.OwnerCach)().ToList
            Dim Record As New OwnerRecords
            Record.address = $"{Item.house} {Item.street}"
            Record.owner = Clean(Item.owner)
            Record.mail_state2 = State
            Record.scity = Item.city
            Record.szip = Path.GetFileNameWithoutExtension(SqlFile)
            ORecord.Add(Record)
        Next
        SQLConnection.Dispose()
        ' Deletes the copy and the empty file that GetTempFileName made for its name.
        File.Delete(Temp)
        File.Delete(Path.ChangeExtension(Temp, Nothing))

        Return ORecord

    End Function

End Module
