Module modNew

  ''' <summary>
  ''' 영어 포함 한글별 바이트수를 리턴한다.
  ''' . 영어는 1byte 한글은 2byte
  ''' </summary>
  Public Function LenB(ByVal str As Object) As Integer
    Dim byt As Byte()
    byt = System.Text.Encoding.Default.GetBytes(str)
    LenB = byt.Length
  End Function


  ''' <summary>
  ''' 지정길이만큼 문자열을 리턴한다.
  ''' </summary>
  ''' <param name="nStart">시작위치 1번째 부터 계산</param>
  ''' <param name="nLength">길이</param>
  Public Function MidB(ByVal src As String, ByVal nStart As Integer, ByVal nLength As Integer) As String
    Dim src_byte As Byte()
    ' ASCIIEncoding.Default is Encoding.Default, so this uses the system code page, not ASCII.
    src_byte = System.Text.ASCIIEncoding.Default.GetBytes(src)

    Dim ret_byte As Byte() = New Byte(nLength - 1) {}
    ' nStart counts from 1, and this throws when nStart - 1 + nLength passes the byte count.
    System.Array.ConstrainedCopy(src_byte, nStart - 1, ret_byte, 0, nLength)
    MidB = System.Text.ASCIIEncoding.Default.GetString(ret_byte)
  End Function


End Module
