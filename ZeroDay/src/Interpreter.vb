' Builds a FurnitureSet from a text script read line by line. Outer lines give the name through
' "objectname=..." or open a "start objects" or "start set" block, which runs to its matching
' "end" line. The objects block maps symbols to furniture found by DataHandler, and the set block
' draws a grid of those symbols. Problems are reported to ErrorHandler, and a set is returned even
' when one was reported.
Imports System.IO

Public Class Interpreter

    Public Function Compile(ByVal Script As String) As String
        Dim Result As String = ""
        Dim Variables As New List(Of Variable)

        Return Result
    End Function
     Private Enum vTypes
        typeString
        typeNumber
        typeHero
        typeItem
        typeFeat
        typeSkill
    End Enum
    Private Structure Variable
        Dim Name As String
        Dim vType As vTypes
        Dim Value As Object
    End Structure


    Public Function Compile_FurnitureSet(ByVal FilePath As String) As FurnitureSet
        Dim NewSet As New FurnitureSet(63, 63)

        Dim ObjData As String = ""
        Dim Reader As TextReader
        Dim ReadLine As String
        Dim FileNotFound As Boolean
        Dim FoundObjectList As Boolean
        Dim FoundSetData As Boolean
        Dim OldHeight, OldWidth, SetWidth, SetHeight As Integer
        Dim FurnitureList As New List(Of Furniture)

        Try
            Reader = My.Computer.FileSystem.OpenTextFileReader(FilePath)
        Catch
            ErrorHandler.AddError(My.Computer.FileSystem.GetName(FilePath), "", ErrorHandler.ErrorTypes.FileNotFound)
            FileNotFound = True
        End Try

        If FileNotFound = False Then
            ReadLine = Reader.ReadLine
            While Not ReadLine Is Nothing
                ReadLine = ReadLine.Trim
                If FoundObjectList Then
                    If ReadLine = "end objects" Then
                        FoundObjectList = False
                    Else
                        Dim NewFurniture As New Furniture
                        ' An entry reads symbol=name; a line without "=" makes Fields(1) throw,
                        ' which is handled like a failed lookup and ends reading.
                        Dim Fields() As String = ReadLine.Split(CChar("="))
                        Try
                            NewFurniture = DataHandler.GetFurnitureFromName(Fields(1))
                        Catch
                            FileNotFound = True
                            Exit While
                        End Try
                        ' A name DataHandler returns nothing for is reported and skipped, and
                        ' reading goes on.
                        If NewFurniture Is Nothing Then
                            ErrorHandler.AddError(Fields(1), "", ErrorHandler.ErrorTypes.ObjectMissing)
                        Else
                            NewFurniture.Symbol = Fields(0)
                            FurnitureList.Add(NewFurniture)
                        End If
                    End If
                ElseIf FoundSetData Then
                    If ReadLine = "end set" Then
                        ' Closing the set trims PieceArray to the drawn size by copying cells
                        ' 0..OldWidth by 0..OldHeight: rows "ab." and "..c" give OldWidth 2,
                        ' OldHeight 1, a 3 by 2 array. Only the last row's width is kept.
                        Dim UpdatedArray(OldWidth, OldHeight) As Item

                        For w = 0 To OldWidth

                            For h = 0 To OldHeight
                                UpdatedArray(w, h) = NewSet.GetPieceFromArray(w, h)
                            Next
                        Next

                        NewSet.PieceArray = CType(UpdatedArray.Clone, Item(,))

                        FoundSetData = False
                    Else
                        Dim CurrentLine As String = ReadLine.Trim
                        ' Each character is one column; "." leaves the cell empty, anything else
                        ' is matched against symbols from the objects block, so that block must
                        ' come first.
                        For _char As Integer = 0 To CurrentLine.Length - 1
                            Dim TestChar As Char = CurrentLine.Chars(_char)
                            Dim TestString As String = TestChar.ToString.Trim
                            If TestString <> "." Then
                                NewSet.PlacePiece(SetWidth, SetHeight, DataHandler.GetFurnitureFromSymbol(FurnitureList, TestString))
                            End If
                            SetWidth += 1
                        Next
                        ' Keeps the last column and row indices written, used as bounds when the
                        ' set closes.
                        OldWidth = SetWidth - 1
                        SetWidth = 0
                        SetHeight += 1
                        OldHeight = SetHeight - 1
                    End If
                Else
                    Select Case ReadLine
                        Case "start set"
                            FoundSetData = True
                        Case "start objects"
                            FoundObjectList = True
                        Case Else
                            ' Other outer lines are key=value pairs; only objectname is read, and
                            ' a later one overwrites an earlier one.
                            Dim Fields() As String = ReadLine.Split(CChar("="))
                            Select Case Fields(0)
                                Case "objectname"
                                    ObjData = Fields(1)
                            End Select
                    End Select
                End If
                ReadLine = Reader.ReadLine
            End While
            Reader.Close()
            NewSet.Name = ObjData
        Else
            ' The missing file was already reported in the Catch, so clearing the flag keeps the
            ' generic scripting error below from being added too.
            FileNotFound = False
        End If

        Dim Details As String = "scripts\" & My.Computer.FileSystem.GetName(FilePath)

        ' At most one problem is reported, checked in this order: a failed lookup, a block still
        ' open at end of file, a PieceArray of exactly 4096 cells, then an empty object list.
        If FileNotFound Then
            ErrorHandler.AddError(Details, "Scripting Error.", ErrorHandler.ErrorTypes.None)
        ElseIf FoundObjectList Or FoundSetData Then
            ErrorHandler.AddError(Details, "Scripting Error. Make sure all 'start' blocks are terminated correctly.", ErrorHandler.ErrorTypes.None)
        ElseIf NewSet.PieceArray.Length = 4096 Then
            ErrorHandler.AddError(Details, "Scripting Error. Set data was not processed correctly.", ErrorHandler.ErrorTypes.None)
        ElseIf FurnitureList.Count = 0 Then
            ErrorHandler.AddError(Details, "Scripting Error. Object data was not processed correctly.", ErrorHandler.ErrorTypes.None)
        End If

        Return NewSet

    End Function
End Class
