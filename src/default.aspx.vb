' Serves as a small HTTP gateway that reads a command from the request parameters and relays it to
' one of two SMS provider service proxies, writing the outcome into a bare HTML response.
' Page_Load handles the whole request: it checks that the required parameters are non-empty,
' chooses the provider from the server parameter, makes the provider call and writes each result
' line HTML-encoded and followed by a line break. Sending loops over comma-separated recipients,
' while reading messages and fetching reports split the provider's reply on the caret character.
' Any run-time error jumps to one handler that writes only the error description.
Namespace ASP
Public Class default_aspx
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Every branch writes to the same response, so the page output is the full record of what
    ''' happened, and no state is kept between requests.
    ''' </summary>
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Once an error occurs, output already written stays in the response, and control skips
        ' the closing html tag.
        On Error GoTo l_error
        Response.Write("<html>")

        If Request.Params("cmd") = "send_sms" Then
            ' Request.Params merges query string, form, cookie and server values. A missing
            ' parameter returns Nothing, and VB string comparison treats Nothing as empty, so a
            ' missing parameter fails this check like a blank one.
            If Request.Params("server") <> "" And Request.Params("user") <> "" And Request.Params("pass") <> "" And Request.Params("source") <> "" And Request.Params("destination") <> "" And Request.Params("msg") <> "" Then
                ' Only the exact value "netshell" picks the first provider. Any other non-empty
                ' server value, including a misspelled one, falls through to the starlink branch.
                If Request.Params("server") = "netshell" Then
                    Dim serviceNeXT As New service.netshell.ServiceNeXT()
                    ' For example, "0912, ,0935" yields "0912", " " and "0935". The trim check
                    ' below skips the blank middle entry, so two sends are made.
                    Dim destinations As String() = Request.Params("destination").Split(",")
                    If destinations.Length > 0 Then
                        For i = 0 To destinations.Length - 1
                            If destinations(i).Trim().Length > 0 Then
                                Response.Write("gateway sending message to " & Server.HtmlEncode(destinations(i).Trim) & " useing netshell server")
                                Response.Write("<br>")
                                ' Each recipient gets its own provider call with the same source,
                                ' message and credentials. A failure on one recipient raises an
                                ' error, which ends the loop and skips the remaining recipients.
                                Dim result = serviceNeXT.send(Request.Params("source"), destinations(i).Trim(), Request.Params("msg"), Request.Params("user"), Request.Params("pass"), True)
                                Response.Write(Server.HtmlEncode(Request.Params("server") & " : " & result))
                                Response.Write("<br>")
                            End If
                        Next
                    End If
                Else
                    Dim serviceNeXT As New service.starlink.ServiceNeXT()
                    Dim destinations As String() = Request.Params("destination").Split(",")
                    If destinations.Length > 0 Then
                        For i = 0 To destinations.Length - 1
                            If destinations(i).Trim().Length > 0 Then
                                Response.Write("gateway sending message to " & Server.HtmlEncode(destinations(i).Trim) & " useing starlink server")
                                Response.Write("<br>")
                                ' The starlink send takes two more boolean arguments than the
                                ' netshell send. The result is echoed with the server name from
                                ' the request, not a fixed label.
                                Dim result = serviceNeXT.Send(Request.Params("source"), destinations(i).Trim(), Request.Params("msg"), Request.Params("user"), Request.Params("pass"), True, False, False)
                                Response.Write(Server.HtmlEncode(Request.Params("server") & " : " & result))
                                Response.Write("<br>")
                            End If
                        Next
                    End If
                End If
            Else
                Response.Write("invalid parameters, please contact to gateway administrator")
            End If

        ElseIf Request.Params("cmd") = "receive_sms" Then
            ' Reading messages needs only the server and the credentials.
            If Request.Params("server") <> "" And Request.Params("user") <> "" And Request.Params("pass") <> "" Then
                If Request.Params("server") = "netshell" Then
                    Dim serviceNeXT As New service.netshell.ServiceNeXT()
                    Dim result = serviceNeXT.read(Request.Params("user"), Request.Params("pass"))
                    ' The provider returns all messages as one caret-separated string. For
                    ' example, "a^b^" splits into "a", "b" and "", and the empty last piece is
                    ' skipped, so two lines are written.
                    Dim messages As String() = result.Split("^")
                    If messages.Length > 0 Then
                        For i = 0 To messages.Length - 1
                            If messages(i).Trim().Length > 0 Then
                                Response.Write(Server.HtmlEncode(messages(i).Trim))
                                Response.Write("<br>")
                            End If
                        Next
                    End If
                Else
                    Dim serviceNeXT As New service.starlink.ServiceNeXT()
                    Dim result = serviceNeXT.Read(Request.Params("user"), Request.Params("pass"))
                    Dim messages As String() = result.Split("^")
                    If messages.Length > 0 Then
                        For i = 0 To messages.Length - 1
                            If messages(i).Trim().Length > 0 Then
                                Response.Write(Server.HtmlEncode(messages(i).Trim))
                                Response.Write("<br>")
                            End If
                        Next
                    End If
                End If

            Else
                Response.Write("invalid parameters, please contact to gateway administrator")
            End If

        ElseIf Request.Params("cmd") = "get_balance" Then
            If Request.Params("server") <> "" And Request.Params("user") <> "" And Request.Params("pass") <> "" Then
                If Request.Params("server") = "netshell" Then
                    Dim serviceNeXT As New service.netshell.ServiceNeXT()
                    Response.Write("gateway sending balance request to netshell server")
                    Response.Write("<br>")
                    ' The balance comes back as a single value, so it is written on one line,
                    ' prefixed with the requested server name.
                    Dim result = serviceNeXT.account_information(Request.Params("user"), Request.Params("pass"))
                    Response.Write(Server.HtmlEncode(Request.Params("server") & " : " & result))
                    Response.Write("<br>")
                Else
                    Dim serviceNeXT As New service.starlink.ServiceNeXT()
                    Response.Write("gateway sending balance request to starlink server")
                    Response.Write("<br>")
                    Dim result = serviceNeXT.AccountInformation(Request.Params("user"), Request.Params("pass"))
                    Response.Write(Server.HtmlEncode(Request.Params("server") & " : " & result))
                    Response.Write("<br>")
                End If

            Else
                Response.Write("invalid parameters, please contact to gateway administrator")
            End If

        ElseIf Request.Params("cmd") = "get_reports" Then
            If Request.Params("server") <> "" And Request.Params("user") <> "" And Request.Params("pass") <> "" Then
                If Request.Params("server") = "netshell" Then
                    Dim serviceNeXT As New service.netshell.ServiceNeXT()
                    Dim result = serviceNeXT.account_reports(Request.Params("user"), Request.Params("pass"))
                    ' Reports use the same caret-separated format as incoming messages and get the
                    ' same trimming and blank-skipping.
                    Dim reports As String() = result.Split("^")
                    If reports.Length > 0 Then
                        For i = 0 To reports.Length - 1
                            If reports(i).Trim().Length > 0 Then
                                Response.Write(Server.HtmlEncode(reports(i).Trim))
                                Response.Write("<br>")
                            End If
                        Next
                    End If
                Else
                    Dim serviceNeXT As New service.starlink.ServiceNeXT()
                    Dim result = serviceNeXT.AccountReports(Request.Params("user"), Request.Params("pass"))
                    Dim reports As String() = result.Split("^")
                    If reports.Length > 0 Then
                        For i = 0 To reports.Length - 1
                            If reports(i).Trim().Length > 0 Then
                                Response.Write(Server.HtmlEncode(reports(i).Trim))
                                Response.Write("<br>")
                            End If
                        Next
                    End If

                End If
            Else
                Response.Write("invalid parameters, please contact to gateway administrator")
            End If
        Else
            ' An unknown or missing cmd gets the same message as a missing parameter, so callers
            ' cannot tell the two cases apart.
            Response.Write("invalid parameters, please contact to gateway administrator")
        End If
        Response.Write("</html>")
        ' Without this exit, the normal path would run on into the error handler and write an
        ' empty error description.
        Exit Sub
l_error:
        ' Err.Description is encoded because it may contain text from the provider call.
        Response.Write(Server.HtmlEncode(Err.Description))
    End Sub
End Class
End Namespace
