' WScript.Shell (Windows Script Host の COM オブジェクト) の代わり。COM の無い環境用の置き換えで、
' netsample.vbproj が Windows 以外でだけ取り込む。CreateObject("WScript.Shell") が ProgId でこのクラスを作る。
' Stand-in for WScript.Shell (the Windows Script Host COM object), compiled in by netsample.vbproj on
' non-Windows only; CreateObject("WScript.Shell") finds this class by its ProgId. Only Run is here.
<System.Runtime.InteropServices.ProgId("WScript.Shell")> _
Public Class WshShell

    ''' <summary>
    ''' %NAME% を展開し、行の先頭のプログラムを残りを引数として (シェルを通さずに) 起動する。
    ''' Expands %NAME%, starts the program the line names with the rest as its arguments (no shell),
    ''' waits when asked and returns its exit code (0 when it does not wait).
    ''' </summary>
    Public Function Run(ByVal command As String, Optional ByVal windowStyle As Integer = 1, Optional ByVal waitOnReturn As Boolean = False) As Integer
        Dim line As String = Environment.ExpandEnvironmentVariables(command).Trim()
        Dim program As String = line
        Dim arguments As String = ""
        Dim i As Integer = line.IndexOf(" "c)
        If i > 0 Then
            program = line.Substring(0, i)
            arguments = line.Substring(i + 1)
        End If
        Dim info As New ProcessStartInfo(program, arguments)
        info.UseShellExecute = False
        Using p As Process = Process.Start(info)
            If Not waitOnReturn Then Return 0
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function
End Class
