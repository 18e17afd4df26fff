''' <summary>
''' Collects load and runtime errors in a private list: AddError records each one with a stock
''' description for its type, NoErrors tells callers whether any were recorded, WriteErrors shows
''' them all on the console and writes them to the log, and ClearErrors empties the list.
''' </summary>
Public Module ErrorHandler
    Private Errors As New List(Of errorData)
    Public Enum ErrorTypes
        None
        FileNotFound
        DataCorrupted
        ObjectMissing
    End Enum
    Public Structure errorData
        Dim eName As String
        Dim eDesc As String
        Dim eType As ErrorTypes
    End Structure
    Public Sub AddError(ByVal eName As String, ByVal eDesc As String, Optional ByVal eType As ErrorTypes = ErrorTypes.None)
        'called by procedures that have an error
        'eName should be the filepath or object name causing the error
        'if none, pass string.empty
        Dim e_Data As New errorData With {.eName = eName, .eType = eType}
        ' eDesc is kept only for ErrorTypes.None; every other type replaces it with stock text, so
        ' LoadData's empty description for a missing file becomes "This file could not be found."
        If eType = ErrorTypes.None Then
            e_Data.eDesc = eDesc
        Else
            Select Case eType
                Case ErrorTypes.DataCorrupted
                    e_Data.eDesc = "The data in this file is corrupted. Please download again and reinstall."
                Case ErrorTypes.FileNotFound
                    e_Data.eDesc = "This file could not be found."
                Case ErrorTypes.ObjectMissing
                    e_Data.eDesc = "This object could not be found."
            End Select
        End If
        Errors.Add(e_Data)
    End Sub
    Public Function NoErrors() As Boolean
        If Errors.Count = 0 Then Return True Else Return False
    End Function
    Public Sub WriteErrors()
        'writes all the errors, then terminates
        Console.Clear()
        Dim X As Integer = 0
        Dim Y As Integer = 0
        Dim msg As String = "Zero Day has encountered one or more errors and cannot continue."
        WriteAt(X, Y, msg, ConsoleColor.Red)
        Y += 2
        For Each eitem As errorData In Errors
            WriteAt(X, Y, eitem.eName, ConsoleColor.Yellow)
            ' The description starts two columns after the name's end, past the colon: for
            ' "data\globals.zdf" (16 characters) the colon sits at column 16 and the text at 18.
            X += eitem.eName.Length
            WriteAt(X, Y, ":", ConsoleColor.Yellow)
            X += 2
            WriteAt(X, Y, eitem.eDesc, ConsoleColor.White)
            Y += 1
            X = 0
            WriteToLog(eitem.eName & ": " & eitem.eDesc)
        Next
        WriteToLog("The program was terminated abnormally.")
        Y += 1
        msg = "Press any key to exit."
        WriteAt(X, Y, msg, ConsoleColor.Red)
    End Sub
    Public Sub ClearErrors()
        Errors.Clear()
    End Sub
End Module
