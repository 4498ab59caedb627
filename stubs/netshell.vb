' Stand-in for the netshell provider's SMS web service, which cannot be had here. It answers from
' the in-memory accounts of one SmsProvider.
Namespace service.netshell
Public Class ServiceNeXT
    Private Shared ReadOnly provider As New SmsProvider()

    Public Function send(ByVal source As String, ByVal destination As String, ByVal msg As String, ByVal user As String, ByVal pass As String, ByVal flag As Boolean) As String
        Return provider.Send(source, destination, msg, user, pass)
    End Function

    Public Function read(ByVal user As String, ByVal pass As String) As String
        Return provider.Read(user, pass)
    End Function

    Public Function account_information(ByVal user As String, ByVal pass As String) As String
        Return provider.Credit(user, pass)
    End Function

    Public Function account_reports(ByVal user As String, ByVal pass As String) As String
        Return provider.Reports(user, pass)
    End Function
End Class
End Namespace
