Namespace ZALBENO.RELOJ

    ''' <summary>
    ''' RELOJ's own globals: the screen code of the command line
    ''' (RELOJ.exe &lt;login&gt; &lt;password&gt; &lt;code&gt;), which My.MyApplication stores and chkAppParams reads.
    ''' </summary>
    Public Module MOD_GLOBAL

        Public AppParams As String = ""

    End Module

End Namespace
