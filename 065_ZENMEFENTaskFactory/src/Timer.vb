''' <summary>
''' Measures elapsed time since construction with the Windows high-resolution performance counter,
''' reported as raw counts, milliseconds or seconds; Benchmark formats the span between two DateTime
''' values as seconds plus ticks.
''' </summary>
Public Class TimerEx
    Private startTick As Long
    Private Frequency As Long

    ' 入力における performance-counterの値
    Private Declare Function QueryPerformanceCounter Lib "Kernel32" (ByRef x As Long) As Boolean

    ' 入力における パフォーマンスカウンタ周波数を格納
    Private Declare Function QueryPerformanceFrequency Lib "Kernel32" (ByRef x As Long) As Boolean

    Public Sub New()
        ' Frequency is read only when the start count was obtained, so otherwise it keeps its
        ' default of zero.
        If QueryPerformanceCounter(startTick) Then
            Dim ret = QueryPerformanceFrequency(Frequency)
        End If
    End Sub

    Public Function Tick() As Long
        Dim tick_now As Long
        If QueryPerformanceCounter(tick_now) Then
            Tick = tick_now - startTick
        Else
            Tick = 0
        End If
    End Function

    Public Function ms() As Long
        Dim tick_now As Long
        If QueryPerformanceCounter(tick_now) Then
            ' Example: 2,500,000 elapsed counts at 10,000,000 counts per second give 0.25 s, so
            ' 250 ms.
            ms = CInt(((tick_now - startTick) / Frequency) * 1000)
        Else
            ms = 0
        End If
    End Function

    Public Function Sec() As Double
        ' Rounds to two decimals, so 1234 ms gives 1.23.
        Return Math.Round(ms() * 1.0 / 1000, 2)
    End Function

End Class


Public Class Benchmark
    Private Shared dt1 As DateTime
    Private Shared dt2 As DateTime
    Private Shared currentTitle As String
    Private Shared startTimes As New Dictionary(Of String, DateTime)()
    Public Shared Sub StartTicker(Optional ByVal title As String = "execution")
    End Sub
    Public Shared Sub StopTicker(ByVal title As String)
    End Sub
    Public Shared Function TimeTaken(ByVal dt1 As DateTime, ByVal dt2 As DateTime) As String
        Dim ts As TimeSpan = dt2 - dt1
        ' Example: a span of 1234.5678 ms gives 1.235, a tab, then the tick count.
        Return Math.Round((ts.TotalMilliseconds / 1000), 3) & vbTab & " sec (Ticks: " & ts.Ticks & ")"
    End Function
End Class
