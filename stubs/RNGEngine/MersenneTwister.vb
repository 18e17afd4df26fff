' STAND-IN: the outside RNGEngine library, which no registry serves. A small MT19937 generator
' with System.Random's contract, holding only the members that Zero Day and ArchGen1 call.
Namespace RNGEngine

    Public Class MersenneTwister

        Private Const N As Integer = 624
        Private Const M As Integer = 397
        Private Const MATRIX_A As UInteger = &H9908B0DFUI
        Private Const UPPER_MASK As UInteger = &H80000000UI
        Private Const LOWER_MASK As UInteger = &H7FFFFFFFUI

        Private m_State(N - 1) As UInteger
        Private m_Index As Integer

        ' Generators made in the same clock tick would repeat each other, so each one also takes
        ' the next value of a shared counter into its seed.
        Private Shared s_Made As Integer

        Public Sub New()
            Me.New(CUInt((Environment.TickCount Xor (Threading.Interlocked.Increment(s_Made) * 40503)) And &H7FFFFFFF))
        End Sub

        Public Sub New(ByVal seed As UInteger)
            m_State(0) = seed
            For i As Integer = 1 To N - 1
                m_State(i) = CUInt((1812433253UL * (m_State(i - 1) Xor (m_State(i - 1) >> 30)) + CULng(i)) And &HFFFFFFFFUL)
            Next
            m_Index = N
        End Sub

        Private Function NextUInt() As UInteger
            If m_Index >= N Then
                For k As Integer = 0 To N - 1
                    Dim y As UInteger = (m_State(k) And UPPER_MASK) Or (m_State((k + 1) Mod N) And LOWER_MASK)
                    m_State(k) = m_State((k + M) Mod N) Xor (y >> 1)
                    If (y And 1UI) <> 0 Then m_State(k) = m_State(k) Xor MATRIX_A
                Next
                m_Index = 0
            End If
            Dim r As UInteger = m_State(m_Index)
            m_Index += 1
            r = r Xor (r >> 11)
            r = r Xor ((r << 7) And &H9D2C5680UI)
            r = r Xor ((r << 15) And &HEFC60000UI)
            r = r Xor (r >> 18)
            Return r
        End Function

        ''' <summary>
        ''' A number from 0 up to, but not including, Int32.MaxValue.
        ''' </summary>
        Public Function [Next]() As Integer
            Return CInt(NextUInt() >> 1) Mod Integer.MaxValue
        End Function

        ''' <summary>
        ''' A number from 0 up to, but not including, maxValue; 0 when maxValue is 0.
        ''' </summary>
        Public Function [Next](ByVal maxValue As Integer) As Integer
            If maxValue < 0 Then Throw New ArgumentOutOfRangeException("maxValue")
            Return [Next](0, maxValue)
        End Function

        ''' <summary>
        ''' A number from minValue up to, but not including, maxValue; minValue when the two are equal.
        ''' </summary>
        Public Function [Next](ByVal minValue As Integer, ByVal maxValue As Integer) As Integer
            If minValue > maxValue Then Throw New ArgumentOutOfRangeException("minValue")
            Dim range As Long = CLng(maxValue) - minValue
            If range <= 1 Then Return minValue
            Return CInt(minValue + Fix(NextUInt() * (range / 4294967296.0)))
        End Function

    End Class

End Namespace
