' Tests each job of the page over HTTP, against the page served by start.sh and joined to the
' provider stand-ins. Prints one line per failure, then the totals, and exits 1 when any failed.
Module Tests
    Const Page = "http://127.0.0.1:8081/default.aspx"
    Const Invalid = "<html>invalid parameters, please contact to gateway administrator</html>"
    Private passed, failed As Integer

    Function Main() As Integer
        Run("send_sms on netshell", AddressOf SendOnNetshell)
        Run("send_sms on starlink", AddressOf SendOnStarlink)
        Run("receive_sms", AddressOf ReceiveSms)
        Run("get_balance", AddressOf GetBalance)
        Run("get_reports", AddressOf GetReports)
        Run("invalid parameters", AddressOf InvalidParameters)
        Run("error answer", AddressOf ErrorAnswer)
        Console.WriteLine(passed & " passed, " & failed & " failed")
        Return If(failed > 0, 1, 0)
    End Function

    ''' <summary>
    ''' Any exception counts as a failure, including the one Expect throws, whose message carries
    ''' the page's actual answer.
    ''' </summary>
    Sub Run(ByVal name As String, ByVal test As Action)
        Try
            test()
            passed += 1
        Catch ex As Exception
            failed += 1
            Console.WriteLine(name & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' GET puts the query in the URL; with post set, the same query goes in a form-encoded body to
    ''' the bare page address.
    ''' </summary>
    Function Ask(ByVal query As String, Optional ByVal post As Boolean = False) As String
        Using client As New WebClient()
            If Not post Then Return client.DownloadString(Page & "?" & query)
            client.Headers(HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
            Return client.UploadString(Page, query)
        End Using
    End Function

    ' The whole answer must match the pattern.
    Function Expect(ByVal pattern As String, ByVal answer As String) As Match
        ' Anchoring at both ends makes the whole answer match, so the pattern is a regular
        ' expression and any literal regex characters in it need escaping.
        Dim found = Regex.Match(answer, "^" & pattern & "$")
        If Not found.Success Then Throw New Exception("got " & answer)
        Return found
    End Function

    Sub SendOnNetshell()
        ' The destination list is "0912, ,0935", and only two lines are expected, so the blank
        ' middle entry must produce no line.
        Expect("<html>gateway sending message to 0912 useing netshell server<br>netshell : \d+<br>" &
               "gateway sending message to 0935 useing netshell server<br>netshell : \d+<br></html>",
               Ask("cmd=send_sms&server=netshell&user=s1&pass=p&source=100&destination=0912,%20,0935&msg=hi"))
    End Sub

    Sub SendOnStarlink()
        Expect("<html>gateway sending message to 0921 useing starlink server<br>starlink : \d+<br></html>",
               Ask("cmd=send_sms&server=starlink&user=s2&pass=p&source=100&destination=0921&msg=hi", True))
    End Sub

    Sub ReceiveSms()
        Ask("cmd=send_sms&server=netshell&user=r1&pass=p&source=100&destination=r2&msg=hello")
        ' r2 was made by the send, so this first login sets its pass to q, and the inbox's "^"
        ' separator comes back as "<br>".
        Expect("<html>from 100: hello<br></html>", Ask("cmd=receive_sms&server=netshell&user=r2&pass=q"))
        ' Read empties the inbox, so a second read returns nothing.
        Expect("<html></html>", Ask("cmd=receive_sms&server=netshell&user=r2&pass=q"))
    End Sub

    Sub GetBalance()
        Ask("cmd=send_sms&server=starlink&user=b1&pass=p&source=100&destination=b2,b3&msg=hi")
        ' A new account starts with 10 credits and the two destinations cost one each, so 10 - 2 =
        ' 8.
        Expect("<html>gateway sending balance request to starlink server<br>starlink : 8<br></html>",
               Ask("cmd=get_balance&server=starlink&user=b1&pass=p"))
    End Sub

    Sub GetReports()
        Dim sent = Expect(".*starlink : (\d+)<br>.*starlink : (\d+)<br></html>",
                          Ask("cmd=send_sms&server=starlink&user=p1&pass=p&source=100&destination=p2,p3&msg=hi"))
        ' Each report is "id destination", with the ids captured from the send.
        Expect("<html>" & sent.Groups(1).Value & " p2<br>" & sent.Groups(2).Value & " p3<br></html>",
               Ask("cmd=get_reports&server=starlink&user=p1&pass=p"))
    End Sub

    Sub InvalidParameters()
        Expect(Invalid, Ask("cmd=send_sms&server=netshell&user=i1&pass=p&source=100&destination=i2&msg="))
        Expect(Invalid, Ask("cmd=delete_sms&server=netshell&user=i1&pass=p"))
    End Sub

    Sub ErrorAnswer()
        ' This call sets e1's pass to "right", so the next call's wrong pass fails login.
        Ask("cmd=get_balance&server=netshell&user=e1&pass=right")
        Expect("<html>gateway sending balance request to netshell server<br>invalid username or password",
               Ask("cmd=get_balance&server=netshell&user=e1&pass=wrong"))
    End Sub
End Module
