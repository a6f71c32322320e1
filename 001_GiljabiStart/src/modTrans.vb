' Gives forms a shaped or translucent look through Win32 calls. MakeWindowLayered adds the layered
' extended style, and SetOpacity's alpha only takes effect after that. Trans_FormW starts from a
' rectangle region the size of the form. It cuts out each fuchsia pixel found in four small corner
' blocks of the form's background image and hands the carved region to the window. Frm_Mx, Frm_My,
' User_Click_Form and Prg_StartChk are public fields shared with the rest of the program.
Imports VB = Microsoft.VisualBasic
Module modTrans
    Public Declare Function SetWindowRgn Lib "user32" (ByVal hwnd As Integer, ByVal hRgn As Integer, ByVal bRedraw As Boolean) As Integer
    Public Declare Function CreateRectRgn Lib "gdi32" (ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Integer
    Public Declare Function CombineRgn Lib "gdi32" (ByVal hDestRgn As Integer, ByVal hSrcRgn1 As Integer, ByVal hSrcRgn2 As Integer, ByVal nCombineMode As Integer) As Integer
    Declare Sub ReleaseCapture Lib "user32" ()
    Declare Function DeleteObject Lib "gdi32" (ByVal hObject As Integer) As Integer

    Public Const WM_NCLBUTTONDOWN As Short = &HA1 ' used for registering the moving of a window
    Public Const HTCAPTION As Short = 2
    Public Const RGN_DIFF As Short = 4
    ''' <summary>
    ''' CurRgn holds the region being carved while Trans_FormW runs. TempRgn is a one-pixel region
    ''' that is deleted right after each cut.
    ''' </summary>
    Private CurRgn As Integer
    Private TempRgn As Integer

    'for transarent
    'Loads user32.dll, you shouldn't edit this, the constant
    'declared bellow which are related to this should be enough
    Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    Private Declare Function SetLayeredWindowAttributes Lib "user32" (ByVal hwnd As Integer, ByVal crKey As Integer, ByVal bAlpha As Byte, ByVal dwFlags As Integer) As Integer

    Private Const LWA_COLORKEY As Short = &H1
    Private Const LWA_ALPHA As Short = &H2
    ''' <summary>
    ''' GWL_EXSTYLE is the GetWindowLong index of the extended window style flags.
    ''' </summary>
    Private Const GWL_EXSTYLE As Short = (-20)
    Private Const WS_EX_LAYERED As Integer = &H80000
    Public Frm_Mx As Single 'Stores the Mousex coord
    Public Frm_My As Single 'Stores the Mousey coord
    Public User_Click_Form As String
    Public Prg_StartChk As Boolean




    'used to set something transparent. Note: only layered windows will appear transparent
    Public Sub MakeWindowLayered(ByRef hwnd As Integer)
        Dim wndStyle As Integer

        ' Reads the current extended style and ORs in WS_EX_LAYERED, so the extended flags already
        ' set on the window are kept.
        wndStyle = GetWindowLong(hwnd, GWL_EXSTYLE)
        wndStyle = wndStyle Or WS_EX_LAYERED
        SetWindowLong(hwnd, GWL_EXSTYLE, wndStyle)
    End Sub

    'Sets a specific opacity to a layered win
    Public Sub SetOpacity(ByRef hwnd As Integer, ByRef Opacity As Byte)
        ' crKey is 0 and only LWA_ALPHA is passed, so one alpha applies to the whole window: 0 is
        ' fully transparent and 255 is fully opaque.
        SetLayeredWindowAttributes(hwnd, 0, Opacity, LWA_ALPHA)
    End Sub

    Public Sub Trans_FormW(ByRef frmName As System.Windows.Forms.Form, ByRef trans_Color As Object, ByRef wiSize As Short, ByRef heSize As Short)
        Dim Region As Object
        ' The form needs a BackgroundImage at least wiSize by heSize pixels, and at least 7 by 7,
        ' or GetPixel is asked for a point outside the bitmap.
        Dim bmp As New Bitmap(frmName.BackgroundImage)
        Dim pixelX As Short, pixelY As Short
        Dim c As Color

        ' Starts from the full wiSize by heSize rectangle, and each matching corner pixel is later
        ' subtracted from it.
        CurRgn = CreateRectRgn(0, 0, wiSize, heSize)
        'top
        For pixelY = 0 To 6
            For pixelX = 0 To 6
                c = bmp.GetPixel(pixelX, pixelY)
                ' Only red, green and blue are compared, so a pixel of 255, 0, 255 is cut out
                ' whatever its alpha.
                If (c.R = Color.Fuchsia.R) And (c.G = Color.Fuchsia.G) And (c.B = Color.Fuchsia.B) Then
                    TempRgn = CreateRectRgn(pixelX, pixelY, pixelX + 1, pixelY + 1)
                    ' RGN_DIFF stores CurRgn minus the one-pixel TempRgn back into CurRgn, after
                    ' which TempRgn is no longer needed and is deleted.
                    Region = CombineRgn(CurRgn, CurRgn, TempRgn, RGN_DIFF)
                    DeleteObject(TempRgn)
                End If
            Next
            pixelX = 0
        Next
        'Bottom
        pixelX = 0
        ' Bottom-left block: rows heSize - 6 to heSize - 1 and columns 0 to 6. With heSize 200,
        ' that is rows 194 to 199.
        pixelY = heSize - 6

        Dim c1 As Color
        While pixelY < heSize
            For pixelX = 0 To 6
                c1 = bmp.GetPixel(pixelX, pixelY)
                If (c1.R = Color.Fuchsia.R) And (c1.G = Color.Fuchsia.G) And (c1.B = Color.Fuchsia.B) Then
                    TempRgn = CreateRectRgn(pixelX, pixelY, pixelX + 1, pixelY + 1)
                    Region = CombineRgn(CurRgn, CurRgn, TempRgn, RGN_DIFF)
                    DeleteObject(TempRgn)
                End If
            Next
            pixelY = pixelY + 1
            pixelX = 0
        End While
        'top-right
        pixelX = wiSize - 6
        pixelY = 0
        Dim c2 As Color
        While pixelY <= 6
            ' Top-right block: columns wiSize - 6 to wiSize - 1 and rows 0 to 6. With wiSize 300,
            ' that is columns 294 to 299.
            For pixelX = wiSize - 6 To wiSize - 1
                c2 = bmp.GetPixel(pixelX, pixelY)
                If (c2.R = Color.Fuchsia.R) And (c2.G = Color.Fuchsia.G) And (c2.B = Color.Fuchsia.B) Then
                    TempRgn = CreateRectRgn(pixelX, pixelY, pixelX + 1, pixelY + 1)
                    Region = CombineRgn(CurRgn, CurRgn, TempRgn, RGN_DIFF)
                    DeleteObject(TempRgn)
                End If
            Next
            pixelY = pixelY + 1
            pixelX = wiSize - 6
        End While
        'Bottom-right
        pixelX = wiSize - 6
        ' Bottom-right block: the last six columns by the last six rows.
        pixelY = heSize - 6
        Dim c3 As Color
        While pixelY < heSize
            For pixelX = wiSize - 6 To wiSize - 1
                c3 = bmp.GetPixel(pixelX, pixelY)
                If (c3.R = Color.Fuchsia.R) And (c3.G = Color.Fuchsia.G) And (c3.B = Color.Fuchsia.B) Then
                    TempRgn = CreateRectRgn(pixelX, pixelY, pixelX + 1, pixelY + 1)
                    Region = CombineRgn(CurRgn, CurRgn, TempRgn, RGN_DIFF)
                    DeleteObject(TempRgn)
                End If
            Next
            pixelY = pixelY + 1
            pixelX = wiSize - 6
        End While
        bmp.Dispose()

        ' Redraw is requested. Once SetWindowRgn succeeds, the system owns CurRgn, so it is not
        ' deleted here.
        Region = SetWindowRgn(frmName.Handle.ToInt32, CurRgn, True)
    End Sub

End Module
