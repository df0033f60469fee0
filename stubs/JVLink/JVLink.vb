Namespace JVDTLabLib
    Public Class JVLink
        Public m_savepath As String = ""
        Public m_JVLinkVersion As String = ""
        Public Function JVInit(ByVal sid As String) As Integer
            Return 0
        End Function
        Public Function JVOpen(ByVal dataspec As String, ByVal fromtime As String, ByVal opt As Integer, ByRef readcount As Integer, ByRef downloadcount As Integer, ByRef lastfiletimestamp As String) As Integer
            Return -301
        End Function
        Public Function JVRTOpen(ByVal dataspec As String, ByVal key As String) As Integer
            Return -301
        End Function
        Public Function JVStatus() As Integer
            Return 0
        End Function
        Public Function JVRead(ByRef buff As String, ByRef size As Integer, ByRef filename As String) As Integer
            Return 0
        End Function
        Public Function JVClose() As Integer
            Return 0
        End Function
        Public Function JVFiledelete(ByVal filename As String) As Integer
            Return 0
        End Function
        Public Function JVFukuFile(ByVal pattern As String, ByVal filepath As String) As Integer
            Return 0
        End Function
        Public Function JVSetUIProperties() As Integer
            Return 0
        End Function
    End Class
End Namespace
