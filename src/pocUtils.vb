Module pocUtils
    Function ef(ByVal iField As Integer, ByVal sText As String, ByVal sDelim As String) As String
        ' Field iField (0-based) of sText split on sDelim; "" when there are fewer fields.
        Dim sFields() As String = Split(sText, sDelim)
        If iField >= sFields.Length Then Return ""
        Return sFields(iField)
    End Function
    Function nef(ByVal iField As Integer, ByVal sText As String) As Double
        ' Val reads the number the same way in every culture.
        Return Val(ef(iField, sText, ","))
    End Function
    Function jdn(ByVal sPath As String) As String
        ' The folder of a file path, with no separator at its end. Callers build paths with "\",
        ' so either separator ends the folder.
        Dim iPos As Integer = Math.Max(InStrRev(sPath, "\"), InStrRev(sPath, "/"))
        If iPos = 0 Then Return ""
        Return Left(sPath, iPos - 1)
    End Function
    Sub pbFileCopy(ByVal sFrom As String, ByVal sTo As String)
        IO.File.Copy(sFrom, sTo, True)
    End Sub
    Sub pbmkDir(ByVal sFolder As String)
        IO.Directory.CreateDirectory(sFolder)
    End Sub
    Function ReadCompleteBinaryFile(ByVal sFile As String) As String
        ' One character a byte, so the text is the file byte for byte.
        Return Text.Encoding.GetEncoding(28591).GetString(IO.File.ReadAllBytes(sFile))
    End Function
    Sub WriteSingleLineFile(ByVal sFile As String, ByVal sText As String, ByVal bAppend As Boolean)
        Dim oWriter As New IO.StreamWriter(sFile, bAppend, Text.Encoding.GetEncoding(28591))
        oWriter.Write(sText)
        oWriter.Close()
    End Sub
    Function GetMyDocsFolder() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    End Function
    Function GetRegistry(ByVal bLocalMachine As Boolean, ByVal sKey As String, ByVal sName As String) As String
        ' "" when the key or the value is missing.
        Dim oRoot As Microsoft.Win32.RegistryKey = If(bLocalMachine, Microsoft.Win32.Registry.LocalMachine, Microsoft.Win32.Registry.CurrentUser)
        Dim oKey As Microsoft.Win32.RegistryKey = oRoot.OpenSubKey(sKey)
        If oKey Is Nothing Then Return ""
        Return CStr(oKey.GetValue(sName, ""))
    End Function
End Module
