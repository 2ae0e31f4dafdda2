' Provides a UI-responsive delay and a URL decode that returns the input unchanged if decoding
' throws.
Imports System.Management

Module basCommNet4

    Public Sub pSleepDoEvents(ByVal mSec As Long)
        Dim sTime As Long
        ' Sleeps in 10 ms slices and pumps messages between them, so mSec 25 gives three slices
        ' (30 ms), and zero or negative gives none.
        For sTime = 0 To mSec - 1 Step 10
            Threading.Thread.Sleep(10)
            Windows.Forms.Application.DoEvents()
        Next
    End Sub


    '2016/10/14
    Public Function pURLDecode(ByVal strIn As String) As String

        ' Preset so the input is returned if the decode throws.
        pURLDecode = strIn
        Try
            pURLDecode = System.Net.WebUtility.UrlDecode(strIn)
        Catch ex As Exception

        End Try

    End Function

End Module
