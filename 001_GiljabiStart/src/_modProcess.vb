' Helpers that find, list, start and end Windows processes, and split file paths. Processes are
' found in three ways: a WMI query by executable name with an owner check,
' Process.GetProcessesByName usually limited to the caller's session, and a scan of every
' process's module list for a full file path. g_Find_AppFullPath relies on getFileName and
' getFilePath to get the name it searches for. Each lookup takes its own process snapshot, and no
' state is kept between calls.
Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.Compatibility
Imports System.Security.Cryptography
Module _modProcess
	Const PROCESS_QUERY_INFORMATION As Short = 1024
	Const PROCESS_VM_READ As Short = 16
	Const PORCESS_TERMINATE As Short = 1
	Private Const cMaxPath As Integer = 260

	''' <summary>
	''' Returns True when a running process named in sProgram, a comma-separated list, is owned by
	''' workuser, compared without case. An empty sProgram means the three default names. On any
	''' error, such as WMI being unavailable, the error is cleared and the value reached so far is
	''' returned, which is False unless a match was already found.
	''' </summary>
	Public Function searchWorkUser(ByVal workuser As String, Optional ByVal sProgram As String = "") As Boolean
		On Error GoTo ErrFunction
		'workuser 가 있는지 체크
		'sProgram에 존재하는 프로그램을 호출들 workuser가 실행중이면
		'모듈 파일위치와 sProgram 프로그램 이름으로 프로그램 실행여부 체크
		Const fnName As String = "searchWorkUser"

		If sProgram = "" Then
			sProgram = "giljabi.exe,gilautouc.exe,totsetup.exe"
		End If
		Dim arrProgram() As String = Split(sProgram, ",")
		Dim nDx As Integer
		Dim objWMIService As Object
		Dim objItems As Object
		Dim objItem As Object
		Dim processOwner As String = ""
		Dim strComputer As String = "."
		Dim paramDomain As Object
		For nDx = 0 To UBound(arrProgram)
			' The WMI connection is opened again for each name in the list.
			objWMIService = GetObject("winmgmts:{impersonationLevel=impersonate}!\\" & strComputer & "\root\cimv2")
			' Backslashes and single quotes are escaped so each name stays one WQL string literal;
			' a name like a'b.exe is sent as a\'b.exe.
			objItems = objWMIService.ExecQuery("Select * from Win32_Process where name='" & Replace(Replace(arrProgram(nDx), "\", "\\"), "'", "\'") & "'")
			For Each objItem In objItems
				' GetOwner writes the account name, without its domain, to its first argument, so
				' workuser must be a bare user name.
				objItem.GetOwner(processOwner)
				If UCase(workuser) = UCase(processOwner) Then
					searchWorkUser = True
					Exit For
				End If
			Next
			If searchWorkUser Then
				Exit For
			End If
		Next
		Exit Function
Exit_Function:
		Exit Function
ErrFunction:
		Err.Clear()

		Resume Exit_Function
	End Function

	''' <summary>
	''' True when a process with the same executable name has a loaded module whose full path equals
	''' sPath, ignoring case. For "C:\App\giljabi.exe" the search name becomes "giljabi", and a
	''' module path must then equal "C:\App\giljabi.exe".
	''' </summary>
	Public Function g_Find_AppFullPath(ByRef sPath As String, ByRef iIndex As Integer) As Boolean
		'프로세스를돌려서서현재파일명과같은파일명이일치하면전달된 전체파일명과
		'리턴된 전체파일명에서디렉토리명까지동시체크하여디렉토리명까지같으면
		'찾은 것으로 판단한다
		Dim oProcess As System.Diagnostics.Process
		Dim oProcesses() As System.Diagnostics.Process
		Dim oModules As System.Diagnostics.ProcessModuleCollection
		Dim oModule As System.Diagnostics.ProcessModule
		Dim i As Integer

		Dim strExeName As String

		Dim strPath As String
		Dim bFind As Boolean
		g_Find_AppFullPath = False

		strExeName = ""
		bFind = False


		If UCase(Right(sPath, 4)) = UCase(".EXE") Then
			strExeName = getFileName(sPath)
			strPath = getFilePath(sPath)
		Else
			strPath = sPath
		End If

		' GetProcessesByName expects the name without ".exe", so the last four characters are
		' dropped. A path not ending in ".exe" leaves the name empty, and nothing is found.
		If strExeName <> "" Then strExeName = Microsoft.VisualBasic.Left(strExeName, strExeName.Length - 4)

		oProcesses = System.Diagnostics.Process.GetProcessesByName(strExeName)

		bFind = False
		For Each oProcess In oProcesses
			oModules = oProcess.Modules
			For i = 0 To oModules.Count - 1
				oModule = oModules.Item(i)

				If UCase(oModule.FileName) = UCase(sPath) Then
					bFind = True
					' This leaves only the module loop; later processes are still scanned, but
					' bFind stays True.
					Exit For
				End If
			Next
		Next

		g_Find_AppFullPath = bFind
	End Function
	''' <summary>
	''' For an existing file FileInfo gives the name; otherwise the text after the last backslash is
	''' taken. "C:\a\b.exe" has its last backslash at 5 of 10 characters, giving Right(5) = "b.exe".
	''' With no backslash the whole string is returned.
	''' </summary>
	Public Function getFileName(ByVal filePath As String) As String
		If System.IO.File.Exists(filePath) Then
			Dim file_ As New System.IO.FileInfo(filePath)
			getFileName = file_.Name
		Else
			getFileName = Right(filePath, filePath.Length - InStrRev(filePath, "\", -1, CompareMethod.Text))
		End If
	End Function
	''' <summary>
	''' The extension includes its dot: for "b.exe" the dot is at 2 of 5, so Right(4) = ".exe". With
	''' no dot the whole string is returned.
	''' </summary>
	Public Function getFileExtension(ByVal filePath As String) As String
		If System.IO.File.Exists(filePath) Then
			Dim file_ As New System.IO.FileInfo(filePath)
			getFileExtension = file_.Extension
		Else
			getFileExtension = Right(filePath, filePath.Length - InStrRev(filePath, ".", -1, CompareMethod.Text) + 1)
		End If
	End Function
	''' <summary>
	''' The result has no trailing backslash: "C:\a\b.exe" gives "C:\a".
	''' </summary>
	Public Function getFilePath(ByVal filePath As String) As String
		If System.IO.File.Exists(filePath) Then
			Dim file_ As New System.IO.FileInfo(filePath)
			getFilePath = file_.DirectoryName
		Else
			getFilePath = Left(filePath, InStrRev(filePath, "\", -1, CompareMethod.Text) - 1)
		End If
	End Function
	''' <summary>
	''' The name is cut at its first dot ("giljabi.exe" becomes "giljabi"). Every matching process
	''' in the caller's session is killed, and the result is True if at least one was.
	''' </summary>
	Public Function g_Kill_Process(ByVal sProcessName As String) As Boolean
		Dim arrProcess() As String
		Dim oProcess As System.Diagnostics.Process
		Dim oProcesses() As System.Diagnostics.Process
		Dim bFind As Boolean

		Dim nSessionID As Integer

		nSessionID = System.Diagnostics.Process.GetCurrentProcess.SessionId

		arrProcess = Split(sProcessName, ".")

		oProcesses = System.Diagnostics.Process.GetProcessesByName(arrProcess(0))

		bFind = False

		For Each oProcess In oProcesses
			If UCase(oProcess.ProcessName) = UCase(arrProcess(0)) And oProcess.SessionId = nSessionID Then
				oProcess.Kill()
				bFind = True
			End If
		Next

		g_Kill_Process = bFind
	End Function

	'Process의 전체경로로 (모듈) Process object 구하기
	Public Function findProcessPath(ByVal processPath As String, ByRef processName As String, ByRef bit As Integer) As Boolean
		Dim proc() As Process

		proc = Process.GetProcesses()
		Dim bRet As Boolean
		Dim objProcess As Process
		bRet = False
		Dim nIndex As Integer
		Dim modules As Diagnostics.ProcessModuleCollection
		Dim module_ As Diagnostics.ProcessModule
		For Each objProcess In proc
			' A process whose modules cannot be read, such as the idle process or another user's,
			' is skipped, as in getList.
			Try
				modules = objProcess.Modules

				For nIndex = 0 To modules.Count - 1
					module_ = CType(modules.Item(nIndex), Diagnostics.ProcessModule)
					If UCase(module_.FileName) = UCase(processPath) Then
						processName = objProcess.ProcessName
						bRet = True
						Exit For
					End If
				Next
			Catch ex As Exception
			End Try
		Next
		findProcessPath = bRet
	End Function

	''' <summary>
	''' Like g_Kill_Process but kills nothing and stops at the first match in the caller's session.
	''' If an exception is raised, the result is left unset, so False is returned.
	''' </summary>
	Public Function g_Find_ProcessName(ByVal sProcessName As String) As Boolean
		Dim arrProcess() As String
		Dim oProcess As System.Diagnostics.Process
		Dim oProcesses() As System.Diagnostics.Process
		Dim bFind As Boolean = False
		Dim nSessionID As Integer
		Try

			nSessionID = System.Diagnostics.Process.GetCurrentProcess.SessionId

			arrProcess = Split(sProcessName, ".")

			oProcesses = System.Diagnostics.Process.GetProcessesByName(arrProcess(0))

			bFind = False

			For Each oProcess In oProcesses
				If UCase(oProcess.ProcessName) = UCase(arrProcess(0)) And oProcess.SessionId = nSessionID Then
					bFind = True
					Exit For
				End If
			Next

			g_Find_ProcessName = bFind
		Catch ex As Exception
			Err.Clear()
		End Try
	End Function



	''' <summary>
	''' Unlike g_Find_ProcessName, matches in any session count.
	''' </summary>
	Public Function g_Find_ProcessName_All(ByVal sProcessName As String) As Boolean
		Dim arrProcess() As String
		Dim oProcess As System.Diagnostics.Process
		Dim oProcesses() As System.Diagnostics.Process
		Dim bFind As Boolean = False
		arrProcess = Split(sProcessName, ".")
		oProcesses = System.Diagnostics.Process.GetProcessesByName(arrProcess(0))
		bFind = False

		For Each oProcess In oProcesses
			If UCase(oProcess.ProcessName) = UCase(arrProcess(0)) Then
				bFind = True
				Exit For
			End If
		Next
		g_Find_ProcessName_All = bFind
	End Function

	''' <summary>
	''' The array has processes.Length + 1 slots, since Dim takes an upper bound. Each readable
	''' process adds the name of its first module, normally its executable. Processes that throw add
	''' nothing, so the trailing slots remain Nothing.
	''' </summary>
	Public Function getList() As String()
		Dim objProcess As Process
		Dim processes() As Process = Process.GetProcesses()
		Dim nCount As Integer = processes.Length
		Dim arrRet(nCount) As String
		Dim nIndex2 As Integer
		Dim modules As Diagnostics.ProcessModuleCollection
		Dim module_ As Diagnostics.ProcessModule
		nCount = 0
		For Each objProcess In processes
			Try
				modules = objProcess.Modules

				For nIndex2 = 0 To modules.Count - 1
					module_ = CType(modules.Item(nIndex2), Diagnostics.ProcessModule)
					arrRet(nCount) = module_.ModuleName
					Exit For
				Next
				' The count rises inside the Try, so a skipped process takes no slot.
				nCount += 1
			Catch ex As Exception
			End Try
		Next

		getList = arrRet
	End Function

	''' <summary>
	''' Each process's first module name is searched for searchString, ignoring case. With n matches
	''' the array holds n + 1 slots, the last one Nothing. With no match it holds two Nothing slots.
	''' </summary>
	Public Function searchProcess(ByVal searchString As String) As String()
		Dim objProcess As Process
		Dim processes() As Process = Process.GetProcesses()

		Dim modules As Diagnostics.ProcessModuleCollection
		Dim module_ As Diagnostics.ProcessModule

		Dim nIndex2 As Integer
		Dim arrResult() As String
		Dim nDx As Integer
		nDx = 0
		ReDim arrResult(1)
		For Each objProcess In processes
			' Processes whose modules cannot be read are skipped.
			Try
				modules = objProcess.Modules
				For nIndex2 = 0 To modules.Count - 1
					module_ = CType(modules.Item(nIndex2), Diagnostics.ProcessModule)
					If InStr(1, module_.ModuleName, searchString, CompareMethod.Text) > 0 Then
						ReDim Preserve arrResult(nDx + 1)
						arrResult(nDx) = module_.ModuleName
						nDx = nDx + 1
					End If
					' Only the first module, the executable, is ever tested.
					Exit For
				Next
			Catch ex As Exception
			End Try
		Next
		searchProcess = arrResult
	End Function
	''' <summary>
	''' Returns the Id of the first process whose trimmed main window title equals the trimmed
	''' sTitle, case-sensitive, or 0 if none. Windowless processes have an empty title, so a blank
	''' sTitle matches one of them.
	''' </summary>
	Public Function g_Find_ProcessByTitle(ByVal sTitle As String) As Integer
		Dim Processes() As Process
		Dim oProcess As Process
		Dim nID As Integer
		Processes = System.Diagnostics.Process.GetProcesses

		For Each oProcess In Processes
			If Trim(oProcess.MainWindowTitle) = Trim(sTitle) Then
				nID = oProcess.Id
				Exit For
			End If
		Next
		g_Find_ProcessByTitle = nID
	End Function


	Public Sub g_Kill_ProcessByTitle(ByVal sTitle As String)
		Dim Processes() As Process
		Dim oProcess As Process

		Processes = System.Diagnostics.Process.GetProcesses

		For Each oProcess In Processes
			If Trim(oProcess.MainWindowTitle) = Trim(sTitle) Then
				oProcess.Kill()
				' Lets the UI handle pending messages between kills.
				Application.DoEvents()
			End If
		Next

	End Sub

	Public Function g_Kill_ProcessByID(ByVal ID As Integer) As Boolean
		Dim oProcess As Process
		' GetProcessById throws when no process has this Id.
		oProcess = System.Diagnostics.Process.GetProcessById(ID)

		oProcess.Kill()

	End Function

	''' <summary>
	''' Counts the processes sharing the current process's name in the current session, itself
	''' included. For example, three such processes with two in this session gives a count of 2 and
	''' returns True. An upper bound of 0 means only this process is running.
	''' </summary>
	Public Function g_PrevInstance() As Boolean

		Dim oProcesses() As Process

		Dim i As Integer
		Dim Cnt_Inst As Integer = 0

		g_PrevInstance = False

		oProcesses = System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName)

		If UBound(oProcesses, 1) = 0 Then
			g_PrevInstance = False
		ElseIf UBound(oProcesses, 1) > 0 Then
			For i = 0 To UBound(oProcesses, 1)
				If System.Diagnostics.Process.GetCurrentProcess.SessionId = oProcesses(i).SessionId Then
					Cnt_Inst = Cnt_Inst + 1
				End If
			Next

			If Cnt_Inst > 1 Then
				g_PrevInstance = True
			Else
				g_PrevInstance = False
			End If
		Else
			g_PrevInstance = False
		End If
	End Function

	''' <summary>
	''' Starts JobToDo only when g_Exist_File reports it present; otherwise nothing happens. If wait
	''' is set, it blocks until the process exits.
	''' </summary>
	Public Sub g_Shell_exe(ByVal JobToDo As String, ByVal winType As ProcessWindowStyle, Optional ByVal parPar As String = "", Optional ByVal wait As Boolean = False)    '실행파일 실행
		Dim myProcess As New System.Diagnostics.Process

		If g_Exist_File((JobToDo)) = True Then
			myProcess.StartInfo.FileName = JobToDo
			myProcess.StartInfo.Arguments = parPar
			myProcess.StartInfo.WindowStyle = winType

			myProcess.Start()

			If wait = True Then
				myProcess.WaitForExit()
			End If
		End If

	End Sub

	''' <summary>
	''' Always blocks until the started program exits.
	''' </summary>
	Public Sub g_ShellWaitPnP(ByVal JobToDo As String, ByVal exeType As ProcessWindowStyle)
		Dim myProcess As New System.Diagnostics.Process

		On Error GoTo ERR_g_ShellWaitPnP

		If g_Exist_File(JobToDo) = True Then
			myProcess.StartInfo.FileName = JobToDo
			myProcess.StartInfo.WindowStyle = exeType

			myProcess.Start()

			myProcess.WaitForExit()
		End If

		Exit Sub
ERR_g_ShellWaitPnP:
		' On failure the started process is ended rather than left running. When the start itself
		' failed there is none, and the error from Kill is ignored.
		On Error GoTo -1
		On Error Resume Next
		myProcess.Kill()
	End Sub

End Module
