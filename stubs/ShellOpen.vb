' Stand-in for the Windows shell's "open" behind Process.Start with UseShellExecute: Mono 6.8 no
' longer hands a folder, a document or an address to xdg-open (it fails with "Cannot find the
' specified file"). Compiled into the programs that open such targets, this Process takes their
' Process.Start calls: a program still starts as before, and a folder, a document or an address
' that it could not start goes to xdg-open, as the shell would open it.
Imports System.ComponentModel
Imports System.Reflection

Namespace Global.System.Diagnostics
    Public Class Process
        Private Shared ReadOnly realStart As MethodInfo = GetType(ProcessStartInfo).Assembly.GetType("System.Diagnostics.Process").GetMethod("Start", {GetType(ProcessStartInfo)})

        Public Shared Function Start(ByVal fileName As String, Optional ByVal arguments As String = "") As Object
            Return Start(New ProcessStartInfo(fileName, arguments))
        End Function

        Public Shared Function Start(ByVal startInfo As ProcessStartInfo) As Object
            Try
                Return run(startInfo)
            Catch ex As Win32Exception When startInfo.UseShellExecute AndAlso
                    (IO.Directory.Exists(startInfo.FileName) OrElse IO.File.Exists(startInfo.FileName) OrElse startInfo.FileName Like "*?://*")
                Dim open As New ProcessStartInfo("xdg-open", """" & startInfo.FileName & """ " & startInfo.Arguments)
                open.UseShellExecute = False
                Return run(open)
            End Try
        End Function

        Private Shared Function run(ByVal startInfo As ProcessStartInfo) As Object
            Try
                Return realStart.Invoke(Nothing, {startInfo})
            Catch ex As TargetInvocationException
                Throw ex.InnerException
            End Try
        End Function
    End Class
End Namespace
