' Shows a borderless, taskbar-hidden layered window whose whole appearance comes from a
' per-pixel-alpha bitmap. CreateParams adds the layered style when the window handle is created,
' and setAlphaBackground then pushes a bitmap to the screen through UpdateLayeredWindow at the
' form's current Location. On load, the window is placed at an offset from the main form's
' position. Activating this window passes activation on to frmInput.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class frmInputBack

    Private Const THIS As String = "frmInputBack."

    '※ レイヤードウィンドウの設定
    Private Const WS_EX_LAYERED As Integer = &H80000

    'ウィンドウに境界線を追加
    Private Const WS_BORDER As Integer = &H800000
    'ウィンドウにサイズ変更枠を追加
    Private Const WS_THICKFRAME As Integer = &H40000

    ' AlphaBlend関数のためのフラッグで、
    ' 元画像とのアルファをブレンドする事を指定する。
    Private Const AC_SRC_OVER As Byte = &H0

    '// ImageのRGBの点の前にある．アルファを乗算する。
    '// （別の言葉では、ソースをプレマルチプライド（premultiplied)
    '// ビットマップをされた形で供給する）
    Private Const AC_SRC_ALPHA As Byte = &H1

    Private Const ULW_ALPHA As Int32 = 2

    ''' <summary>
    ''' Sequential layout with Pack 1 keeps the four bytes in the field order the native
    ''' BLENDFUNCTION uses.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Private Structure BLENDFUNCTION
        Public BlendOp As Byte
        Public BlendFlags As Byte
        Public SourceConstantAlpha As Byte
        Public AlphaFormat As Byte
    End Structure

    Private Declare Function CreateCompatibleDC Lib "gdi32.dll" (ByVal hDC As IntPtr) As IntPtr

    Private Declare Function DeleteDC Lib "gdi32.dll" (ByVal hdc As IntPtr) As Boolean

    Private Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Boolean

    Private Declare Function SelectObject Lib "gdi32.dll" (ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr

    Private Declare Function GetDC Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr

    Private Declare Function ReleaseDC Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer

    Private Declare Function UpdateLayeredWindow Lib "user32.dll" ( _
       ByVal hwnd As IntPtr, _
        ByVal hdcDst As IntPtr, _
        <[In]()> ByRef pptDst As Point, _
        <[In]()> ByRef psize As Size, _
        ByVal hdcSrc As IntPtr, _
        <[In]()> ByRef pptSrc As Point, _
        ByRef crKey As Integer, _
        <[In]()> ByRef pblend As BLENDFUNCTION, _
        ByVal dwFlags As Integer) As Boolean

    Public Sub New()

        ' このメソッドはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    ''' <summary>
    ''' These style bits are read only when the handle is created, so changing them later has no
    ''' effect on an existing window.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim param As CreateParams = MyBase.CreateParams
            param.ExStyle = param.ExStyle Or WS_EX_LAYERED 'レイヤードウィンドウ
            param.Style = param.Style And Not WS_BORDER '境界を削除
            param.Style = param.Style And Not WS_THICKFRAME 'サイズ変更枠を削除
            param.ExStyle = param.ExStyle Or &H80 '/// ShowInTaskbar = false と等価
            Return param
        End Get
    End Property

    ''' <summary>
    ''' Any activation is handed straight to frmInput, so this window does not stay the active one.
    ''' </summary>
    Private Sub frmInputBack_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmInput.Activate()
    End Sub

    Private Sub frmInputBack_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Util.startOf(THIS & "frmInputBack_Load")
        ' The position is the main form's coordinate plus a model offset, e.g. a main Left of 100
        ' and a UBAL_LEFT of 20 give 120.
        Me.Left = ConfigManager.frmMainLeft + ConfigManager.ModelConf("CONF/UBAL_LEFT")
        Me.Top = ConfigManager.frmMainTop + ConfigManager.ModelConf("CONF/UBAL_TOP")
        Util.endOf(THIS & "frmInputBack_Load")
    End Sub

    ''' <summary>
    ''' Copies the bitmap into a memory DC compatible with the screen DC and lets
    ''' UpdateLayeredWindow blend it onto the screen as this window's content.
    ''' </summary>
    Public Sub setAlphaBackground(ByRef srcBitmap As Bitmap)

        Dim dcTo As IntPtr = GetDC(IntPtr.Zero)
        Dim hFromDC As IntPtr = CreateCompatibleDC(dcTo)

        Dim hBmp As IntPtr = IntPtr.Zero
        Dim hBmpOld As IntPtr = IntPtr.Zero

        Try
            hBmp = srcBitmap.GetHbitmap(Color.FromArgb(0))
            hBmpOld = SelectObject(hFromDC, hBmp)


            Dim blend As New BLENDFUNCTION
            blend.BlendOp = AC_SRC_OVER
            blend.BlendFlags = 0
            blend.SourceConstantAlpha = 255 'アルファ
            ' With AC_SRC_ALPHA, each pixel's own alpha is used, and a constant alpha of 255 adds
            ' no further fading.
            blend.AlphaFormat = AC_SRC_ALPHA

            '// Windowを更新する
            UpdateLayeredWindow(Handle, dcTo, Location, New Size(srcBitmap.Width, srcBitmap.Height), hFromDC, New Point(0, 0), 0, blend, ULW_ALPHA)
        Finally
            ReleaseDC(IntPtr.Zero, dcTo)
            ' The old bitmap is put back into the memory DC before hBmp is deleted, and the DC
            ' itself is deleted last.
            If (hBmp <> IntPtr.Zero) Then
                SelectObject(hFromDC, hBmpOld)
                DeleteObject(hBmp)
            End If
            DeleteDC(hFromDC)
        End Try
    End Sub
End Class
