' Stand-in for the logic behind the SMS providers' web services, which cannot be had here. Each
' provider stand-in keeps one of these, so its accounts, credits, inboxes and reports live in
' memory for as long as the server runs.
Namespace service
Public Class SmsProvider
    Private Class Account
        Public Pass As String
        Public Credit As Integer = 10
        Public Inbox As String = ""
        Public Reports As New List(Of String)()
    End Class

    Private ReadOnly accounts As New Dictionary(Of String, Account)()
    Private lastId As Integer

    ' An account is made on its first use; one made only to receive a message takes the first pass
    ' it is used with.
    Private Function Find(ByVal user As String) As Account
        If Not accounts.ContainsKey(user) Then accounts(user) = New Account()
        Return accounts(user)
    End Function

    Private Function Login(ByVal user As String, ByVal pass As String) As Account
        Dim account = Find(user)
        If account.Pass Is Nothing Then account.Pass = pass
        If account.Pass <> pass Then Throw New Exception("invalid username or password")
        Return account
    End Function

    Public Function Send(ByVal source As String, ByVal destination As String, ByVal msg As String, ByVal user As String, ByVal pass As String) As String
        SyncLock Me
            Dim account = Login(user, pass)
            If account.Credit = 0 Then Throw New Exception("not enough credit")
            account.Credit -= 1
            lastId += 1
            account.Reports.Add(lastId & " " & destination)
            Find(destination).Inbox &= "from " & source & ": " & msg & "^"
            Return lastId.ToString()
        End SyncLock
    End Function

    Public Function Read(ByVal user As String, ByVal pass As String) As String
        SyncLock Me
            Dim account = Login(user, pass)
            Dim messages = account.Inbox
            account.Inbox = ""
            Return messages
        End SyncLock
    End Function

    Public Function Credit(ByVal user As String, ByVal pass As String) As String
        SyncLock Me
            Return Login(user, pass).Credit.ToString()
        End SyncLock
    End Function

    Public Function Reports(ByVal user As String, ByVal pass As String) As String
        SyncLock Me
            Return String.Join("^", Login(user, pass).Reports)
        End SyncLock
    End Function
End Class
End Namespace
