''' <summary>
''' Builds the running program's directory and file name, then derives settings, error and log file
''' names from that name and stores them in public fields. Any exception is swallowed, so fields set
''' before the failure keep their values and later ones stay Nothing.
''' </summary>
Public Class AppTools

  Public appName As String
  Public appDir As String
  Public CMDLineArgs As String()
  Public appInitFile As String
  Public appINIFile As String

  Public appXErrFile As String
  Public appLongName As String
  Public appLogFile As String

  Public Sub New()
    Try

      appDir = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.GetModules()(0).FullyQualifiedName)
      ' The trailing backslash lets callers append file names directly to appDir.
      If Not appDir.EndsWith("\") Then
        appDir += "\"
      End If

      CMDLineArgs = System.Environment.GetCommandLineArgs()
      appLongName = CMDLineArgs(0)
      appName = System.IO.Path.GetFileName(appLongName)
      ' Case-sensitive, so "Foo.EXE" gives "Foo.EXE.xml".
      If appName.LastIndexOf(".exe") > 0 Then
        ' A match at index 0 fails the test above, so a name beginning with ".exe" takes the Else
        ' branch.
        appInitFile = appName.Substring(0, appName.LastIndexOf(".exe")) + ".xml"
        appINIFile = appName.Substring(0, appName.LastIndexOf(".exe")) + ".ini"
      Else
        appInitFile = appName + ".xml"
        appINIFile = appName + ".ini"
      End If
      appXErrFile = "err" + appInitFile
      ' Keeps the extension, so "Foo.exe" logs to "Foo.exe.log" but errors go to "errFoo.xml".
      appLogFile = appName + ".log"
    Catch ex As Exception
    End Try
  End Sub
End Class
