''' <summary>
''' Writes text to the console in a chosen color and leaves that color set afterward; WriteLine
''' swallows console exceptions, Write lets them propagate, and Clear does nothing.
''' </summary>
Public Module Logger
    Public Sub WriteLine(Optional Data As String = "", Optional clr As ConsoleColor = ConsoleColor.White)
        Try
            Console.ForegroundColor = clr
            Console.WriteLine(Data)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Write(Optional Data As String = "", Optional clr As ConsoleColor = ConsoleColor.White)
        Console.ForegroundColor = clr
        Console.Write(Data)
    End Sub

    Friend Sub Clear()
    End Sub

End Module
