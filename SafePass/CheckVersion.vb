Imports System.Threading
Imports System.IO
Imports System.Net

''' <summary>
''' Fetches the latest version text in the background and reports it on the UI thread of the given
''' control.
''' </summary>
Public Class CheckVersion
    Private Const VERSIONURL As String = "https://www.safepass.example/safepass/version.php"
    ''' <summary>
    ''' Milliseconds. It limits GetResponse only. Reading the body is limited by ReadWriteTimeout
    ''' instead.
    ''' </summary>
    Private Const TIMEOUT As Integer = 10000 ' 10 second timeout

    Public Delegate Sub UpdateDelegate(ByVal strVersion As String, ByVal blnError As Boolean, ByVal blnTimeout As Boolean)
    Private dlgUpdate As UpdateDelegate
    Private c As Control

    Public Sub New(ByVal c As Control, ByVal dlg As UpdateDelegate)
        Me.dlgUpdate = dlg
        Me.c = c
    End Sub

    ''' <summary>
    ''' Returns at once. Each call queues a separate request and later a separate callback.
    ''' </summary>
    Public Sub Start()
        ' Queue Request in Thread Pool
        ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf SendRequest))
    End Sub

    ''' <summary>
    ''' Makes exactly one callback per request. On success both flags are false. On failure at most
    ''' one flag is true and the version is "".
    ''' </summary>
    Private Sub SendRequest(ByVal State As Object)
        Dim blnTimeout As Boolean
        Dim blnError As Boolean
        Dim strResult As String = ""
        Dim p() As Object
        Dim hwrsWebResponse As HttpWebResponse = Nothing

        Try
            Dim hwrqWebRequest As HttpWebRequest

            Dim sResponse As Stream
            Dim sreReadStream As StreamReader

            ' Create web request
            hwrqWebRequest = HttpWebRequest.Create(CStr(RegistryData.GetValue("Version URL", VERSIONURL)))

            hwrqWebRequest.Timeout = TIMEOUT

            ' Send request
            hwrsWebResponse = hwrqWebRequest.GetResponse()

            ' Get response
            sResponse = hwrsWebResponse.GetResponseStream()

            ' Start reading data 
            sreReadStream = New StreamReader(sResponse, System.Text.Encoding.UTF8)
            ' Get UTF8 encoded response as a string 
            ' The whole untrimmed body is passed on as the version.
            strResult = sreReadStream.ReadToEnd()

            ' Tidy Up
            sreReadStream.Close()
            sResponse.Close()
            hwrsWebResponse.Close()
        Catch Wex As WebException
            ' WebException, find out if timeout occured
            If Wex.Status = WebExceptionStatus.Timeout Then
                blnTimeout = True
            Else
                blnError = True
            End If
        Catch ex As Exception
            ' General Exception 
            blnError = True
        Finally
            ' Closing the response closes its stream and connection too, when reading the body failed.
            If hwrsWebResponse IsNot Nothing Then hwrsWebResponse.Close()
        End Try
        ' Cross thread Invoke
        p = New Object() {strResult, blnError, blnTimeout}
        Try
            ' Invoke blocks this pool thread until the handler finishes on the control's thread.
            c.Invoke(Me.dlgUpdate, p)
        Catch ex As InvalidOperationException
            ' The window was closed before the response arrived
        End Try
    End Sub
End Class
