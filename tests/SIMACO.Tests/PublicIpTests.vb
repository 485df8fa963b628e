Imports System.Net

Public Class PublicIpTests

    <Fact>
    Public Sub ShowsTheAddressFromTheLookupOrCouldNotGet()
        ' At start-up the lookup's answer gives the loopback address that the checkip program sees
        ' as its caller.
        WaitFor(Function() OnForm(Function() Form().LabelPublicIpAddress.Text) = "127.0.0.1")

        Dim Proxy As IWebProxy = WebRequest.DefaultWebProxy
        ' Points the default proxy at a free port that nothing listens on, so the rerun lookup
        ' must end in "Could not get."; Finally restores the proxy for the tests that follow.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & FreePort())
        Try
            OnForm(Sub() Form().GetExternalIPWorker.RunWorkerAsync())
            WaitFor(Function() OnForm(Function() Form().LabelPublicIpAddress.Text) = "Could not get.")
        Finally
            WebRequest.DefaultWebProxy = Proxy
        End Try
    End Sub
End Class
