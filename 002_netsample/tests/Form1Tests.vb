Imports System.Collections.Generic
Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Form1 の URL チェックを画面と同じように動かすテスト (Xvfb の下で)。
''' Drives Form1's URL check as a user does: text typed into TextBox1, Button1 clicked, each message
''' box closed by a timer that records its title. ComSpec and PATH point at stubs/.
''' </summary>
Public Class Form1Tests

    ''' <summary>
    ''' Runs once, before the first test uses this class. It climbs from the test output directory
    ''' toward the root until a stubs folder containing cmd is found, so every later Run call picks
    ''' up the stub tools.
    ''' </summary>
    Shared Sub New()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(root, "stubs", "cmd"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Dim stubs As String = Path.Combine(root, "stubs")
        Environment.SetEnvironmentVariable("ComSpec", Path.Combine(stubs, "cmd"))
        ' Prepending stubs puts its programs ahead of any system nslookup, ping or tracert with
        ' the same name.
        Environment.SetEnvironmentVariable("PATH", stubs & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    ''' <summary>URL を入れてボタンを押し、出たメッセージボックスの題を返す</summary>
    Private Shared Function Check(ByVal form As Form1, ByVal url As String) As List(Of String)
        Dim titles As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread, so it still fires while a modal message
        ' box is pumping messages.
        Dim closer As New Timer()
        closer.Interval = 50
        AddHandler closer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms
                                        ' Only windows other than the form under test count. Each
                                        ' tick closes at most one, so stacked message boxes are
                                        ' recorded one per tick, in the order they are found.
                                        If f IsNot form AndAlso f.Visible Then
                                            titles.Add(f.Text)
                                            f.Close()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        form.Controls("TextBox1").Text = url
        ' The timer must start before the click, because PerformClick does not return until every
        ' message box it opens has been closed.
        closer.Start()
        CType(form.Controls("Button1"), Button).PerformClick()
        closer.Stop()
        Return titles
    End Function

    Private Shared Function NewForm() As Form1
        Dim form As New Form1()
        form.Show()
        ' The sentinel "before" lets the tests tell whether the result box was left alone or
        ' cleared.
        form.Controls("TextBox2").Text = "before"
        Return form
    End Function

    <Fact>
    Public Sub KnownHostShowsNslookupPingAndTracert()
        Using form As Form1 = NewForm()
            Dim titles As List(Of String) = Check(form, "http://www.example.jp/index.html")
            Assert.Contains("nslookupの結果", titles)
            Assert.Contains("pingの結果", titles)
            Assert.Contains("tracertの結果", titles)
            Dim text As String = form.Controls("TextBox2").Text
            ' (.|\n)* spans line breaks, so the regex only checks that the outputs appear in this
            ' order: the server header, then the name, then the ping, then the traceroute.
            Assert.Matches("^サーバー:(.|\n)*名前:\s+www\.example\.jp(.|\n)*PING 127\.0\.0\.1(.|\n)*traceroute to 127\.0\.0\.1", text)

            ' ポート番号付き、大文字混じりの別名: どちらも tracert まで進む
            For Each url As String In {"http://www.example.jp:8080/", "https://Web.Example.jp/"}
                Assert.Contains("tracertの結果", Check(form, url))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub EmptyMalformedAndUnknownUrlsStopEarly()
        Using form As Form1 = NewForm()
            ' 空: メッセージひとつだけ、何も実行しない
            Assert.Equal(1, Check(form, "").Count)
            Assert.Equal("before", form.Controls("TextBox2").Text)

            ' パターンに合わない: 結果欄を消して nslookup しない
            Dim titles As List(Of String) = Check(form, "ftp://www.example.jp/")
            ' A URL that does not match gives two message boxes and clears the result box.
            Assert.Equal(2, titles.Count)
            Assert.Equal("", form.Controls("TextBox2").Text)

            ' ホストに他の文字がある
            titles = Check(form, "http://www.example.jp&x/")
            Assert.DoesNotContain("nslookupの結果", titles)

            ' 形は正しいが stubs/hosts に無い: nslookup だけ
            titles = Check(form, "https://www.nothere.jp/")
            ' A well-formed host missing from stubs/hosts reaches nslookup but never ping.
            Assert.Contains("nslookupの結果", titles)
            Assert.DoesNotContain("pingの結果", titles)
            Assert.Contains("見つけられません", form.Controls("TextBox2").Text)
        End Using
    End Sub
End Class
