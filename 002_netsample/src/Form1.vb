' Checks a URL typed into TextBox1. If it is well formed, the code looks up its host with nslookup
' and then runs ping and tracert against that host. Each tool's output is shown in a message box
' and appended to TextBox2. Every command runs through WScript.Shell with its output redirected to
' a text file, which is read back as Shift JIS. The steps run in a fixed order and stop at the
' first failed check, so ping and tracert run only after nslookup has listed the host.
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Text.RegularExpressions

Public Class Form1

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' In Visual Basic a String compared with Nothing is also equal to "", so an empty box is
        ' caught here.
        If TextBox1.Text = Nothing Then
            MsgBox("URLを入力してください")
        Else
            ' Cleared first because each later step appends to it.
            TextBox2.Text = ""

            Dim add As String = TextBox1.Text
            MsgBox(add + "がURLとして正しいか判断します")

            If Regex.IsMatch(add, _
                "^(http|https)://[0-9,A-Z,a-z][0-9,a-z,A-Z,_,\.,-]+\.(af|al|dz|as|ad|ao|ai|aq|ag|ar|am|aw|ac|au|at|az|bh|bd|bb|by|bj|bm|bt|bo|ba|bw|br|io|bn|bg|bf|bi|kh|cm|ca|cv|cf|td|gg|je|cl|cn|cx|cc|co|km|cg|cd|ck|cr|ci|hr|cu|cy|cz|dk|dj|dm|do|tp|ec|eg|sv|gq|er|ee|et|fk|fo|fj|fi|fr|gf|pf|tf|fx|ga|gm|ge|de|gh|gi|gd|gp|gu|gt|gn|gw|gy|ht|hm|hn|hk|hu|is|in|id|ir|iq|ie|im|il|it|jm|jo|kz|ke|ki|kp|kr|kw|kg|la|lv|lb|ls|lr|ly|li|lt|lu|mo|mk|mg|mw|my|mv|ml|mt|mh|mq|mr|mu|yt|mx|fm|md|mc|mn|ms|ma|mz|mm|na|nr|np|nl|an|nc|nz|ni|ne|ng|nu|nf|mp|no|om|pk|pw|pa|pg|py|pe|ph|pn|pl|pt|pr|qa|re|ro|ru|rw|kn|lc|vc|ws|sm|st|sa|sn|sc|sl|sg|sk|si|sb|so|za|gs|es|lk|sh|pm|sd|sr|sj|sz|se|ch|sy|tw|tj|tz|th|bs|ky|tg|tk|to|tt|tn|tr|tm|tc|tv|ug|ua|ae|uk|us|um|uy|uz|vu|va|ve|vn|vg|vi|wf|eh|ye|yu|zm|zw|com|net|org|gov|edu|int|mil|biz|info|name|pro|aero|eu|asia|coop|mobi|museum|name|jp)" _
                 ) And Not Regex.IsMatch(add, "\.\.") Then
                ' OKならば
                MsgBox(add + " はURLとして妥当です")
            Else
                ' NGならば
                MsgBox("入力されたURLは妥当ではありません")
                Exit Sub
            End If

            ' 次のステップでこのアドレスを検索が提供しているか
            Dim keyString As Array = Split(add, "/")
            Debug.Print(keyString(2))
            ' ホストの後のポート番号 (:8080 など) は外す / a port after the host is not part of its name
            Dim key As String = Split(keyString(2), ":")(0)
            Debug.Print(key)
            ' The host is pasted into command lines below, so only these characters are let
            ' through.
            If Not Regex.IsMatch(key, "^[0-9A-Za-z_.:-]+$") Then
                MsgBox("入力されたURLは妥当ではありません")
                Exit Sub
            End If
            ' Moves to the executable's folder, so the relative output files are written and read
            ' there.
            ChDir(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location))
            Debug.Print(CurDir())

            Dim wsh = CreateObject("WScript.Shell", "")
            ' The third argument True makes Run wait for the command to finish, so nsl.txt is
            ' complete before it is read.
            wsh.Run("%ComSpec% /c nslookup " + key + " > nsl.txt", , True)

            'ファイルを読み込むときはShift JISで
            ' 結果を読み出し
            Dim line As String = My.Computer.FileSystem.ReadAllText("nsl.txt", System.Text.Encoding.GetEncoding("shift_jis"))
            Debug.Print(line)
            line = Replace(line, vbCrLf & vbCrLf, vbCrLf) ' SJISだと改行が2文字相当になる該当のため、改行を1つに減らす
            MsgBox(line, , "nslookupの結果")

            TextBox2.Text = TextBox2.Text & line

            ' 読み出した結果から、それらしいものが得られたか
            ' (別名なら正式名の後の Aliases: に出る。大文字小文字は問わない / an alias is listed under Aliases:, in any case)
            If Regex.IsMatch(line, "(名前|Aliases):\s+" + key, RegexOptions.IgnoreCase) Then
                ' OKならば
                MsgBox("ドメイン " + add + " は存在します")
            Else
                ' NGならば
                MsgBox("入力されたURLを提供するドメインは存在しません")
                ' Leaving here skips ping and tracert for a host that nslookup did not list.
                Exit Sub
            End If

            wsh.Run("%ComSpec% /c ping " + key + " > ping.txt", , True)

            'ファイルを読み込むときはShift JISで
            ' 結果を読み出し
            line = My.Computer.FileSystem.ReadAllText("ping.txt", System.Text.Encoding.GetEncoding("shift_jis"))
            Debug.Print(line)
            MsgBox(line, , "pingの結果")

            TextBox2.Text = TextBox2.Text & line

            ' The shell object is released after this, the last command.
            wsh.Run("%ComSpec% /c tracert " + key + " > trt.txt", , True)

            ' 終わればWSHオブジェクトを開放する
            wsh = Nothing

            'ファイルを読み込むときはShift JISで
            ' 結果を読み出し
            line = My.Computer.FileSystem.ReadAllText("trt.txt", System.Text.Encoding.GetEncoding("shift_jis"))
            Debug.Print(line)
            MsgBox(line, , "tracertの結果")


            TextBox2.Text = TextBox2.Text & line

        End If

    End Sub
End Class
