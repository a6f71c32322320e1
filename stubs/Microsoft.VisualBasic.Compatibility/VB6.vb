' Stand-in for Microsoft.VisualBasic.Compatibility (the VB6 compatibility library, not to be had
' here): only the VB6.* members that GiljabiStart calls, doing their work.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Enum FormShowConstants
        Modeless = 0
    End Enum

    Public Module Support

        ' Twips are 1/1440 inch; the screen's resolution, read once, gives the twips in one pixel.
        Private ReadOnly ScreenDpi As SizeF = ReadScreenDpi()

        Private Function ReadScreenDpi() As SizeF
            Try
                Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                    Return New SizeF(g.DpiX, g.DpiY)
                End Using
            Catch
                Return New SizeF(96, 96)
            End Try
        End Function

        Public Function TwipsPerPixelX() As Single
            Return 1440 / ScreenDpi.Width
        End Function

        Public Function TwipsPerPixelY() As Single
            Return 1440 / ScreenDpi.Height
        End Function

        Public Function TwipsToPixelsX(ByVal X As Double) As Double
            Return X / TwipsPerPixelX()
        End Function

        Public Function TwipsToPixelsY(ByVal Y As Double) As Double
            Return Y / TwipsPerPixelY()
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Return X * TwipsPerPixelX()
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TwipsPerPixelY()
        End Function

        Public Function FontChangeSize(ByVal CurrentFont As Font, ByVal Size As Decimal) As Font
            Return New Font(CurrentFont.FontFamily, CSng(Size), CurrentFont.Style, CurrentFont.Unit, CurrentFont.GdiCharSet)
        End Function

        Public Function GetItemString(ByVal ListBox As ListBox, ByVal Index As Integer) As String
            If Index < 0 Or Index >= ListBox.Items.Count Then Return ""
            Return ListBox.GetItemText(ListBox.Items(Index))
        End Function

        ''' <summary>
        ''' Modal is ignored here and the form is always shown modeless with Show, unlike the
        ''' library's ShowForm, which shows the form as a modal dialog when Modal asks for that.
        ''' </summary>
        Public Sub ShowForm(ByVal Form As Form, ByVal Modal As FormShowConstants, ByVal OwnerForm As Form)
            If OwnerForm IsNot Nothing AndAlso OwnerForm IsNot Form Then Form.Owner = OwnerForm
            Form.Show()
        End Sub

        ' VB6 format strings: in a date, "m" next to "h" or "s" and "n" stand for minutes and "h"
        ' counts 24 hours; anything else goes to the runtime's Format as it is.
        Public Function Format(ByVal Expression As Object, ByVal Style As String) As String
            If TypeOf Expression Is Date Then
                Dim net As New System.Text.StringBuilder()
                Dim i As Integer = 0
                While i < Style.Length
                    Dim c As Char = Style(i)
                    Dim n As Integer = 1
                    While i + n < Style.Length AndAlso Char.ToLower(Style(i + n)) = Char.ToLower(c)
                        n += 1
                    End While
                    Dim run As String = New String(c, n)
                    Select Case Char.ToLower(c)
                        Case "m"c
                            Dim before As String = net.ToString().TrimEnd(":"c)
                            Dim after As String = Style.Substring(i + n).TrimStart(":"c)
                            If before.EndsWith("H") Or after.ToLower().StartsWith("s") Then
                                run = New String("m"c, Math.Min(n, 2))
                            Else
                                run = New String("M"c, n)
                            End If
                        Case "n"c
                            run = New String("m"c, Math.Min(n, 2))
                        Case "h"c
                            run = New String("H"c, Math.Min(n, 2))
                        Case "y"c, "d"c, "s"c
                            run = New String(Char.ToLower(c), n)
                    End Select
                    net.Append(run)
                    i += n
                End While
                Return CDate(Expression).ToString(net.ToString())
            End If
            Return Strings.Format(Expression, Style)
        End Function

    End Module

    ''' <summary>
    ''' This stub only holds the initial run of MaxChars spaces, which ToString returns; the library
    ''' class also has a Value property that stores an assigned string padded or cut to that length.
    ''' </summary>
    Public Class FixedLengthString
        Private m_Value As String

        Public Sub New(ByVal MaxChars As Integer)
            m_Value = New String(" "c, MaxChars)
        End Sub

        Public Overrides Function ToString() As String
            Return m_Value
        End Function
    End Class

    ' A VB6 control array of picture boxes, filled by the designer through SetIndex.
    Public Class PictureBoxArray
        Inherits System.ComponentModel.Component
        Implements System.ComponentModel.ISupportInitialize

        Private ReadOnly m_Items As New Dictionary(Of Short, PictureBox)

        Public Sub New(ByVal Container As System.ComponentModel.IContainer)
            Container.Add(Me)
        End Sub

        Public Sub SetIndex(ByVal o As PictureBox, ByVal Index As Short)
            m_Items(Index) = o
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Short) As PictureBox
            Get
                Return m_Items(Index)
            End Get
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
