' Stand-in for Windows Media Player's COM library (WMPLib) and for Internet Explorer's COM object
' (InternetExplorer.Application), which can't be had here. A device stand-in: it plays and shows
' nothing, and reports each clip it is asked to play and each address it is asked to open as one
' line on standard output.
Imports System.Runtime.InteropServices

Namespace WMPLib
    Public Interface IWMPMedia
        ReadOnly Property sourceURL As String
    End Interface

    Public Class WindowsMediaPlayer
        Private Class Media
            Implements IWMPMedia
            Public Property sourceURL As String Implements IWMPMedia.sourceURL
        End Class

        Public Class PlayerControls
            Friend player As WindowsMediaPlayer
            Public Sub play()
                If player.currentMedia IsNot Nothing Then
                    Console.WriteLine("WMPLib.play: " & player.currentMedia.sourceURL)
                End If
            End Sub
        End Class

        Public Property currentMedia As IWMPMedia
        Public ReadOnly Property controls As New PlayerControls With {.player = Me}

        Public Function newMedia(ByVal url As String) As IWMPMedia
            Return New Media With {.sourceURL = url}
        End Function
    End Class
End Namespace

<ProgId("InternetExplorer.Application")>
Public Class InternetExplorer
    Public Property Visible As Boolean

    Public Sub Navigate2(ByVal url As String)
        Console.WriteLine("InternetExplorer.Navigate2: " & url)
    End Sub
End Class
