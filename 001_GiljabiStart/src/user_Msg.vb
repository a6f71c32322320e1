' Fills form captions and message text from msg_lang.xml, reading nodes under the element named by
' Get_Language_Change. opt_All_Caption sets the options form's labels and buttons, fills both
' combo boxes and places the time label and hour combo according to the opt_time node. Get_Opt_Msg
' can first refresh update data, then shows frmMSGShow in live mode, or when up_list_1.xml still
' has a pending item. Otherwise it records the tick count and re-enables the main timer.
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Xml
Imports System.Security
Imports System.Management
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.Compatibility.VB6

Module user_Msg


#Region "메세지 언어별로 출력하기"
    ''' <summary>
    ''' frm is late-bound, so it must expose every control named here or the call fails at run time.
    ''' </summary>
    Public Sub opt_All_Caption(ByRef frm As Object)
        Dim icnt As Int16
        Dim i_lang As String
        Dim before_Combo2 As String
        Dim oper_Time() As String
        Dim WinXml As New clsXML

        WinXml.OpenXML(Inst_Path & "msg_lang.xml", clsXML.OpenXMLDoc.oxFile)
        i_lang = Get_Language_Change() '언어설정값 읽기

        With frm
            .Frame1.Text = WinXml.ReadNode("//" & i_lang & "/opt_title")
            .Option1.Text = WinXml.ReadNode("//" & i_lang & "/opt_opt1")
            .Option2.Text = WinXml.ReadNode("//" & i_lang & "/opt_opt2")
            .Option3.Text = WinXml.ReadNode("//" & i_lang & "/opt_opt3")
            .Option4.Text = WinXml.ReadNode("//" & i_lang & "/opt_opt4")
            .lbl_label.Text = WinXml.ReadNode("//" & i_lang & "/opt_opt5")

            .cmd_OK.Text = WinXml.ReadNode("//" & i_lang & "/opt_but_ok")
            .cmd_Cancle.Text = WinXml.ReadNode("//" & i_lang & "/opt_but_cancel")

            .combo1.items.clear()

            ' Reads opt_combo1_1 through opt_combo1_8 as the eight entries.
            For icnt = 1 To 8
                .Combo1.items.Add(WinXml.ReadNode("//" & i_lang & "/opt_combo1_" & icnt))
            Next

            .Combo1.selectedindex = 0

            .combo2.items.clear()

            ' Hours are zero-padded, so 5 gives "05:00" and 14 gives "14:00".
            For icnt = 0 To 23
                If icnt < 10 Then
                    .Combo2.items.Add("0" & icnt & ":00")
                Else
                    .Combo2.items.Add(icnt & ":00")
                End If
            Next


            .Combo2.selectedindex = 3


            '메출출력시간 위치읽기
            before_Combo2 = WinXml.ReadNode("//" & i_lang & "/opt_time")
            ' opt_time holds "position@label", such as "right@text", so index 1 must exist.
            oper_Time = Split(before_Combo2, "@")

            .lbl_Time.text = oper_Time(1)

            ' Any value other than "right", in any case, chains the label 10 after Combo1 and
            ' Combo2 about 13.3 (10 / 3 * 4) after the label.
            If UCase(oper_Time(0)) = UCase("right") Then
                .Combo2.Left = 200
                .lbl_Time.Left = 312
            Else
                .lbl_Time.Left = .Combo1.Left + .Combo1.Width + 10
                .Combo2.Left = .lbl_Time.Left + .lbl_Time.width + 10 / 3 * 4
            End If

            .cmd_Dec.text = WinXml.ReadNode("//" & i_lang & "/decline_msg1")
        End With

        WinXml = Nothing
    End Sub

    '제어판 메세지 언어패치설정
    Public Sub Get_Opt_Msg(ByRef opt_Str As String)
        Dim WinXml As New clsXML
        Dim i_lang As String
        Dim msg_title As String = ""
        Dim msg_msg As String = ""

        Dim xmlDoc As New XmlDocument
        Dim itemNodes As XmlNodeList
        Dim node As XmlNode
        Dim rootNode As XmlElement
        Dim item_Id, item_setup, item_exclude As String
        Dim i_check As Boolean


        ' When connected, the update data is refreshed before up_list_1.xml is read below.
        If i_Connect = True Then
            Delete_file(virtual_path) '가상화파일삭제
            Get_Update_Info() '업데이트정보얻기
        End If

        '생방송중이면 강제로 opt1_msg1 출력
        If (LCase(opt_Str) = "opt_live") Then
            opt_Str = "opt1_msg1"
            frmMSGShow.ModuleLive = True
        Else
            xmlDoc.Load(Inst_Path_V_User & "up_list_1.xml") '현재파일
            i_check = False

            frmMSGShow.ModuleLive = False '생방송 끈상태

            rootNode = xmlDoc.DocumentElement

            itemNodes = xmlDoc.SelectNodes("//item")
            ' Each item needs id, setup and exclude attributes, or reading innerText fails.
            For Each node In itemNodes

                item_Id = node.Attributes.GetNamedItem("id").innerText
                item_setup = node.Attributes.GetNamedItem("setup").innerText
                item_exclude = node.Attributes.GetNamedItem("exclude").innerText

                '"0"이 아니고 세팅값이 0이고 제거값이 0이면 업데이트 중으로 봄
                If Not (UpPriority(item_Id) = "0") And item_setup = "0" And item_exclude = "0" Then
                    i_check = True
                End If
            Next

            If i_check = False Then GoTo ret  '업데이트검사중이면 무시
        End If

        WinXml.OpenXML(Inst_Path & "msg_lang.xml", clsXML.OpenXMLDoc.oxFile)
        i_lang = Get_Language_Change() '언어설정값 읽기

        ' The patch-note path sets only the body, so Label2 keeps its earlier title.
        If LCase(opt_Str) = "opt4_msg1" Then '패치노트 -> 별도의 창출력
            msg_msg = WinXml.ReadNode("//" & i_lang & "/" & opt_Str & "_msg")
            With frmMSGShow
                .lbl_Msg.Text = msg_msg
                .Show()
            End With
        Else
            msg_title = WinXml.ReadNode("//" & i_lang & "/" & opt_Str & "_title")
            msg_msg = WinXml.ReadNode("//" & i_lang & "/" & opt_Str & "_msg")
            With frmMSGShow
                .Label2.Text = msg_title
                .lbl_Msg.Text = msg_msg
                .Show()
            End With
        End If

        WinXml = Nothing
        Exit Sub
' Reached only when no item is pending: the timer restarts from the current tick count.
ret:
        user_System_Time = GetTickCount()
        frmMain.tmrTimeCheck.Enabled = True
    End Sub


    ''' <summary>
    ''' Scales fSize by twips per pixel over 15, so at 12 twips per pixel a size of 12 gives 9.6.
    ''' </summary>
    Public Function get_FontSize(ByVal fSize As Integer) As Single
        Dim twipsPerPixel As Single
        Dim fontsize_1 As Single = 15
        twipsPerPixel = TwipsPerPixelY()
        get_FontSize = (fSize * twipsPerPixel) / fontsize_1
    End Function

#End Region

End Module
