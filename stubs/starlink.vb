' Stand-in for the starlink provider's SMS web service, which cannot be had here. It answers from
' the in-memory accounts of one SmsProvider, apart from the netshell stand-in's.
Namespace service.starlink
Public Class ServiceNeXT
    Private Shared ReadOnly provider As New SmsProvider()

    Public Function Send(ByVal source As String, ByVal destination As String, ByVal msg As String, ByVal user As String, ByVal pass As String, ByVal flag1 As Boolean, ByVal flag2 As Boolean, ByVal flag3 As Boolean) As String
        Return provider.Send(source, destination, msg, user, pass)
    End Function

    Public Function Read(ByVal user As String, ByVal pass As String) As String
        Return provider.Read(user, pass)
    End Function

    Public Function AccountInformation(ByVal user As String, ByVal pass As String) As String
        Return provider.Credit(user, pass)
    End Function

    Public Function AccountReports(ByVal user As String, ByVal pass As String) As String
        Return provider.Reports(user, pass)
    End Function
End Class
End Namespace
