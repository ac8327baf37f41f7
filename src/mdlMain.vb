' Shared state and error reporting: DetectErrorMsg joins an exception's message with the stack
' text from GetErrorLineNumber and forwards it through wcMainAppRef.
Imports System.Globalization

Module mdlMain
    Public _booBudistDate As Boolean = False
    Public wcMainAppRef As wcWarrant = Nothing
    Public oGlobalCulture As New CultureInfo("en-GB")

    ''' <summary>
    ''' Returns an empty string if building the trace fails.
    ''' </summary>
    Public Function GetErrorLineNumber(ByVal oEx As Exception) As String
        Dim strResult As String = ""
        Dim oSt As System.Diagnostics.StackTrace = Nothing

        Try
            ' True requests file and line details where debug symbols are available.
            oSt = New System.Diagnostics.StackTrace(oEx, True)
            strResult = oSt.ToString.Trim
        Catch ex As Exception
        End Try

        Return strResult
    End Function

    Public Sub DetectErrorMsg(ByVal strMethodName As String, ByVal oEx As Exception)
        ' Any failure while reporting is swallowed, so callers never receive an exception from
        ' here.
        Try
            ' Errors are silently dropped until wcMainAppRef is set.
            If wcMainAppRef IsNot Nothing Then
                wcMainAppRef.SendErrorMsgToMainApp(strMethodName, oEx.Message & ", " & GetErrorLineNumber(oEx))
            End If
        Catch ex As Exception
        End Try
    End Sub

End Module
