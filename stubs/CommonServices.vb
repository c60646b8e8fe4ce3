' Stand-in for the maker's common services in dramevel.bi.et.common, which can't be had here:
' tracing, ids and the registry do their work for real through the framework; the file repository
' is the local file system, and BExAccessibility stands in for the sound device.
Imports Microsoft.Win32

Namespace dramevel.bi.et.common

    Public Class BExTrace
        ''' <summary>
        ''' The application key under which SETGETID values are kept in the registry.
        ''' </summary>
        Public Const APPPrefix As String = "BExControls"

        Public Shared Sub WriteLine(ByVal iText As String)
            Trace.WriteLine(iText)
        End Sub

        Public Shared Sub Write(ByVal iText As String)
            Trace.Write(iText)
        End Sub

        Public Shared Sub WriteLineADMIN(ByVal iText As String, ByVal iDetail As String)
            Trace.WriteLine(iText & iDetail)
        End Sub

        Public Shared Sub WriteException(ByVal iText As String, ByVal iException As Exception, Optional ByVal iLevel As TraceLevel = TraceLevel.Error)
            Trace.WriteLine(iText & ": " & iException.Message, iLevel.ToString())
        End Sub

        Public Shared Sub WriteExceptionADMIN(ByVal iText As String, ByVal iException As Exception)
            WriteException(iText, iException)
        End Sub
    End Class

    Public Class BExGUID
        ''' <summary>
        ''' A new unique id of 25 characters.
        ''' </summary>
        Public Shared Function GetGuid25() As String
            Return Guid.NewGuid().ToString("N").Substring(0, 25)
        End Function
    End Class

    ''' <summary>
    ''' Values kept in the current user's registry under Software\iAppKey.
    ''' </summary>
    Public Class BExRegistryServices
        Public Shared Sub RegistrySet(ByVal iAppKey As String, ByVal iValueKey As String, ByVal iValue As String)
            Using lKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\" & iAppKey)
                lKey.SetValue(iValueKey, iValue)
            End Using
        End Sub

        Public Shared Function RegistryGet(ByVal iAppKey As String, ByVal iValueKey As String, ByVal iDefault As String) As String
            Using lKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\" & iAppKey)
                If lKey Is Nothing Then Return iDefault
                Return CStr(lKey.GetValue(iValueKey, iDefault))
            End Using
        End Function
    End Class

    Public Class BExFileServices
        ''' <summary>
        ''' Stand-in for the server's file repository: the name is a local file path.
        ''' </summary>
        Public Shared Function ResolveBWURNSafe(ByVal iName As String) As String
            Return iName
        End Function
    End Class

    ''' <summary>
    ''' Stand-in for the sound device: a sound is only traced.
    ''' </summary>
    Public Class BExAccessibility
        Public Enum EnumBCSounds
            Ok_Sound
            Error_Sound
        End Enum

        Public Shared Sub PlaySound(ByVal iSound As EnumBCSounds)
            Trace.WriteLine("Sound: " & iSound.ToString())
        End Sub
    End Class

End Namespace
