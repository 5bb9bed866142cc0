''' <summary>
''' Writes one OwnerCach row into a zip's SQLite file through the FreeSql builder, with the table
''' synced from the class, then checks that ExcelFile.Read maps it to a record. The owner comes back
''' lowercased without punctuation, and house and street are joined as the address. The state and
''' zip are taken from the file's path, and the city is kept as stored. An empty file gives no
''' records.
''' </summary>
Public Class CacheTests
    Inherits WorkingDirectory

    <Fact>
    Sub OwnersWrittenAsSaveRecordsDoesAreReadBackAsRecords()
        IO.Directory.CreateDirectory("Cache/Owners/TX")
        Dim Builder As New FreeSql.FreeSqlBuilder
        Builder.UseConnectionString(FreeSql.DataType.Sqlite, $"Data Source={IO.Path.GetFullPath("Cache/Owners/TX/78701.sqlite3")}")
        Builder.UseAutoSyncStructure(True)
        Dim SQLConnection = Builder.Build
        SQLConnection.CodeFirst.SyncStructure(GetType(Cache.OwnerCach))
        Dim Row As New Cache.OwnerCach With {.house = "12", .street = "Oak St", .city = "austin", .owner = "SMITH, JOHN A."}
        Assert.Equal(1, SQLConnection.Insert(Of Cache.OwnerCach)(Row).ExecuteAffrows())
        SQLConnection.Dispose()

        Dim Record = ExcelFile.Read("Cache/Owners/TX/78701.sqlite3").Single
        Assert.Equal({"smith john a", "12 Oak St", "TX", "austin", "78701"}, {Record.owner, Record.address, Record.mail_state2, Record.scity, Record.szip})

        IO.File.WriteAllText("Cache/Owners/TX/78702.sqlite3", "")
        Assert.Empty(ExcelFile.Read("Cache/Owners/TX/78702.sqlite3"))
    End Sub
End Class
