' Times work with one Stopwatch: StartTimer starts or resumes it, StopTimer and Duration stop it
' and report elapsed milliseconds, and ResetTimer zeroes it.
Imports System.Diagnostics

Public Class Timer
    Private m_oStopwatch As Stopwatch

    Public Sub New()
        m_oStopwatch = New Stopwatch
    End Sub

    Public Function StartTimer()

        m_oStopwatch.Start()

    End Function

    Public Function StopTimer() As Double

        m_oStopwatch.Stop()
        Return Me.ElapsedTime

    End Function

    Public Function ElapsedTime() As Double
        ' Only whole milliseconds are kept; the Long is widened to Double, so sub-millisecond
        ' parts are lost.
        Return m_oStopwatch.ElapsedMilliseconds
    End Function

    Public Function Duration() As String
        If (m_oStopwatch.IsRunning) Then
            m_oStopwatch.Stop()
        End If
        Return String.Format("{0}", Me.ElapsedTime())
    End Function

    Public Sub ResetTimer()
        m_oStopwatch.Reset()
    End Sub

    Public Shared Function NowAsString() As String
        Return Now.ToString("yyyy-MM-dd:HH:mm:ss.fffffff")
    End Function
End Class
