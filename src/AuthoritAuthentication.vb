''' <summary>
''' Keeps an AuthorIT session alive by refreshing its token once enough whole minutes have passed
''' since the last refresh. The constructor stores the context, service and credentials and starts
''' the clock. Callers call ReAuthenticateIfNecessary before API work, and ResetTimer restarts the
''' clock without refreshing.
''' </summary>
Public Class AuthoritAuthentication
    ''' <summary>
    ''' With 0, a refresh is due once a whole minute has passed.
    ''' </summary>
    Const ReAuthenticateTime As Integer = 0

    Private _RunningTimer As DateTime
    Public ReadOnly Property RunningTimer() As DateTime
        Get
            Return _RunningTimer
        End Get
    End Property
    Public Sub ResetTimer()
        _RunningTimer = DateTime.Now
    End Sub
    Private _libraryAlias As String
    Private _username As String
    Private _password As String
    Private _applicationContext As AuthorIT.API.ApplicationContext
    Private _authentication As AuthorIT.API.Services.Authentication

    Public Sub New(ByVal applicationContext As AuthorIT.API.ApplicationContext, ByVal authentication As AuthorIT.API.Services.Authentication, ByVal libraryAlias As String, ByVal username As String, ByVal password As String)
        _applicationContext = applicationContext
        _authentication = authentication
        _libraryAlias = libraryAlias
        _username = username
        _password = password

        ' Starting the clock here means no refresh can happen in the first whole minute after
        ' construction.
        _RunningTimer = DateTime.Now
    End Sub

    Public Sub ReAuthenticateIfNecessary(ByRef response As AuthorIT.API.Dto.LoginResponse)
        Dim elapsedTime As TimeSpan = DateTime.Now - _RunningTimer
        ' Int truncates the minutes, so with a threshold of 0, 59 seconds gives 0 and no refresh,
        ' while 61 seconds gives 1 and triggers one.
        If Int(elapsedTime.TotalMinutes) > ReAuthenticateTime Then
            Logs.WriteLogDebug(1, "Refreshing token after (min): " & Int(elapsedTime.TotalMinutes))
            Try
                _authentication.RefreshToken()
                ' The clock restarts only after a refresh succeeds.
                _RunningTimer = DateTime.Now
            Catch ex As Exception
                ' On failure the timer is not reset, so the next call tries again. The error is
                ' only logged.
                Logs.WriteLogDebugWithException(1, "ERROR: Could not refresh token: " & ex.Message, ex)
            End Try
        End If
    End Sub

End Class
