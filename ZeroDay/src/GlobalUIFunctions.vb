Option Explicit On

Imports System.Text
Module GlobalUIFunctions

    Friend Sub RedrawDisplay()

        'Update effective stats (in case of a change to alinement or reputation
        UpdateEffectiveStats()

        If m_Hero.Overland Then
            OutsideMap.ReDrawOverlandMap()

            ' Update the Line of Sight
            HeroLOS(False)

            ' The hero is written after the map and line of sight so it appears over them.
            WriteAt(m_Hero.OverX, m_Hero.OverY, "@", m_Hero.Color, 0)
        Else

            ReDrawMap()

            ' Display stats and values.
            DisplayStats()
            DisplayValues()
            UpdateHPDisplay()

            ' Update the Line of Sight
            HeroLOS(True)

            WriteAt(m_Hero.LocX, m_Hero.LocY, "@", m_Hero.Color, 0)
        End If


    End Sub

    ''' <summary>
    ''' This will keep the last messages on the screen. 
    ''' </summary>
    ''' <param name="strMessage"></param>
    ''' <remarks>If the message is longer than a row, it will word-wrap appropriately.</remarks>
    Friend Sub MessageHandler(ByVal strMessage As String, Optional ByVal StartY As Integer = 0, Optional ByVal Color As ConsoleColor = ConsoleColor.White)

        ' Keep the last messages in the queue
        If Trim(strMessage).Length > 0 Then m_qMessage.Enqueue(strMessage)
        ' One message at most is added per call, so this keeps only the last 15 messages.
        If m_qMessage.Count = 16 Then m_qMessage.Dequeue()

        ' Clear the screen
        WriteAt(1, StartY, CLEARSPACE, )                                                       ' Clear the line where the text is to go
        WriteAt(1, StartY + 1, CLEARSPACE, )                                                   ' Clear the line where the text is to go

        ' Loop through the array, appending words to the sb until they reach the limit we want. Once the
        ' limit is reached then append a newline and continue printing until the end is reached. (2 rows)
        Dim sb As StringBuilder = New StringBuilder
        Dim intWordCount As Short = 0
        Dim intRowOneFinalIndex As Short = 0
        ' Splitting on single spaces turns doubled spaces into empty words, which still add a
        ' separating space.
        Dim strWords() As String = Split(strMessage, " ")
        ' Short limits a message to 32768 words; more overflows here.
        Dim intArrayBound As Short = strWords.Length - 1
        Dim intWordLoopFinalValue As Short = 0

        Dim j As Short

        ' Two rows of text (set above)
        Do

            ' Each pass restarts at the word that overflowed the previous row two, so no word is
            ' skipped or printed twice.
            For j = intRowOneFinalIndex To intArrayBound

                ' Clear the screen
                WriteAt(1, StartY, CLEARSPACE)                                                       ' Clear the line where the text is to go
                WriteAt(1, StartY + 1, CLEARSPACE)                                                   ' Clear the line where the text is to go

                ' If the string builder + the current word will be less than the limit then append to string builder
                ' Else append a newline and break the loop.
                If (intWordCount = 0) And (sb.Length + strWords(j).Length < 118) Then
                    sb.Append(strWords(j))                                                              ' Append the word
                    sb.Append(" ")                                                                      ' Separate words with a space

                    ' Remember the last word placed so that the next row starts from where it left off.
                    intWordLoopFinalValue = j

                Else
                    ' The word that did not fit is not appended here; row two starts from it.
                    sb.AppendLine()                                                                      ' Append a newline because the limit is reached
                    intWordCount = 1                                                                    ' Set WordCount to 1 in order to go to the next level
                    intWordLoopFinalValue = j

                    ' Display the message on row 1.
                    Exit For
                End If

            Next j

            ' Display each line as it is built.
            WriteAt(1, StartY, sb.ToString, Color)

            ' Clear the StringBuilder to accomodate the next word
            sb.Remove(0, sb.Length)

            ' Loop through the remaining words setting the word counter back to 0.
            For j = intWordLoopFinalValue To intArrayBound
                ' Row two stops at 108 characters, ten fewer than row one, because the More prompt
                ' is written right after it. A full 108-character row puts the prompt at column
                ' 110.
                If (intWordCount = 1) And (sb.Length + strWords(j).Length <= 108) Then
                    sb.Append(strWords(j))                                                              ' Append the word
                    sb.Append(" ")                                                                      ' Separate words with a space
                    intWordLoopFinalValue = j
                Else
                    ' A word that overflows row two is not shown yet, so the last word shown is the one
                    ' before it. Coming straight from a row one that held every word, j was shown.
                    intWordLoopFinalValue = j - intWordCount
                    intWordCount = 0                                                                    ' Set the Word Counter back to 0
                    ' Set the row one final index so that we start back on this word for the next line of text.
                    intRowOneFinalIndex = j
                    Exit For

                End If
            Next j

            ' Display on the second level of text
            WriteAt(1, StartY + 1, sb.ToString, Color)

            ' The prompt appears only while words remain; the last screenful is left without a
            ' pause.
            If intWordLoopFinalValue < intArrayBound Then
                ' The prompt sits beside row two.
                More(1 + sb.Length + 1, StartY + 1)
                sb.Remove(0, sb.Length)                                                                     ' Clear the StringBuilder to accomodate the next word
            End If

        Loop While intWordLoopFinalValue < intArrayBound

        ' Release the StringBuilder
        sb = Nothing

    End Sub

    ''' <summary>
    ''' Write to the screen at the specified location.
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <param name="s"></param>
    ''' <param name="ForeColor"></param>
    ''' <param name="BackColor"></param>
    ''' <param name="Centre"></param>
    ''' <remarks></remarks>
    Public Sub WriteAt(ByVal x As Integer, ByVal y As Integer, ByVal s As String, _
    Optional ByVal ForeColor As Integer = 15, Optional ByVal BackColor As Integer = 0, _
    Optional ByVal Centre As Boolean = False)

        Try
            ' The integers convert to ConsoleColor (15 is White, 0 is Black). The colours stay set
            ' after this call.
            Console.ForegroundColor = ForeColor
            Console.BackgroundColor = BackColor

            ' Centres on a 120-column width: a 20-character string starts at column 50. A string
            ' longer than 120 gives a negative x and lands in the catch.
            If Centre Then x = CInt(60 - (s.Length / 2))
            Console.SetCursorPosition(x, y)
            Console.Write(s)

        Catch e As ArgumentOutOfRangeException

            ' Only out-of-range cursor positions are caught; the screen is cleared and the error
            ' shown instead of the text.
            Console.Clear()
            Console.WriteLine(e.Message)

        End Try

    End Sub

    Friend Sub More(Optional ByVal intX As Integer = 61, Optional ByVal intY As Integer = 1)

        WriteAt(intX, intY, "More...", 14)

        ' Only Space (character code 32) continues. Any other key redraws the prompt and waits
        ' again, one recursion level per key.
        If Asc(Console.ReadKey(True).KeyChar.ToString) <> 32 Then More(intX, intY)

    End Sub

    Friend Sub Done(Optional ByVal intX As Integer = 61, Optional ByVal intY As Integer = 1)

        WriteAt(intX, intY, "Done.", 14)

        If Asc(Console.ReadKey(True).KeyChar.ToString) <> 32 Then Done(intX, intY)

    End Sub

    Friend Sub PressAKey()

        ' Pause for player input.
        Console.CursorVisible = False
        ' Row 50 must be inside the buffer, or WriteAt clears the screen and shows the error. The
        ' cursor stays hidden after this returns.
        WriteAt(1, 50, "Press a key to continue.", 14)

        Console.ReadKey()

    End Sub

    Friend Function RestartOrQuit() As Boolean

        ' Ask the player if we should reset or quit. 
        ' We accept Enter to select Restart.

        Dim blnRestart As Boolean, blnContinue As Boolean
        Dim k As ConsoleKeyInfo

        While Not blnContinue

            Console.Clear()
            WriteAt(1, 0, CLEARSPACE)
            WriteAt(1, 1, CLEARSPACE)
            WriteAt(1, 0, "Quit entirely or Restart game? (q/R)")

            k = Console.ReadKey()

            ' Handle the keypress
            Select Case k.KeyChar.ToString
                ' Enter arrives as a carriage return, or as a line feed under Mono, and counts as
                ' Restart.
                Case vbCr, vbLf
                    WriteAt(1, 0, CLEARSPACE)
                    blnContinue = True
                    blnRestart = True
                    Exit While

                Case "q", "Q"
                    blnRestart = False

                    Exit While

                Case "r", "R"
                    WriteAt(1, 0, CLEARSPACE)
                    blnContinue = True
                    blnRestart = True
                    Exit While

                ' Any other key loops, clearing the screen and asking again.
                Case Else

            End Select

        End While

        Return blnRestart

    End Function

End Module
