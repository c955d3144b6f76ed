Imports System.IO
Imports System.Configuration
Public Class Logs
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Appends one line to the file named by the Logs appSetting, prefixed with a
    ''' yyyy-MM-dd_HH:mm:ss timestamp and "  -  ". With append set to True, the file is created when
    ''' it is absent. The Using block closes the file after each line. When the setting is empty,
    ''' nothing is written.
    ''' </summary>
    Public Sub InsereLog(ByVal Log As String)

        If (ConfigurationManager.AppSettings("Logs") <> Nothing And ConfigurationManager.AppSettings("Logs") <> "") Then

            Using file As New StreamWriter(ConfigurationManager.AppSettings("Logs"), True)

                file.WriteLine(DateTime.Now.ToString("yyyy-MM-dd_HH:mm:ss") & "  -  " & Log)


            End Using
        End If


    End Sub

    ''' <summary>
    ''' Shared copy of InsereLog with the same behaviour, so callers can log without creating a Logs
    ''' instance.
    ''' </summary>
    Public Shared Sub InsereLog2(ByVal Log As String)

        If (ConfigurationManager.AppSettings("Logs") <> Nothing And ConfigurationManager.AppSettings("Logs") <> "") Then

            Using file As New StreamWriter(ConfigurationManager.AppSettings("Logs"), True)

                file.WriteLine(DateTime.Now.ToString("yyyy-MM-dd_HH:mm:ss") & "  -  " & Log)


            End Using
        End If


    End Sub

End Class
