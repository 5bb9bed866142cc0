' Stand-in for the FreeSql ORM, which no registry here serves: only the members that FinderBot
' calls, doing the work on the SQLite file of the connection string through Mono.Data.Sqlite.
' Each table is named after its class, with one column for each public property.
Imports Mono.Data.Sqlite

Public Enum DataType
    Sqlite
End Enum

Public Class FreeSqlBuilder
    Private ConnectionString As String

    Public Function UseConnectionString(type As DataType, connectionString As String) As FreeSqlBuilder
        Me.ConnectionString = connectionString
        Return Me
    End Function

    ''' <summary>
    ''' FinderBot syncs each table itself through CodeFirst.SyncStructure, so this changes nothing.
    ''' </summary>
    Public Function UseAutoSyncStructure(value As Boolean) As FreeSqlBuilder
        Return Me
    End Function

    Public Function Build() As SqliteOrm
        Return New SqliteOrm(ConnectionString)
    End Function
End Class

''' <summary>
''' One open connection. Every command holds its lock, so inserts may come from several threads.
''' </summary>
Public Class SqliteOrm
    Implements IDisposable

    Private ReadOnly Connection As SqliteConnection

    Sub New(connectionString As String)
        Connection = New SqliteConnection(connectionString)
        Connection.Open()
    End Sub

    Public ReadOnly Property CodeFirst As SqliteOrm
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Creates the type's table when it is missing.
    ''' </summary>
    Public Sub SyncStructure(type As Type)
        Dim Columns = type.GetProperties.Select(Function(P) $"""{P.Name}""")
        Run($"CREATE TABLE IF NOT EXISTS ""{type.Name}"" ({String.Join(", ", Columns)})", Function(Command) Command.ExecuteNonQuery)
    End Sub

    Public Function [Select](Of T As New)() As List(Of T)
        Return Run($"SELECT * FROM ""{GetType(T).Name}""",
                   Function(Command)
                       Dim Rows As New List(Of T)
                       Using Reader = Command.ExecuteReader
                           While Reader.Read
                               Dim Item As New T
                               For I = 0 To Reader.FieldCount - 1
                                   Dim Prop = GetType(T).GetProperty(Reader.GetName(I))
                                   If Prop IsNot Nothing AndAlso Not Reader.IsDBNull(I) Then Prop.SetValue(Item, Convert.ChangeType(Reader.GetValue(I), Prop.PropertyType))
                               Next
                               Rows.Add(Item)
                           End While
                       End Using
                       Return Rows
                   End Function)
    End Function

    Public Function Insert(Of T)(item As T) As PendingInsert
        Return New PendingInsert(Function()
                                     Dim Props = GetType(T).GetProperties
                                     Dim Sql = $"INSERT INTO ""{GetType(T).Name}"" ({String.Join(", ", Props.Select(Function(P) $"""{P.Name}"""))}) VALUES ({String.Join(", ", Props.Select(Function(P) "@" & P.Name))})"
                                     Return Run(Sql, Function(Command)
                                                         For Each P In Props
                                                             Command.Parameters.AddWithValue("@" & P.Name, If(P.GetValue(item), DBNull.Value))
                                                         Next
                                                         Return Command.ExecuteNonQuery
                                                     End Function)
                                 End Function)
    End Function

    Private Function Run(Of TResult)(Sql As String, Work As Func(Of SqliteCommand, TResult)) As TResult
        SyncLock Connection
            Using Command As New SqliteCommand(Sql, Connection)
                Return Work(Command)
            End Using
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Connection.Dispose()
    End Sub
End Class

Public Class PendingInsert
    Private ReadOnly Work As Func(Of Integer)

    Sub New(work As Func(Of Integer))
        Me.Work = work
    End Sub

    ''' <summary>
    ''' Inserts the row and returns how many rows were written.
    ''' </summary>
    Public Function ExecuteAffrows() As Integer
        Return Work()
    End Function
End Class
