Module シートオッズ
    Public Sub Excel_Odds(ByVal ExcelView As Integer)
    End Sub
End Module
