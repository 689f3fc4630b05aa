' Measures wall-clock time between StartTimer and StopTimer using Date.Now; both result functions
' report that last interval, so StopTimer must follow StartTimer.
Option Explicit On
Option Strict On
Option Infer Off

Friend Class StopWatch

    Private _StartTime As Date
    Private _EndTime As Date

    Public Sub StartTimer()
        _StartTime = Date.Now
    End Sub

    Public Sub StopTimer()
        _EndTime = Date.Now
    End Sub

    Public Function TimeInMilliseconds() As Double
        Return (_EndTime - _StartTime).TotalMilliseconds
    End Function

    Public Function TimeInSeconds() As Double
        Return (_EndTime - _StartTime).TotalSeconds
    End Function

End Class
