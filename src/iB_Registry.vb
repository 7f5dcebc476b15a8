''' <summary>
''' Wraps reading, writing, creating and deleting string values under a caller-supplied registry
''' root, turning exceptions into return values. Reads fall back to a default on any failure. A
''' write opens the subkey writable; if no key was obtained, it creates the subkey and calls itself
''' again. Create, delete and other write failures show a message box and return False.
''' </summary>
Module iB_Registry
Public Function iBGetRegKey(ByVal Type As Microsoft.Win32.RegistryKey, ByVal SubKey As String, ByVal KeyName As String, Optional ByVal Def As String = "") As String
Dim X As Microsoft.Win32.RegistryKey = Nothing
Try
	X = Type.OpenSubKey(SubKey)
	' A missing subkey or value yields Nothing here, so the call throws and the catch returns Def.
	iBGetRegKey = X.GetValue(KeyName).ToString()
	X.Close()
	X = Nothing
Catch ex As Exception
	' Closes the handle when the subkey opened but the value was absent.
	If X IsNot Nothing Then X.Close()
	X = Nothing
	iBGetRegKey = Def
End Try
End Function
Public Function iBCreateRegKey(ByVal Type As Microsoft.Win32.RegistryKey, ByVal SubKey As String) As Boolean
Dim X As Microsoft.Win32.RegistryKey
Try
	X = Type.CreateSubKey(SubKey)
	X.Close()
	X = Nothing
	iBCreateRegKey = True
Catch ex As Exception
	X = Nothing
	iBCreateRegKey = False
	MsgBox("Error: " & Type.ToString & """" & ex.Message & """" & vbLf & vbCr & SubKey, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Registry Client::iBCreateRegKey")
End Try
End Function
Public Function iBSetRegKey(ByVal Type As Microsoft.Win32.RegistryKey, ByVal SubKey As String, ByVal KeyName As String, ByVal KeyValue As String) As Boolean
Dim X As Microsoft.Win32.RegistryKey = Nothing
Try
	X = Type.OpenSubKey(SubKey, True)
	X.SetValue(KeyName, KeyValue)
	X.Close()
	X = Nothing
	iBSetRegKey = True
Catch ex As Exception
	'Attempt to create the key if it is missing, then write once more.
	If X Is Nothing Then
		' If creation fails, its message is already shown and the result keeps its default False.
		If iBCreateRegKey(Type, SubKey) Then iBSetRegKey = iBSetRegKey(Type, SubKey, KeyName, KeyValue)
		X = Nothing
	Else
		' Reaching here means the subkey opened but SetValue itself failed.
		MsgBox("Error: " & Type.ToString & """" & ex.Message & """" & vbLf & vbCr & SubKey & "\" & KeyName, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Registry Client::iBSetRegKey")
		iBSetRegKey = False
		X = Nothing
	End If
End Try
End Function
Public Function iBDeleteRegKey(ByVal Type As Microsoft.Win32.RegistryKey, ByVal SubKey As String) As Boolean
Try
	' Removes the subkey together with every key beneath it.
	Type.DeleteSubKeyTree(SubKey)
	iBDeleteRegKey = True
Catch ex As Exception
	iBDeleteRegKey = False
	MsgBox("Error: " & Type.ToString & """" & ex.Message & """" & vbLf & vbCr & SubKey, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Registry Client::iBDeleteRegKey")
End Try
End Function
End Module
