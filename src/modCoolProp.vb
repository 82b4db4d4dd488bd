Option Strict On


Module modCoolProp
    ''' <summary>
    ''' Loads the DLL by full path so that later CoolProp calls in this process resolve to it; the
    ''' returned handle is not kept.
    ''' </summary>
    Private Declare Unicode Function LoadLibrary Lib "kernel32.dll" Alias "LoadLibraryW" (ByVal lpFileName As String) As IntPtr

    Public Sub Init_CoolProp()
        Dim strPath As String
        'check if 64bit, then find dll
        If IntPtr.Size = 8 Then
            strPath = "CoolProp_x64.dll"
        Else
            strPath = "CoolProp.dll"
        End If

        'Works on both 32bit and 64bit machine, and any position
        LoadLibrary(IO.Path.Combine(IO.Path.GetDirectoryName(ExcelDna.Integration.ExcelDnaUtil.XllPath), strPath))

        Init_CoolProp_INNER()
    End Sub

    Public Sub Init_CoolProp_INNER()
    End Sub

End Module
