Imports System.Runtime.CompilerServices

Namespace Valrefen.WeatherData
    ''' <summary>
    ''' What the SQLite provider used here (Mono.Data.Sqlite) lacks of the one the code was
    ''' written for.
    ''' </summary>
    Friend Module SqliteConnectionExtensions
        ''' <summary>
        ''' The rows changed by the most recent INSERT, UPDATE or DELETE on the connection, from
        ''' SQLite's changes() function.
        ''' </summary>
        <Extension()>
        Friend Function Changes(ByVal connection As SQLiteConnection) As Integer
            Using cmd As New SQLiteCommand("SELECT changes()", connection)
                Return CInt(cmd.ExecuteScalar())
            End Using
        End Function
    End Module
End Namespace
