Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  メニューとタッチパネルのアイコン
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("いもうとランチャー.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Private Function getBitmap(ByVal name As String) As Global.System.Drawing.Bitmap
            Return CType(ResourceManager.GetObject(name), Global.System.Drawing.Bitmap)
        End Function

        Friend ReadOnly Property appicon() As Global.System.Drawing.Bitmap
            Get
                Return getBitmap("appicon")
            End Get
        End Property

        Friend ReadOnly Property foldericon() As Global.System.Drawing.Bitmap
            Get
                Return getBitmap("foldericon")
            End Get
        End Property

        Friend ReadOnly Property webicon() As Global.System.Drawing.Bitmap
            Get
                Return getBitmap("webicon")
            End Get
        End Property

        Friend ReadOnly Property makericon() As Global.System.Drawing.Bitmap
            Get
                Return getBitmap("makericon")
            End Get
        End Property

        Friend ReadOnly Property hideicon() As Global.System.Drawing.Bitmap
            Get
                Return getBitmap("hideicon")
            End Get
        End Property

        Friend ReadOnly Property denicon() As Global.System.Drawing.Bitmap
            Get
                Return getBitmap("denicon")
            End Get
        End Property

        Friend ReadOnly Property quiticon() As Global.System.Drawing.Bitmap
            Get
                Return getBitmap("quiticon")
            End Get
        End Property

        Friend ReadOnly Property editicon() As Global.System.Drawing.Bitmap
            Get
                Return getBitmap("editicon")
            End Get
        End Property

        Friend ReadOnly Property changeicon() As Global.System.Drawing.Bitmap
            Get
                Return getBitmap("changeicon")
            End Get
        End Property
    End Module
End Namespace
