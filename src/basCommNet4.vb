''' <summary>
''' Helpers for a pause that keeps window messages pumping, and a URL decoder that returns the raw
''' input if decoding fails.
''' </summary>
Module basCommNet4

    Public Sub pSleepDoEvents(ByVal mSec As Long)

        Dim i As Long

        ' Sleeps in 10 ms slices, rounding up: 25 gives 3 passes (about 30 ms); 0 or less skips
        ' the loop.
        For i = 0 To mSec - 1 Step 10

            System.Threading.Thread.Sleep(10)
            Application.DoEvents()
        Next

    End Sub

    Function pURLDecode(ByVal strIn As String) As String
        Dim strOut As String
        strOut = strIn
        Try


            ' On any exception strOut keeps strIn, so undecodable text comes back unchanged.
            strOut = System.Net.WebUtility.UrlDecode(strIn)
        Catch ex As Exception

        End Try

        Return strOut
    End Function


End Module
